-- sp_CLS_CATALOGOS_ExportaCatTrabajadores_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaCatTrabajadores, NR720010): the origin company's workers (activo SI, NO or * for both), keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT W.cve107 AS clave, W.txt93 AS nombre, W.txt91 AS a_paterno, W.txt92 AS a_materno, W.fha90 AS alta_reingreso, W.cve343 AS activo, W.cve329 AS t_factor,
  W.num316 AS factor, W.num65 AS s_diario, W.num66 AS s_variable, W.num67 AS s_integrado, W.num273 AS s_infonavit, @CveEmpresaDes AS cve_empresa,
  W.cve111 AS cve_sucursal, W.cve109 AS cve_depto, (SELECT cve4 FROM dbENC2 WHERE CLAVE_EMPRESA = W.cve340 AND cve3 = W.cve109) AS cve_ccosto, W.cve110 AS cve_puesto,
  D.CALLE AS calle, D.NUMERO AS numero, D.COLONIA AS colonia, D.CP AS cp, D.POBLACION AS municipio, D.ESTADO AS estado, NULL AS telefono1, NULL AS telefono2,
  NULL AS telefono3, P.txt143 AS sexo, P.txt138 AS edo_civil, NULL AS escolaridad, P.fha146 AS f_nacimiento, NULL AS l_nacimiento, NULL AS nom_padre,
  NULL AS nom_madre, NULL AS nacionalidad, NULL AS carrera, NULL AS localidad, N.txt123 AS rfc, N.CUENTA_BANCARIA AS cta_banco, N.DESCANSO1 AS descanso1,
  N.DESCANSO2 AS descanso2, N.cve116 AS tipo_nomina, N.cve117 AS turno, N.TIPO_PAGO AS forma_pago, N.PTU AS derecho_ptu, I.txt107 AS afiliacion, N.CURP AS curp,
  I.txt110 AS tipo_contrato, NULL AS semana_reducida, NULL AS unidad_medica, NULL AS llamar_a, NULL AS telefono_a, NULL AS tipo_sangre,
  N.NUMERO_TARJETA AS numero_tarjeta, (SELECT CORREO_ELECTRONICO FROM dbTRABCORREO C WHERE C.CLAVE_TRABAJADOR = W.cve107) AS correo
FROM dbENC77 W LEFT JOIN dbENC70 I ON I.NUM_DOC = W.num74 LEFT JOIN dbENC73 N ON N.NUM_DOC = W.num75 LEFT JOIN dbENC76 P ON P.NUM_DOC = W.num76 LEFT JOIN dbDOMICILIOS D ON D.CLAVE_TRABAJADOR = W.cve107
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY W.cve107;
