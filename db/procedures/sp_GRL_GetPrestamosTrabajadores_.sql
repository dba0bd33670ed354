-- sp_GRL_GetPrestamosTrabajadores_ (CLS_PRESTAMOS.GetPrestamosTrabajadores): every worker's loans, in the columns of sp_GRL_GetPrestamoByID_.
SELECT P.ID, P.CLAVE_TRABAJADOR, P.CLAVE_CONCEPTO, C.txt79 AS nombre_concepto, P.FECHA AS fecha, COALESCE(P.ESTADO, 'ACTIVO') AS estado, P.IMPORTE AS importe,
  P.TIPO_INTERES AS tipo_interes, P.INTERES AS interes, P.DESCUENTO AS descuento, P.SALDO AS saldo, P.NUMERO_CHEQUE AS numero_cheque, P.DESCRIPCION AS descripcion
FROM dbTRABPRESTAMO P LEFT JOIN dbENC49 C ON C.cve93 = P.CLAVE_CONCEPTO ORDER BY P.CLAVE_TRABAJADOR, P.FECHA, P.ID;
