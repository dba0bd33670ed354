-- sp_CLS_PERIODO_GetTablasISPT_ (CLS_PERIODO.GetTablasISPT): the income tax tables a payroll type may take (CLAVE, DESCRIPCION):
-- those of a period length (TABLA 113-NN gives NN) and 99, the monthly table 113.
SELECT DISTINCT substr(TABLA, 5) AS CLAVE, 'ISPT ' || TABLA AS DESCRIPCION FROM TABLAS_IMPUESTOS WHERE TABLA LIKE '113-%'
UNION SELECT '99', 'ISPT 113 MENSUAL' ORDER BY 1;
