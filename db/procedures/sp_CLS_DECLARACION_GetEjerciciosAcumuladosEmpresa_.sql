-- sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_ @CVEEMPRESA (CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa): the years the company
-- has accumulated totals of, the latest first.
SELECT DISTINCT ANIO AS ejercicio FROM dbTRABACUM_M WHERE CLAVE_EMPRESA = @CVEEMPRESA ORDER BY 1 DESC;
