-- sp_GRL_GetAbonosTrabajadores_ (CLS_PRESTAMOS.GetAbonosTrabajadores, NC390012): every loan's payments, which the screen filters by loan.
SELECT ID, ID_PRESTAMO, FECHA AS fecha, CLAVE_PERIODO, TIPO_NOMINA AS tipo_nomina, ABONO AS abono, DESCRIPCION AS descripcion, TIPO_MOVIMIENTO AS tipo_movimiento
FROM dbTRABPRESTAMO_ABONO ORDER BY ID_PRESTAMO, FECHA, ID;
