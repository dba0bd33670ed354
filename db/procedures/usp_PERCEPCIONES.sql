-- usp_PERCEPCIONES @E concept, @T worker, @P period, @ISCAP; out @TOTAL (CLS_NOMINA_BASE_SQL.ProcesarCalculo): the perceptions, what
-- the perception concepts (dbENC49 type P) of the concept's calculation came to, as each kept it in dbCONCEPTOSCALCULO.
SELECT @TOTAL = IFNULL(SUM(C.TOTAL), 0) FROM dbCONCEPTOSCALCULO C INNER JOIN dbENC49 K ON K.cve93 = C.CLAVE
WHERE K.cve94 = 'P' AND C.TIPO_CALCULO IN (SELECT TIPO_CALCULO FROM dbCONCEPTOSCALCULO WHERE CLAVE = @E);
