-- usp_SUELDO @E concept, @T worker, @P period, @ISCAP; out @CAP1 @CAP2 @CAP3 @TOTAL @EXENTO @GRAVADO (CLS_NOMINA_BASE_SQL.ProcesarCalculo):
-- the salary, the days the worker worked less his unjustified absences (dbTRABAJADORESCALCULO) at his daily wage, all taxable.
SELECT @CAP1 = DIASTRABAJADOS - IFNULL(DIASF, 0), @TOTAL = SUELDODIARIO * (DIASTRABAJADOS - IFNULL(DIASF, 0)) FROM dbTRABAJADORESCALCULO WHERE CLAVE_TRABAJADOR = @T;
SET @GRAVADO = @TOTAL;
