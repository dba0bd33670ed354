-- sp_CLS_CATALOGOS_ExportaCatTrabajadores_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaCatTrabajadores, NR720010): the origin company's workers (activo SI, NO or * for both), keyed for the destination, in the columns the catalog import (NR700010) reads;
-- the personal values where the employee capture keeps them: the states (abbreviations), level and degree in dbENC76, the rest in its rows.
SELECT W.cve107 AS clave, W.txt93 AS nombre, W.txt91 AS a_paterno, W.txt92 AS a_materno, W.fha90 AS alta_reingreso, W.cve343 AS activo, W.cve329 AS t_factor,
  W.num316 AS factor, W.num65 AS s_diario, W.num66 AS s_variable, W.num67 AS s_integrado, W.num273 AS s_infonavit, @CveEmpresaDes AS cve_empresa,
  W.cve111 AS cve_sucursal, W.cve109 AS cve_depto, (SELECT cve4 FROM dbENC2 WHERE CLAVE_EMPRESA = W.cve340 AND cve3 = W.cve109) AS cve_ccosto, W.cve110 AS cve_puesto,
  D.CALLE AS calle, D.NUMERO AS numero, D.COLONIA AS colonia, D.CP AS cp, D.POBLACION AS municipio, P.txt138 AS estado, C.telefono1, C.telefono2,
  C.telefono3, P.txt143 AS sexo, C.edo_civil, P.txt145 AS escolaridad, P.fha146 AS f_nacimiento, P.txt147 AS l_nacimiento, C.nom_padre,
  C.nom_madre, C.nacionalidad, P.txt586 AS carrera, C.localidad, N.txt123 AS rfc, N.CUENTA_BANCARIA AS cta_banco, N.DESCANSO1 AS descanso1,
  N.DESCANSO2 AS descanso2, N.cve116 AS tipo_nomina, N.cve117 AS turno, N.TIPO_PAGO AS forma_pago, N.PTU AS derecho_ptu, I.txt107 AS afiliacion, N.CURP AS curp,
  I.txt110 AS tipo_contrato, C.semana_reducida, C.unidad_medica, C.llamar_a, C.telefono_a, C.tipo_sangre,
  N.NUMERO_TARJETA AS numero_tarjeta, (SELECT M.CORREO_ELECTRONICO FROM dbTRABCORREO M WHERE M.CLAVE_TRABAJADOR = W.cve107) AS correo
FROM dbENC77 W LEFT JOIN dbENC70 I ON I.NUM_DOC = W.num74 LEFT JOIN dbENC73 N ON N.NUM_DOC = W.num75 LEFT JOIN dbENC76 P ON P.NUM_DOC = W.num76 LEFT JOIN dbDOMICILIOS D ON D.CLAVE_TRABAJADOR = W.cve107
LEFT JOIN (SELECT CLAVE_TRABAJADOR, MAX(CASE PROPIEDAD WHEN 'Telefono1' THEN VALOR END) AS telefono1, MAX(CASE PROPIEDAD WHEN 'Telefono2' THEN VALOR END) AS telefono2,
  MAX(CASE PROPIEDAD WHEN 'Telefono3' THEN VALOR END) AS telefono3, MAX(CASE PROPIEDAD WHEN 'EstadoCivil' THEN VALOR END) AS edo_civil,
  MAX(CASE PROPIEDAD WHEN 'Padre' THEN VALOR END) AS nom_padre, MAX(CASE PROPIEDAD WHEN 'Madre' THEN VALOR END) AS nom_madre,
  MAX(CASE PROPIEDAD WHEN 'Nacionalidad' THEN VALOR END) AS nacionalidad, MAX(CASE PROPIEDAD WHEN 'Localidad' THEN VALOR END) AS localidad,
  MAX(CASE PROPIEDAD WHEN 'SemanaReducida' THEN VALOR END) AS semana_reducida, MAX(CASE PROPIEDAD WHEN 'UnidadMedica' THEN VALOR END) AS unidad_medica,
  MAX(CASE PROPIEDAD WHEN 'LlamarAccidente' THEN VALOR END) AS llamar_a, MAX(CASE PROPIEDAD WHEN 'TelefonoAccidente' THEN VALOR END) AS telefono_a,
  MAX(CASE PROPIEDAD WHEN 'TipoSangre' THEN VALOR END) AS tipo_sangre FROM dbTRABAJADOR_CAPTURA GROUP BY CLAVE_TRABAJADOR) C ON C.CLAVE_TRABAJADOR = W.cve107
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY W.cve107;
