-- sp_CLS_CATALOGOS_GetRelacionDepartamentoPuesto_ (CLS_CATALOGOS.GetRelacionDepartamentoPuesto, NC100010): each position with its department.
SELECT CLAVE_EMPRESA, CLAVE_DEPTO, cve10 AS CLAVE_PUESTO FROM dbENC5 ORDER BY CLAVE_DEPTO, cve10;
