-- sp_CLS_TRABAJADOR_GetDatosInfonavit_ @CLAVE_TRABAJADOR (CLS_TRABAJADORc.GetTrabajadorDatosInfonavit): one worker's Infonavit
-- credit, the columns of sp_CAL_GetDatosInfonavit_.
SELECT E.cve107 AS CLAVE_TRABAJADOR, S.NUM_CRED_INFO AS num_cred_info, S.FECHA_OTORGA_INFO AS fechaotorgainfo, S.FECHA_I_CRED AS fecha_i_cred,
  S.PORC_CRED_INFO AS porc_cred_info, S.PORC_CRED_BIM AS porc_cred_bim, S.TIPO_CREDITO_INFO AS tipocreditoinfo, M.TIPO_MOV AS tipo_mov_inf,
  M.FECHA_MOV AS fecha_mov_inf
FROM dbENC77 E INNER JOIN dbENC70 S ON E.num74 = S.NUM_DOC
  LEFT JOIN dbMOVSINFONAVIT M ON M.ID = (SELECT U.ID FROM dbMOVSINFONAVIT U WHERE U.CLAVE_EMPRESA = E.cve340 AND U.CLAVE_TRABAJADOR = E.cve107
    ORDER BY U.FECHA_MOV DESC, U.ID DESC LIMIT 1)
WHERE E.cve107 = @CLAVE_TRABAJADOR AND IFNULL(S.NUM_CRED_INFO, '') <> '';
