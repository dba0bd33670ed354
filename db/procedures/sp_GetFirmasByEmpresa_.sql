-- sp_GetFirmasByEmpresa_ @CLAVE_EMPRESA, @OPERACION (CLS_CATALOGOS.GetFirmasByEmpresa): the company's signatures of the format.
SELECT * FROM dbFIRMAS WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND OPERACION = @OPERACION;
