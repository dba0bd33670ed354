-- sp_CLS_CATALOGOS_ImportaCatTrabajadoresIntegral_ @Operacion, the worker's record as sp_CLS_CATALOGOS_ImportaCatTrabajadores_ takes it and the names of
-- his company (@DesEmpresa, @Rfc_Empresa), employer registration, branch, department, cost center, position, factor type, payroll type and shift
-- (CLS_CATALOGOS.ImportaCatTrabajadoresIntegral, NR700010): 'C' adds each of those that the company lacks, then keeps the worker as the workers' import does.
INSERT INTO dbENC102 (NUM_DOC, cve153, txt204, txt205, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC102), @CveEmpresa, @DesEmpresa, @Rfc_Empresa, @CveEmpresa
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC102 WHERE cve153 = @CveEmpresa);
INSERT INTO dbENC128 (NUM_DOC, cve13, txt8) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC128), @CveRegPatronal, @DesRegPatronal
WHERE @Operacion = 'C' AND IFNULL(@CveRegPatronal, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC128 WHERE cve13 = @CveRegPatronal);
INSERT INTO dbENC7 (NUM_DOC, cve16, cve349, txt12, txt163) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC7), @CveSucursal, @CveEmpresa, @DesSucursal, @CveRegPatronal
WHERE @Operacion = 'C' AND IFNULL(@CveSucursal, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC7 WHERE cve349 = @CveEmpresa AND cve16 = @CveSucursal);
INSERT INTO dbENC1 (NUM_DOC, cve1, txt1, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC1), @CveCentroCosto, @DesCCosto, @CveEmpresa
WHERE @Operacion = 'C' AND IFNULL(@CveCentroCosto, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC1 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve1 = @CveCentroCosto);
INSERT INTO dbENC2 (NUM_DOC, cve3, txt2, CLAVE_EMPRESA, cve4) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC2), @CveDepartamento, @DesDepto, @CveEmpresa, @CveCentroCosto
WHERE @Operacion = 'C' AND IFNULL(@CveDepartamento, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC2 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve3 = @CveDepartamento);
INSERT INTO dbENC5 (NUM_DOC, cve10, txt6, CLAVE_EMPRESA, CLAVE_DEPTO, txt342) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC5), @CvePuesto, @DesPuesto, @CveEmpresa,
  @CveDepartamento, @TipoFactor
WHERE @Operacion = 'C' AND IFNULL(@CvePuesto, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC5 WHERE CLAVE_EMPRESA = @CveEmpresa AND CLAVE_DEPTO = @CveDepartamento AND cve10 = @CvePuesto);
INSERT INTO dbENC4 (NUM_DOC, cve6, cve7, txt4, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC4), @TipoFactor, @CatFactor, @DesFactor, @CveEmpresa
WHERE @Operacion = 'C' AND IFNULL(@TipoFactor, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC4 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve6 = @TipoFactor);
INSERT INTO dbENC46 (NUM_DOC, cve63, CLAVE_EMPRESA, CATEGORIA, txt60) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC46), @tipo_nomina, @CveEmpresa, @CatNomina, @DesNomina
WHERE @Operacion = 'C' AND IFNULL(@tipo_nomina, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC46 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve63 = @tipo_nomina);
INSERT INTO dbHORARIOS (CLAVE_HORARIO, CLAVE_EMPRESA, descripcion) SELECT @turno, @CveEmpresa, @DesTurno
WHERE @Operacion = 'C' AND IFNULL(@turno, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbHORARIOS WHERE CLAVE_EMPRESA = @CveEmpresa AND CLAVE_HORARIO = @turno);
EXEC sp_CLS_CATALOGOS_ImportaCatTrabajadores_ @Operacion = @Operacion, @CveTrab = @CveTrab, @nombre = @nombre, @a_paterno = @a_paterno,
  @a_materno = @a_materno, @alta_reingreso = @alta_reingreso, @activo = @activo, @TipoFactor = @TipoFactor, @Factor = @Factor, @s_diario = @s_diario,
  @s_variable = @s_variable, @s_integrado = @s_integrado, @s_infonavit = @s_infonavit, @CveEmpresa = @CveEmpresa, @CveSucursal = @CveSucursal,
  @CveDepartamento = @CveDepartamento, @CvePuesto = @CvePuesto, @Calle = @Calle, @Numero = @Numero, @Colonia = @Colonia, @Cp = @Cp,
  @Municipio = @Municipio, @Estado = @Estado, @sexo = @sexo, @edo_civil = @edo_civil, @f_nacimiento = @f_nacimiento, @Rfc = @Rfc, @Cuenta = @Cuenta,
  @descanso1 = @descanso1, @descanso2 = @descanso2, @tipo_nomina = @tipo_nomina, @turno = @turno, @forma_pago = @forma_pago,
  @derecho_ptu = @derecho_ptu, @afiliacion = @afiliacion, @curp = @curp, @tipo_contrato = @tipo_contrato, @numero_tarjeta = @numero_tarjeta,
  @correo = @correo, @Telefono1 = @Telefono1, @Telefono2 = @Telefono2, @Telefono3 = @Telefono3, @escolaridad = @escolaridad, @l_nacimiento = @l_nacimiento,
  @nom_padre = @nom_padre, @nom_madre = @nom_madre, @nacionalidad = @nacionalidad, @carrera = @carrera, @localidad = @localidad, @semana_reducida = @semana_reducida,
  @unidad_medica = @unidad_medica, @llamar_a = @llamar_a, @telefono_a = @telefono_a, @tipo_sangre = @tipo_sangre
