-- sp_CAL_GetIncidenciasDeTrabajadores_ @TipoNomina, @CVEEMPRESA (MOD_TABLAS.SetNOMINA): the captures (cap1-cap3) of the
-- payroll type's current period, per worker and concept; the engine's own lines are no captures.
SELECT N.CLAVE_TRABAJADOR, N.CLAVE_CONCEPTO, N.CAP1 AS cap1, N.CAP2 AS cap2, N.CAP3 AS cap3
FROM dbTRABNOMI_ACT N INNER JOIN dbENC46 T ON T.txt61 = N.CLAVE_PERIODO AND T.CLAVE_EMPRESA = N.CLAVE_EMPRESA
WHERE T.cve63 = @TipoNomina AND N.CLAVE_EMPRESA = @CVEEMPRESA AND N.CAPTURADO = 1
ORDER BY N.CLAVE_TRABAJADOR, N.CLAVE_CONCEPTO;
