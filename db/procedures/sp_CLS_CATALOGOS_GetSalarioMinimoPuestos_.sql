-- sp_CLS_CATALOGOS_GetSalarioMinimoPuestos_ @FECHA (CLS_CATALOGOS.GetSalarioMinimoPuestos): the general minimum wage in force on the date.
SELECT MINIMO_A FROM dbSALARIOSMINIMOS WHERE FECHA <= @FECHA ORDER BY FECHA DESC LIMIT 1;
