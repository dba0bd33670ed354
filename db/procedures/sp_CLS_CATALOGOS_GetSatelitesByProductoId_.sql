-- sp_CLS_CATALOGOS_GetSatelitesByProductoId_ @PRODUCTO, @ID (CLS_CATALOGOS.GetSatelitesByProductoId): the product's satellites, or one.
SELECT ID, REFERENCIA FROM dbCONFIG_SATELITES WHERE PRODUCTO = @PRODUCTO AND (@ID = 0 OR ID = @ID) ORDER BY ID;
