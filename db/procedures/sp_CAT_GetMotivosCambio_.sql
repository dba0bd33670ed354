-- sp_CAT_GetMotivosCambio_ @CLAVE_COMPANIA, @CLAVE_MOTIVO (CLS_GENERAL.GetCatMotivosCambio): the company's change reasons, or the one with the
-- key ('' all).
SELECT cve154 AS clave, descripcion FROM dbENC105 WHERE cve_empresa = @CLAVE_COMPANIA AND @CLAVE_MOTIVO IN ('', cve154) ORDER BY cve154;
