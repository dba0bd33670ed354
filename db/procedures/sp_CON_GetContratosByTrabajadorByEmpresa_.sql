-- sp_CON_GetContratosByTrabajadorByEmpresa_ @CLAVE_TRABAJADOR, @detalle, @CVEEMP (CLS_CONTRATOS.GetContratosByTrabajadorByEmpresa): the
-- worker's contracts in the company, as sp_CON_GetContratosByTrabajador_ gives them: the
-- one in force or (detalle) all, newest first, with the days gone and left.
SELECT H.ID, H.CLAVE_CONTRATO, D.txt29 AS desc_contrato, H.fecha_inicial AS fecha_ingreso, H.duracion, H.fecha_final, T.descripcion AS desc_tipo_doc,
  CAST(julianday('now') - julianday(H.fecha_inicial) AS INT) AS transcurridos, CAST(julianday(H.fecha_final) - julianday('now') AS INT) AS faltan,
  H.estatus, H.fecha_inicial, H.CLAVE_TIPO
FROM dbTRAHISCO H JOIN dbENC77 E ON E.cve107 = H.CLAVE_TRABAJADOR LEFT JOIN dbENC23 D ON D.cve40 = H.CLAVE_CONTRATO LEFT JOIN dbTIPODOCUMENTO T ON T.CLAVE_TIPO = H.CLAVE_TIPO
WHERE H.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND E.cve340 = @CVEEMP AND (@detalle = 1 OR H.estatus = 1) ORDER BY H.ID DESC;
