-- sp_CLS_TRABAJADOR_GetKardexTotal_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetTrabajadorKardexTotal, NC100010): the worker's record from the worker
-- tables, each column named as the property it fills (the rest days by the name of the day, 1 Monday to 7 Sunday); whether he has
-- notes, and his latest termination; his mail address (dbTRABCORREO) and his department's cost center.
SELECT E.cve107 AS Clave, E.txt91 AS Paterno, E.txt92 AS Materno, E.txt93 AS Nombre, E.fha90 AS FechaIngreso, E.fha569 AS FechaAlta,
  E.cve340 AS ClaveCompania, E.cve111 AS ClaveSucursal, E.cve109 AS ClaveDepartamento, E.cve110 AS ClavePuesto, E.cve329 AS TipoFactor,
  E.num316 AS FactorIntegracion, E.num65 AS SueldoDiario, E.num66 AS SueldoVariable, E.num67 AS SueldoIntegrado, E.num273 AS SueldoInfonavit, E.cve343 AS Activo,
  S.txt107 AS Afiliacion, S.txt110 AS TipoContratacion, N.cve116 AS ClaveTipoNomina, N.cve117 AS ClaveTurno, N.txt123 AS RFC, N.TIPO_PAGO AS TipoPago,
  N.BANCO AS Clave_Banco, N.PTU AS PTU, CASE N.DESCANSO1 WHEN 1 THEN 'LUNES' WHEN 2 THEN 'MARTES' WHEN 3 THEN 'MIERCOLES' WHEN 4 THEN 'JUEVES' WHEN 5 THEN 'VIERNES' WHEN 6 THEN 'SABADO' WHEN 7 THEN 'DOMINGO' ELSE 'NINGUNO' END AS Descanso1,
  CASE N.DESCANSO2 WHEN 1 THEN 'LUNES' WHEN 2 THEN 'MARTES' WHEN 3 THEN 'MIERCOLES' WHEN 4 THEN 'JUEVES' WHEN 5 THEN 'VIERNES' WHEN 6 THEN 'SABADO' WHEN 7 THEN 'DOMINGO' ELSE 'NINGUNO' END AS Descanso2, P.fha146 AS FechaNacimiento, P.txt143 AS Sexo,
  N.CUENTA_BANCARIA AS CuentaBancaria, N.NUMERO_TARJETA AS Numero_Tarjeta, N.CUENTA_CLABE AS CLABE, N.CALCULAR_NOMINA = 'SI' AS CalcularNomina, N.COMISIONES AS Comisiones,
  N.CUOTA_SINDICAL AS CuotaSindical, N.CURP AS Curp, N.REFERENCIA AS Referencia, N.FECHA_INICIO_PENSION AS FechaInicioPension, N.TIPO_PENSION AS TipoPension,
  N.TRATAMIENTO_PENSION AS TratamientoPension, N.VALOR_PENSION AS ValorPension,
  S.NUM_CRED_INFO AS FolioCredito, S.FECHA_OTORGA_INFO AS FechaOtorgamiento, S.FECHA_I_CRED AS FechaIniciaCredito, S.PORC_CRED_INFO AS ValorCredito,
  S.PORC_CRED_BIM AS ValorBimestral, S.TIPO_CREDITO_INFO AS TipoCredito,
  (SELECT C.CORREO_ELECTRONICO FROM dbTRABCORREO C WHERE C.CLAVE_TRABAJADOR = E.cve107) AS CorreoElectronico,
  (SELECT D.cve4 FROM dbENC2 D WHERE D.CLAVE_EMPRESA = E.cve340 AND D.cve3 = E.cve109) AS ClaveCentroDeCosto,
  P.txt145 AS Escolaridad, P.txt586 AS Carrera, P.CVE_INSTITUTO AS Cveinstituto, P.txt138 AS Estado, P.txt147 AS LugarNacimiento,
  N.SUELDO_MENSUAL AS SueldoMensual,
  (SELECT COUNT(*) FROM dbNOTAS T WHERE T.CLAVE_TRABAJADOR = E.cve107) > 0 AS Tiene_Notas,
  (SELECT MAX(B.FECHA_BAJA) FROM dbBAJAS B WHERE B.CLAVE_TRABAJADOR = E.cve107) AS FechaBaja
FROM dbENC77 E LEFT JOIN dbENC70 S ON S.NUM_DOC = E.num74 LEFT JOIN dbENC73 N ON N.NUM_DOC = E.num75 LEFT JOIN dbENC76 P ON P.NUM_DOC = E.num76
WHERE E.cve107 = @CLAVE_TRABAJADOR;
