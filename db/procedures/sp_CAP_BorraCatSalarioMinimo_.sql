-- sp_CAP_BorraCatSalarioMinimo_ @REGID (CLS_GENERAL.BorraCatSalarioMinimo, NC860010): the minimum wages' row.
DELETE FROM dbSALARIOSMINIMOS WHERE rowid = @REGID;
