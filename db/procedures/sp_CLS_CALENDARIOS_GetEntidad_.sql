-- sp_CLS_CALENDARIOS_GetEntidad_ (CLS_CALENDARIOS.GetEntidad): the federal entities and their payroll tax.
SELECT clave AS CLAVE_ENTIDAD, abreviacion AS ABREVIACION, descripcion AS NOMBRE, porcentaje AS IMPUESTO FROM dbENC194 ORDER BY clave;
