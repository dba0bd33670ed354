-- sp_CAT_ValidaExisteCatPuestoReplica_ @CLAVE_EMPRESA, @CLAVE_PUESTO (CLS_GENERAL.ValidaExisteCatPuestoReplica_, NC890011): EXISTE SI when the
-- company's position stands in a department that no replication put it in.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbENC5 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND cve10 = @CLAVE_PUESTO AND IFNULL(CLAVE_DEPTO, '') <> ''
  AND IFNULL(REPLICADO, 'NO') <> 'SI') THEN 'SI' ELSE 'NO' END AS EXISTE;
