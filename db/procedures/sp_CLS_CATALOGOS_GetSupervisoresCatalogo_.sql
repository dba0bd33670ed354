-- sp_CLS_CATALOGOS_GetSupervisoresCatalogo_ (CLS_CATALOGOS.GetSupervisoresCatalogo): the workers another worker has as supervisor.
SELECT T.cve107 AS clave_trabajador, T.txt93 || ' ' || T.txt91 || ' ' || T.txt92 AS Nombre FROM dbENC77 T
WHERE T.cve107 IN (SELECT REL_CLAVE_SUPERVISOR FROM dbENC73) ORDER BY T.cve107;
