-- sp_rpt_ReciboCreaDatosGeneralesP0_ @operacion, @clave_trabajador, @USUARIO (the receipt screens): 'C' clears the user's chosen
-- workers, 'I' adds one.
DELETE FROM rptRECIBO_TRABAJADORES WHERE @operacion = 'C' AND COALESCE(USUARIO, '') = COALESCE(@USUARIO, '');
INSERT INTO rptRECIBO_TRABAJADORES SELECT @USUARIO, @clave_trabajador WHERE @operacion = 'I';
