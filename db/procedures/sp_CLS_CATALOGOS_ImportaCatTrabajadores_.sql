-- sp_CLS_CATALOGOS_ImportaCatTrabajadores_ @Operacion, @CveTrab, @CveEmpresa and the worker's record as the sheet names it: name, entry date, state,
-- factor and salaries, branch, department, position, address, personal data, payroll, account, affiliation and mail (CLS_CATALOGOS.ImportaCatTrabajadores,
-- NR700010): Operacion 'I' empties the workers for a first load; 'C' keeps the worker of the company in the worker tables, added when new, and his
-- address and personal values where the employee capture keeps them (dbTRABAJADOR_CAPTURA, which dbDOMICILIOS reads; the states, level and degree in dbENC76).
DELETE FROM dbENC70 WHERE @Operacion = 'I';
DELETE FROM dbENC73 WHERE @Operacion = 'I';
DELETE FROM dbENC76 WHERE @Operacion = 'I';
DELETE FROM dbENC77 WHERE @Operacion = 'I';
DELETE FROM dbTRABAJADOR_CAPTURA WHERE PROPIEDAD IN ('Calle', 'Numero', 'Colonia', 'Poblacion', 'CP', 'Telefono1', 'Telefono2', 'Telefono3', 'EstadoCivil', 'Padre', 'Madre',
  'Nacionalidad', 'Localidad', 'SemanaReducida', 'UnidadMedica', 'LlamarAccidente', 'TelefonoAccidente', 'TipoSangre')
  AND (@Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab));
DELETE FROM dbTRABCORREO WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab);
INSERT INTO dbENC70 (NUM_DOC) SELECT N FROM (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 AS N FROM dbENC70)
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa);
INSERT INTO dbENC73 (NUM_DOC) SELECT N FROM (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 AS N FROM dbENC73)
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa);
INSERT INTO dbENC76 (NUM_DOC) SELECT N FROM (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 AS N FROM dbENC76)
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa);
INSERT INTO dbENC77 (NUM_DOC, cve107, cve340, fha569, num74, num75, num76)
SELECT N, @CveTrab, @CveEmpresa, CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103), (SELECT MAX(NUM_DOC) FROM dbENC70), (SELECT MAX(NUM_DOC) FROM dbENC73),
  (SELECT MAX(NUM_DOC) FROM dbENC76)
FROM (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 AS N FROM dbENC77) WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa);
UPDATE dbENC77 SET txt93 = @nombre, txt91 = @a_paterno, txt92 = @a_materno, fha90 = CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103), cve343 = @activo,
  cve329 = @TipoFactor, num316 = NULLIF(@Factor, ''), num65 = NULLIF(@s_diario, ''), num66 = NULLIF(@s_variable, ''), num67 = NULLIF(@s_integrado, ''),
  num273 = NULLIF(@s_infonavit, ''), cve111 = @CveSucursal, cve109 = @CveDepartamento, cve110 = @CvePuesto
WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa;
UPDATE dbENC70 SET txt107 = @afiliacion, txt110 = @tipo_contrato WHERE NUM_DOC = (SELECT num74 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa);
UPDATE dbENC73 SET cve116 = @tipo_nomina, cve117 = @turno, txt123 = @Rfc, TIPO_PAGO = @forma_pago, PTU = @derecho_ptu, DESCANSO1 = NULLIF(@descanso1, ''),
  DESCANSO2 = NULLIF(@descanso2, ''), CURP = @curp, CUENTA_BANCARIA = @Cuenta, NUMERO_TARJETA = @numero_tarjeta
WHERE NUM_DOC = (SELECT num75 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa);
UPDATE dbENC76 SET fha146 = CONVERT(DATETIME, NULLIF(@f_nacimiento, ''), 103), txt143 = @sexo, txt138 = @Estado, txt145 = @escolaridad, txt147 = @l_nacimiento,
  txt586 = @carrera
WHERE NUM_DOC = (SELECT num76 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa);
INSERT INTO dbTRABAJADOR_CAPTURA (CLAVE_TRABAJADOR, PROPIEDAD, VALOR)
SELECT @CveTrab, P, V FROM (SELECT 'Calle' AS P, @Calle AS V UNION ALL SELECT 'Numero', @Numero UNION ALL SELECT 'Colonia', @Colonia
  UNION ALL SELECT 'Poblacion', @Municipio UNION ALL SELECT 'CP', NULLIF(@Cp, '') UNION ALL SELECT 'Telefono1', @Telefono1 UNION ALL SELECT 'Telefono2', @Telefono2
  UNION ALL SELECT 'Telefono3', @Telefono3 UNION ALL SELECT 'EstadoCivil', @edo_civil UNION ALL SELECT 'Padre', @nom_padre UNION ALL SELECT 'Madre', @nom_madre
  UNION ALL SELECT 'Nacionalidad', @nacionalidad UNION ALL SELECT 'Localidad', @localidad UNION ALL SELECT 'SemanaReducida', @semana_reducida
  UNION ALL SELECT 'UnidadMedica', @unidad_medica UNION ALL SELECT 'LlamarAccidente', @llamar_a UNION ALL SELECT 'TelefonoAccidente', @telefono_a
  UNION ALL SELECT 'TipoSangre', @tipo_sangre) WHERE @Operacion = 'C';
INSERT INTO dbTRABCORREO (CLAVE_TRABAJADOR, CORREO_ELECTRONICO) SELECT @CveTrab, @correo WHERE @Operacion = 'C' AND IFNULL(@correo, '') <> '';
