-- sp_CLS_CATALOGOS_GetSatelitesByProductoId_ @PRODUCTO, @ID (CLS_CATALOGOS.GetSatelitesByProductoId): the product's satellites, or one;
-- the product by its letter (NC580011's R, A, G), the initial of the name NC900011 keeps (ReciboNet, AuditaNet, Guardata).
SELECT ID, REFERENCIA FROM dbCONFIG_SATELITES WHERE SUBSTR(PRODUCTO, 1, 1) = @PRODUCTO AND (@ID = 0 OR ID = @ID) ORDER BY ID;
