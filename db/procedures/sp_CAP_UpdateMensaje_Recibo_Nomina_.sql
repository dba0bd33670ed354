-- sp_CAP_UpdateMensaje_Recibo_Nomina_ @CLAVE_COMPANIA, @mensaje (CLS_GENERAL.UpdateMensajeRecibo, NC490010): the company's receipt message.
DELETE FROM dbMENSAJE_RECIBO WHERE CLAVE_COMPANIA = @CLAVE_COMPANIA;
INSERT INTO dbMENSAJE_RECIBO (CLAVE_COMPANIA, mensaje) VALUES (@CLAVE_COMPANIA, @mensaje);
