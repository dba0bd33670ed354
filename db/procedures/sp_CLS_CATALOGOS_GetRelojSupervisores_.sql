-- sp_CLS_CATALOGOS_GetRelojSupervisores_ @CLAVE_EMPRESA (CLS_CATALOGOS.GetRelojSupervisores): the company's workers who supervise others.
SELECT T.cve107 AS clave_trabajador, T.txt93 || ' ' || T.txt91 || ' ' || T.txt92 AS Nombre FROM dbENC77 T
WHERE T.cve340 = @CLAVE_EMPRESA AND T.cve107 IN (SELECT REL_CLAVE_SUPERVISOR FROM dbENC73) ORDER BY T.cve107;
