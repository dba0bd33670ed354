-- sp_CLS_CATALOGOS_QuitaPuestoByGrupo_ @ID, @TIPO, @CLAVE_DEPTO (CLS_CATALOGOS.QuitaPuestoByGrupo): I takes out the row @ID; G takes out the
-- department's positions from the group @ID.
DELETE FROM dbGRUPOSPUESTOSDET WHERE (@TIPO = 'I' AND ID = @ID) OR (@TIPO = 'G' AND ID_GRUPO = @ID AND CLAVE_DEPTO = @CLAVE_DEPTO);
