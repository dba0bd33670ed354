-- sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresaByOrigen_ @CVEEMPRESA, @ORIGEN (CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresaByOrigen, NR200010):
-- the years the company has accumulated totals of, the latest first; the accumulated totals here have one origin, the payroll.
SELECT DISTINCT ANIO AS ejercicio FROM dbTRABACUM_M WHERE CLAVE_EMPRESA = @CVEEMPRESA ORDER BY 1 DESC;
