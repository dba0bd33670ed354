-- sp_CAL_Get_No_Prima_ @clave_trabajador (Get_No_Primas_, Get_No_Primas2_ of the formularios: the Sunday premium, concept 19): what is
-- captured of 19 for the worker in his payroll type's current period, cap1 and cap2.
SELECT N.CAP1 AS cap1, N.CAP2 AS cap2
FROM dbENC77 E INNER JOIN dbENC73 P ON E.num75 = P.NUM_DOC INNER JOIN dbENC46 T ON T.CLAVE_EMPRESA = E.cve340 AND T.cve63 = P.cve116
  INNER JOIN dbTRABNOMI_ACT N ON N.CLAVE_TRABAJADOR = E.cve107 AND N.CLAVE_EMPRESA = E.cve340 AND N.CLAVE_PERIODO = T.txt61
WHERE E.cve107 = @clave_trabajador AND N.CLAVE_CONCEPTO = '19';
