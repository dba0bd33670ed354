-- sp_CAT_BuscaDeptoPuestoByEmpresa_ @CLAVE_COMPANIA, @CLAVE_DEPTO, @CLAVE_PUESTO (CLS_GENERAL.BuscaDeptoPuestosByEmpresa, NC620011): EXISTE SI when the
-- department already has the position, which a position moved there may not take again, else NO.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbENC5 WHERE CLAVE_EMPRESA = @CLAVE_COMPANIA AND CLAVE_DEPTO = @CLAVE_DEPTO AND cve10 = @CLAVE_PUESTO) THEN 'SI' ELSE 'NO' END AS EXISTE;
