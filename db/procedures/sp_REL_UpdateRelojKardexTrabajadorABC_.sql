-- sp_REL_UpdateRelojKardexTrabajadorABC_ @CLAVE_TRABAJADOR, @CLAVE_TURNO, @CLAVE_JEFE, the clock flags (CLS_GENERAL.UpdateRelojKardexTrabajadorABC, NC100010):
-- the worker's shift, supervisor and clock settings (dbENC73); the rest days and current shift stay in the worker's capture.
UPDATE dbENC73 SET cve117 = @CLAVE_TURNO, REL_CLAVE_SUPERVISOR = @CLAVE_JEFE, REL_PERMITIR_CHECAR = @permitir_checar, REQUIERE_CHECAR = @requiere_checar,
  REL_HORAS_EXTRAS = @horas_extras, REL_HORARIO_FLEXIBLE = @horario_flexible, REL_PRIMA_DOMINICAL = @prima_dominical, REL_FESTIVOS_TRABAJADOS = @festivos_trabajados
WHERE NUM_DOC = (SELECT num75 FROM dbENC77 WHERE cve107 = @CLAVE_TRABAJADOR);
