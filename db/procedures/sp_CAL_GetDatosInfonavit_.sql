-- sp_CAL_GetDatosInfonavit_ @Tiponomina, @CVEEMPRESA (MOD_TABLAS.SetDATOsINFONAVIT): the workers' Infonavit credits.
SELECT E.cve107 AS CLAVE_TRABAJADOR, S.NUM_CRED_INFO AS num_cred_info, S.FECHA_OTORGA_INFO AS fechaotorgainfo, S.FECHA_I_CRED AS fecha_i_cred,
  S.PORC_CRED_INFO AS porc_cred_info, S.PORC_CRED_BIM AS porc_cred_bim, S.TIPO_CREDITO_INFO AS tipocreditoinfo, S.TIPO_MOV_INF AS tipo_mov_inf,
  S.FECHA_MOV_INF AS fecha_mov_inf
FROM dbENC77 E INNER JOIN dbENC70 S ON E.num74 = S.NUM_DOC INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
WHERE E.NUM_DOC > 0 AND E.cve340 = @CVEEMPRESA AND N.cve116 = @Tiponomina AND IFNULL(S.NUM_CRED_INFO, '') <> '';
