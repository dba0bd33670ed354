-- sp_CLS_CALENDARIOS_UpdateEntidad_ @CLAVE_ENTIDAD, @IMPUESTO (CLS_CALENDARIOS.UpdateEntidad): the entity's payroll tax.
UPDATE dbENC194 SET porcentaje = @IMPUESTO WHERE clave = @CLAVE_ENTIDAD;
