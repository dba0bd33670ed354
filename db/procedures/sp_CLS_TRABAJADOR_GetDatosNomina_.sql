-- sp_CLS_TRABAJADOR_GetDatosNomina_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetTrabajadorDatosNomina, CLS_TRABAJADORc.GetTrabajadorDatosNomina): the
-- worker's payroll data, as sp_CAL_GetDatosNomina_ gives them for a payroll.
SELECT E.cve107 AS CLAVE_TRABAJADOR, N.txt123 AS rfc, N.cve116 AS CLAVE_TIPO_NOMINA, N.cve117 AS CLAVE_TURNO, N.TIPO_PAGO AS tipo_pago,
  N.PTU AS ptu, N.COMISIONES AS comisiones, N.DESCANSO1 AS descanso1, N.DESCANSO2 AS descanso2, N.CUOTA_SINDICAL
FROM dbENC77 E INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC WHERE E.cve107 = @CLAVE_TRABAJADOR;
