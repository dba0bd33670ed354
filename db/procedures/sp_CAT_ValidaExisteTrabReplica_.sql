-- sp_CAT_ValidaExisteTrabReplica_ @CLAVE_EMPRESA, @CLAVE_PUESTO (CLS_GENERAL.ValidaExisteTrabReplica, NC890011): EXISTE SI when a worker of
-- the company holds the position.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbENC77 WHERE cve340 = @CLAVE_EMPRESA AND cve110 = @CLAVE_PUESTO) THEN 'SI' ELSE 'NO' END AS EXISTE;
