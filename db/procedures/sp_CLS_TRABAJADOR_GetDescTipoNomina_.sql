-- sp_CLS_TRABAJADOR_GetDescTipoNomina_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.DescTipoNomina): the name of the worker's payroll type.
SELECT T.txt60 AS descripcion FROM dbENC77 E JOIN dbENC73 N ON N.NUM_DOC = E.num75 JOIN dbENC46 T ON T.cve63 = N.cve116 AND T.CLAVE_EMPRESA = E.cve340
WHERE E.cve107 = @CLAVE_TRABAJADOR;
