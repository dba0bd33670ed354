-- sp_CLS_CATALOGOS_ExportaSaldos_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaSaldos, NR720010): the loans and balances of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT S.CLAVE_TRABAJADOR AS clave_trabajador, S.CLAVE_CONCEPTO AS clave_concepto, S.FECHA AS fecha, S.ESTADO AS estado, S.IMPORTE AS importe,
  S.INTERES AS intereses, S.DESCUENTO AS descuento, S.SALDO AS saldo, S.DESCRIPCION AS descripcion, S.NUMERO_CHEQUE AS cheque, NULL AS periodo,
  (SELECT SUM(A.ABONO) FROM dbTRABPRESTAMO_ABONO A WHERE A.ID_PRESTAMO = S.ID) AS abono, @CveEmpresaDes AS empresa
FROM dbTRABPRESTAMO S INNER JOIN dbENC77 W ON W.cve107 = S.CLAVE_TRABAJADOR
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY S.CLAVE_TRABAJADOR, S.CLAVE_CONCEPTO;
