-- sp_CLS_TRABAJADOR_GetSupervisoresByEmpresa_ @CLAVE_EMPRESA (CLS_TRABAJADOR.GetSupervisoresByEmpresa): the company's workers that are the
-- supervisor (REL_CLAVE_SUPERVISOR) of an active worker.
SELECT S.cve107 AS CLAVE_TRABAJADOR, S.txt91 || ' ' || S.txt92 || ' ' || S.txt93 AS nombre_completo FROM dbENC77 S
WHERE S.cve340 = @CLAVE_EMPRESA AND S.cve107 IN (SELECT N.REL_CLAVE_SUPERVISOR FROM dbENC77 W JOIN dbENC73 N ON N.NUM_DOC = W.num75 WHERE W.cve343 = 'SI')
ORDER BY S.cve107;
