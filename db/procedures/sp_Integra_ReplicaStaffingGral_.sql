-- sp_Integra_ReplicaStaffingGral_ (CLS_GENERAL.IntegraReplicaStaffingGral, NC890011): after a replication, the staffing holds each replicated
-- position in each of its departments and the company's branches, with no workers at any level, and none of the departments it left.
DELETE FROM dbSTAFFING WHERE EXISTS (SELECT 1 FROM dbENC5 P WHERE P.CLAVE_EMPRESA = dbSTAFFING.clave_empresa AND P.cve10 = dbSTAFFING.CLAVE_PUESTO
    AND P.REPLICADO = 'SI')
  AND NOT EXISTS (SELECT 1 FROM dbENC5 P WHERE P.CLAVE_EMPRESA = dbSTAFFING.clave_empresa AND P.cve10 = dbSTAFFING.CLAVE_PUESTO
    AND P.CLAVE_DEPTO = dbSTAFFING.CLAVE_DEPTO);
INSERT INTO dbSTAFFING (clave_empresa, CLAVE_SUCURSAL, CLAVE_DEPTO, CLAVE_PUESTO, porc0, porc5, porc10, porc15, porc20, porc25, porc30, porc35, porc40,
  porc45, porc50, porc55, porc60, porc65, porc70, porc75, porc80, porc85, porc90, porc95, porc100)
SELECT DISTINCT P.CLAVE_EMPRESA, S.cve16, P.CLAVE_DEPTO, P.cve10, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0
FROM dbENC5 P JOIN dbENC7 S ON S.cve349 = P.CLAVE_EMPRESA WHERE P.REPLICADO = 'SI' AND IFNULL(P.CLAVE_DEPTO, '') <> '' AND NOT EXISTS (SELECT 1
  FROM dbSTAFFING F WHERE F.clave_empresa = P.CLAVE_EMPRESA AND F.CLAVE_SUCURSAL = S.cve16 AND F.CLAVE_DEPTO = P.CLAVE_DEPTO AND F.CLAVE_PUESTO = P.cve10);
