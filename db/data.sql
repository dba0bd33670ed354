-- A small data set that a try can load: the user user/password, one company (01) with one branch,
-- a few workers, the fortnightly payroll type 1 and its periods 202401 (closed) and 202402 (current).
INSERT INTO USUARIOS VALUES ('user', 'password', 'USR', 'Usuario de prueba', 'ADMIN');
INSERT INTO dbCAT_SEC VALUES ('user', 'NOMINA', 0);

INSERT INTO dbENC102 (NUM_DOC, cve153, txt204, txt205, CLAVE_GRUPO, CLAVE_EMPRESA, PREFIJO) VALUES (1, '01', 'EMPRESA DEMO SA DE CV', 'EDE010101AAA', '01', '01', NULL);
INSERT INTO dbENC7 (NUM_DOC, cve16, cve349, txt12, txt163) VALUES (1, '01', '01', 'MATRIZ', 'A1234567890');
INSERT INTO dbENC128 (NUM_DOC, cve13, cve14, num156) VALUES (1, 'A1234567890', 'A', 0.54355);
-- The satellites a branch is served by (NC580011): R receipts, A audit, G safekeeping.
INSERT INTO dbCONFIG_SATELITES (PRODUCTO, REFERENCIA) VALUES ('ReciboNet', 'RECIBOS'), ('AuditaNet', 'AUDITORIA'), ('Guardata', 'RESGUARDO');
INSERT INTO dbENC2 (NUM_DOC, cve3, txt2, CLAVE_EMPRESA, cve4, CVE_CATEGORIA, cve_division, clave_supervisor) VALUES (1, '01', 'ADMINISTRACION', '01', '01', '01', '01', '9');
-- The company's division and the department categories (NC610011 selects 00 for a new department).
INSERT INTO dbDIVISIONES (CLAVE, DESCRIPCION, CUENTA, CLAVE_EMPRESA) VALUES ('01', 'CORPORATIVO', '', '01');
INSERT INTO dbCATCATEGORIADEP (CLAVE_CAT, DESCRIPCION) VALUES ('00', 'SIN CATEGORIA'), ('01', 'ADMINISTRATIVA');
INSERT INTO dbENC5 (NUM_DOC, cve10, txt6, CLAVE_EMPRESA, CLAVE_DEPTO, txt342, num10, CUOTA_SINDICAL, FACTOR_SD, TOPE_SM, PROY_IMPORTE, num9, CVE_STPS_OCUPACION) VALUES (1, '01', 'AUXILIAR', '01', '01', 'F1', 5, 0, 1, 25, 0, 1000, '08');
INSERT INTO dbENC4 VALUES (1, 'F1', 'F1', 'PRESTACIONES DE LEY', '01', 'SI');
-- The benefits by year of seniority (bonus and vacation days, premium %, factor) up to the tenth, past what the workers reach.
INSERT INTO dbDET4 (NUM_DOC, cve9, num2, num3, num4, num7) VALUES (1, 1, 15, 12, 25, 1.0493), (1, 2, 15, 14, 25, 1.0500), (1, 3, 15, 16, 25, 1.0507), (1, 4, 15, 18, 25, 1.0514), (1, 5, 15, 20, 25, 1.0521),
  (1, 6, 15, 22, 25, 1.0562), (1, 7, 15, 22, 25, 1.0562), (1, 8, 15, 22, 25, 1.0562), (1, 9, 15, 22, 25, 1.0562), (1, 10, 15, 22, 25, 1.0562);

INSERT INTO dbENC70 (NUM_DOC, txt107, txt110) VALUES (1, '12345678911', 'INDETERMINADO'), (2, '12345678929', 'INDETERMINADO'), (3, '12345678903', 'INDETERMINADO');
INSERT INTO dbENC73 (NUM_DOC, cve116, cve117, txt123, BANCO, TIPO_PAGO, DESCANSO1, DESCANSO2) VALUES
  (1, '1', '01', 'PELJ800101AB1', '01', 'TARJETA', 7, 0), (2, '1', '01', 'GOMM850505CD2', '01', 'TARJETA', 7, 0), (3, '1', '01', 'RUIL900909EF3', '00', 'EFECTIVO', 7, 0);
INSERT INTO dbENC76 VALUES (1, '1980-01-01 00:00:00', 'MASCULINO', 'DF', '04', NULL, '01', NULL), (2, '1985-05-05 00:00:00', 'FEMENINO', NULL, '04', NULL, '02', NULL), (3, '1990-09-09 00:00:00', 'MASCULINO', NULL, '03', NULL, NULL, NULL);
INSERT INTO dbENC77 VALUES
  (1, '1001', 'PEREZ', 'LOPEZ', 'JUAN', '2020-03-01 00:00:00', '2020-03-01 00:00:00', '01', '01', '01', '01', 'F1', 1.0507, 400.00, 0, 420.28, 420.28, 'SI', NULL, 1, 1, 1),
  (2, '1002', 'GOMEZ', 'MARTINEZ', 'MARIA', '2022-06-16 00:00:00', '2022-06-16 00:00:00', '01', '01', '01', '01', 'F1', 1.0500, 550.00, 0, 577.50, 577.50, 'SI', NULL, 2, 2, 2),
  (3, '1003', 'RUIZ', 'LARA', 'LUIS', '2023-11-01 00:00:00', '2023-11-01 00:00:00', '01', '01', '01', '01', 'F1', 1.0493, 300.00, 0, 314.79, 314.79, 'SI', NULL, 3, 3, 3);

INSERT INTO dbENC46 (NUM_DOC, cve63, CLAVE_EMPRESA, CATEGORIA, txt60, txt61) VALUES (1, '1', '01', 'QUINCENAL', 'QUINCENAL', '202402');
INSERT INTO dbENC45 VALUES (1, 'SI', 'NO', 'SI', 'NO', 'SI', 'NO', 'NO', 'NO', '1'), (2, 'NO', 'SI', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', '1');
INSERT INTO dbDET46 (NUM_DOC, cve64, num49, fha64, fha65, num48, fha538, fha539, txt388, FECHA_PAGO, EJERCICIO) VALUES
  (1, '202401', 1, '2024-01-01 00:00:00', '2024-01-15 00:00:00', 15, '2024-01-01 00:00:00', '2024-01-15 00:00:00', 'CERRADO', '2024-01-15 00:00:00', 2024),
  (1, '202402', 2, '2024-01-16 00:00:00', '2024-01-31 00:00:00', 16, '2024-01-16 00:00:00', '2024-01-31 00:00:00', 'ABIERTO', '2024-01-31 00:00:00', 2024);

INSERT INTO dbENC14 VALUES (1, '2024-01-01 00:00:00', 20.40, 1.10, 0.40, 0.70, 0.25, 1.05, 0.375, 1.75, 0.625, 0, 1.00, 2.00, 3.15, 1.125, 0, 5.00);
INSERT INTO dbENC49 VALUES (1, '1', 'P', NULL, 'SUELDO', 'DIAS', NULL, NULL), (2, '51', 'D', NULL, 'ISR', NULL, NULL, NULL), (3, 'DIAS', 'C', NULL, 'DIAS TRABAJADOS', NULL, NULL, NULL);
-- Part 008: the worker 1001 supervises 1002 and 1003.
UPDATE dbENC73 SET REL_CLAVE_SUPERVISOR = '1001' WHERE NUM_DOC IN (2, 3);
-- 1001's supervisor is 9, sales, the supervisor the employee capture (NC100010) proposes to a new worker; no longer active himself.
INSERT INTO dbENC77 (NUM_DOC, cve107, txt91, txt92, txt93, cve340, cve111, cve343) VALUES (9, '9', 'VENTAS', '', 'SUPERVISOR', '01', '01', 'NO');
UPDATE dbENC73 SET REL_CLAVE_SUPERVISOR = '9' WHERE NUM_DOC = 1;
-- Part 001: a declaration line and its concept.
INSERT INTO dbDEMRENGLON (renglon, descripcion) VALUES (1, 'SUELDOS, SALARIOS Y CONCEPTOS ASIMILADOS');
INSERT INTO dbDEMCONFIG (renglon, CLAVE_CONCEPTO, gravado_exento) VALUES (1, '1', 'G');
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, CAP1, TOTAL, EXENTO, SALDO) VALUES
  ('1001', '1', '202401', '01', 15, 6000.00, 0, 0), ('1001', '51', '202401', '01', 0, 512.40, 0, 0), ('1001', 'DIAS', '202401', '01', 15, 15, 0, 0),
  ('1002', '1', '202401', '01', 15, 8250.00, 0, 0), ('1002', '51', '202401', '01', 0, 830.15, 0, 0), ('1002', 'DIAS', '202401', '01', 15, 15, 0, 0),
  ('1003', '1', '202401', '01', 15, 4500.00, 0, 0), ('1003', '51', '202401', '01', 0, 301.67, 0, 0), ('1003', 'DIAS', '202401', '01', 15, 15, 0, 0);
INSERT INTO dbTRABACUM_M (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, enero) VALUES
  ('1001', '51', '01', 2024, 512.40), ('1001', 'DIAS', '01', 2024, 15), ('1002', '51', '01', 2024, 830.15), ('1002', 'DIAS', '01', 2024, 15), ('1003', '51', '01', 2024, 301.67), ('1003', 'DIAS', '01', 2024, 15);
-- 011: the books "Acumulados Anual" and "Frecuencia", and the stamped receipts report.
INSERT INTO dbBOOKS (Id, Name, Description, ModuleName, HeaderTableName, DetailTableName, Version) VALUES (164, 'Acumulados Anual', 'Acumulados Anual', 'Espirit', 'dbENC164', 'dbDET164', '1'), (60, 'Frecuencia', 'Frecuencia', 'Espirit', 'dbENC60', 'dbDET60', '1');
INSERT INTO dbREPORTS (Id, Name, Description, ReportType, SQLStatement, ActualizarPorChk) VALUES (1, 'GetRecibosTimbrados', 'Recibos timbrados', 1, 'usp_GetRecibosTimbrados', 0);
-- 007: the books of the master ledgers that the project's receipts are imported from (CLS_gMaestra_DAL).
INSERT INTO dbBOOKS (Id, Name, Description, ModuleName, HeaderTableName, DetailTableName, Version) VALUES (165, 'gmaestra', 'Libro maestro', 'GUARDATA', 'GMAESTRA', NULL, '1'), (166, 'gmaestraSAT', 'Libro maestro SAT', 'AUDITANET', 'GMAESTRASAT', NULL, '1');

-- The payroll calculation (part 009): the parameters of the company's branch 01 for 2024 (formulario PAL, the period's own
-- dates for absences, vacations and incapacities), the 2024 income tax and 2023 employment credit tables, monthly
-- and fortnightly, and the workers' altas.
INSERT INTO dbPARAMS02 VALUES ('01', '01', 2024, 'ClaveCompania', '01'), ('01', '01', 2024, 'ClaveFormulario', 'PAL'),
  ('01', '01', 2024, 'TipoCorteAusentismo', 'P'), ('01', '01', 2024, 'TipoCorteVacaciones', 'P'), ('01', '01', 2024, 'TipoCorteIncapacidades', 'P'),
  ('01', '01', 2024, 'PagoVigencia', 'NO'), ('01', '01', 2024, 'PagoConfianza', 'False'), ('01', '01', 2024, 'SalarioMinimoDf', '248.93'),
  ('01', '01', 2024, 'UMA_Diario', '108.57'), ('01', '01', 2024, 'DiasProyecta', '30.4'), ('01', '01', 2024, 'ISPTProyectaPeriodo', '1'),
  ('01', '01', 2024, 'TipoPrimaVacacional', 'A'), ('01', '01', 2024, 'Frecuencia_PrimaVac', 'PA'), ('01', '01', 2024, 'Modo_Operacion', 'C');
INSERT INTO TABLAS_IMPUESTOS VALUES
  ('113', 0.01, 746.04, 0, 1.92), ('113', 746.05, 6332.05, 14.32, 6.40), ('113', 6332.06, 11128.01, 371.83, 10.88), ('113', 11128.02, 12935.82, 893.63, 16.00),
  ('113', 12935.83, 15487.71, 1182.88, 17.92), ('113', 15487.72, 31236.49, 1640.18, 21.36), ('113', 31236.50, 49233.00, 5004.12, 23.52), ('113', 49233.01, 93993.90, 9236.89, 30.00),
  ('113', 93993.91, 125325.20, 22665.17, 32.00), ('113', 125325.21, 375975.61, 32691.18, 34.00), ('113', 375975.62, 999999999, 117912.32, 35.00),
  ('113-55', 0.01, 368.10, 0, 1.92), ('113-55', 368.11, 3124.35, 7.05, 6.40), ('113-55', 3124.36, 5490.75, 183.45, 10.88), ('113-55', 5490.76, 6382.80, 441.00, 16.00),
  ('113-55', 6382.81, 7641.90, 583.65, 17.92), ('113-55', 7641.91, 15412.80, 809.25, 21.36), ('113-55', 15412.81, 24292.65, 2469.15, 23.52), ('113-55', 24292.66, 46378.50, 4557.75, 30.00),
  ('113-55', 46378.51, 61838.10, 11183.40, 32.00), ('113-55', 61838.11, 185514.30, 16130.55, 34.00), ('113-55', 185514.31, 999999999, 58180.35, 35.00),
  ('115', 0.01, 1768.96, 407.02, 0), ('115', 1768.97, 2653.38, 406.83, 0), ('115', 2653.39, 3472.84, 406.62, 0), ('115', 3472.85, 3537.87, 392.77, 0),
  ('115', 3537.88, 4446.15, 382.46, 0), ('115', 4446.16, 4717.18, 354.23, 0), ('115', 4717.19, 5335.42, 324.87, 0), ('115', 5335.43, 6224.67, 294.63, 0),
  ('115', 6224.68, 7113.90, 253.54, 0), ('115', 7113.91, 7382.33, 217.61, 0), ('115', 7382.34, 999999999, 0, 0),
  ('115-55', 0.01, 872.85, 200.85, 0), ('115-55', 872.86, 1309.20, 200.70, 0), ('115-55', 1309.21, 1713.60, 200.70, 0), ('115-55', 1713.61, 1745.70, 193.80, 0),
  ('115-55', 1745.71, 2193.75, 188.70, 0), ('115-55', 2193.76, 2327.55, 174.75, 0), ('115-55', 2327.56, 2632.65, 160.35, 0), ('115-55', 2632.66, 3071.40, 145.35, 0),
  ('115-55', 3071.41, 3510.15, 125.10, 0), ('115-55', 3510.16, 3642.60, 107.40, 0), ('115-55', 3642.61, 999999999, 0, 0);
INSERT INTO dbMOVIMIENTOS (CLAVE_TRABAJADOR, FECHA, MOV_TIPO, SALARIO_DIARIO, SALARIO_INTEGRADO, SALARIO_VARIABLE) VALUES ('1001', '2020-03-01 00:00:00', 'A', 400.00, 420.28, 0), ('1002', '2022-06-16 00:00:00', 'A', 550.00, 577.50, 0),
  ('1003', '2023-11-01 00:00:00', 'A', 300.00, 314.79, 0);
-- Settlements: a plain resignation (no indemnity) and a dismissal (3 months and 20 days a year), and the causes.
INSERT INTO dbLIQUIDACIONES VALUES ('01', 'RENUNCIA VOLUNTARIA', 0, 0, 0, 0, 0, 0, 0), ('02', 'DESPIDO', 0, 3, 0, 20, 0, 0, 12);
INSERT INTO dbCAUSASRENUNCIA VALUES ('01', 'RENUNCIA'), ('02', 'TERMINO DE CONTRATO');
-- The engine's table loads: absences, balances, holidays, minimum wages, captures of 202402.
INSERT INTO dbAUSENTISMOS (CLAVE_EMPRESA, cve146, fha194, tipo, clasificacion, duracion) VALUES
  ('01', '1002', '2024-01-22 00:00:00', 'F', NULL, 1), ('01', '1003', '2024-01-18 00:00:00', 'I', 'E', 2), ('01', '1003', '2024-01-19 00:00:00', 'I', 'E', 2);
INSERT INTO dbVACACIONES_SALDOS VALUES ('1001', 2024, 16, 0, 16), ('1002', 2024, 14, 0, 14), ('1003', 2024, 12, 0, 12);
-- 1001's loan as NC390011 keeps one, and its payment of 202401 (NC390012), which its balance shows.
INSERT INTO dbTRABPRESTAMO (ID, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, IMPORTE, DESCUENTO, SALDO, INTERES, FECHA, ESTADO, TIPO_INTERES, NUMERO_CHEQUE, DESCRIPCION)
  VALUES (1, '1001', '60', '01', 5000, 500, 4500, 0, '2024-01-02 00:00:00', 'ACTIVO', 'Monto', '', '');
INSERT INTO dbTRABPRESTAMO_ABONO (ID_PRESTAMO, CLAVE_PERIODO, ABONO, FECHA, TIPO_NOMINA, DESCRIPCION, TIPO_MOVIMIENTO) VALUES (1, '202401', 500, '2024-01-15 00:00:00', '1', '', 'M');
INSERT INTO dbFESTIVOS (CLAVE_EMPRESA, DIA, MES, DESCRIPCION) VALUES ('01', 1, 1, 'AÑO NUEVO'), ('01', 5, 2, 'CONSTITUCION'), ('01', 18, 3, 'BENITO JUAREZ'), ('01', 1, 5, 'DIA DEL TRABAJO'),
  ('01', 16, 9, 'INDEPENDENCIA'), ('01', 18, 11, 'REVOLUCION'), ('01', 25, 12, 'NAVIDAD');
INSERT INTO dbSALARIOSMINIMOS (FECHA, MINIMO_A, MINIMO_B, MINIMO_C) VALUES ('2024-01-01 00:00:00', 248.93, 248.93, 374.89);
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, CAP1) VALUES ('1001', 'DIAS', '202402', '01', 16), ('1002', 'DIAS', '202402', '01', 15), ('1003', 'DIAS', '202402', '01', 16);
-- 010: the system's settings, the payroll's general parameters (NC270010) and the workers' yearly and bimonthly totals of 2024.
INSERT INTO dbSISTEMA VALUES ('ES_INVERT', 'SI');
INSERT INTO dbPARAMS01 (ID, prima_dominical, dias_acum_ispt) VALUES (1, 25.00, 30);
INSERT INTO dbTRABACUM_A (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, ANUAL) VALUES
  ('1001', '51', '01', 2024, 512.40), ('1001', 'DIAS', '01', 2024, 15), ('1002', '51', '01', 2024, 830.15), ('1002', 'DIAS', '01', 2024, 15), ('1003', '51', '01', 2024, 301.67), ('1003', 'DIAS', '01', 2024, 15);
INSERT INTO dbTRABACUM_B (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, bimestre_1) VALUES
  ('1001', '51', '01', 2024, 512.40), ('1001', 'DIAS', '01', 2024, 15), ('1002', '51', '01', 2024, 830.15), ('1002', 'DIAS', '01', 2024, 15), ('1003', '51', '01', 2024, 301.67), ('1003', 'DIAS', '01', 2024, 15);
INSERT INTO dbENC1 (NUM_DOC, cve1, txt1, CLAVE_EMPRESA, CVE_FIDEICOMISO) VALUES (1, '01', 'OFICINAS', '01', '01');
-- The trust of the company's cost center (NC600011).
INSERT INTO dbCATFIDEICOMISOS (CLAVE_COMPANIA, CLAVE, DESCRIPCION) VALUES ('01', '01', 'FIDEICOMISO DEMO');
INSERT INTO dbTRAHISCO (CLAVE_TRABAJADOR, fecha_inicial, fecha_final, tipo_contrato, CLAVE_COMPANIA) VALUES ('1003', '2026-11-01 00:00:00', '2027-01-31 00:00:00', 'DETERMINADO', '01');
-- The concepts the calculation and its formularios name (P perceptions 01-49, D deductions 50-99, C the others).
INSERT INTO dbENC49 VALUES
  (100, '01', 'P', NULL, '01', NULL, NULL, NULL), (101, '02', 'P', NULL, '02', NULL, NULL, NULL), (102, '02A', 'P', NULL, '02A', NULL, NULL, NULL),
  (103, '02B', 'P', NULL, '02B', NULL, NULL, NULL), (104, '02C', 'P', NULL, '02C', NULL, NULL, NULL), (105, '02D', 'P', NULL, '02D', NULL, NULL, NULL),
  (106, '02E', 'P', NULL, '02E', NULL, NULL, NULL), (107, '02F', 'P', NULL, '02F', NULL, NULL, NULL), (108, '02G', 'P', NULL, '02G', NULL, NULL, NULL),
  (109, '02H', 'P', NULL, '02H', NULL, NULL, NULL), (110, '02I', 'P', NULL, '02I', NULL, NULL, NULL), (111, '02P', 'P', NULL, '02P', NULL, NULL, NULL),
  (112, '03', 'P', NULL, '03', NULL, NULL, NULL), (113, '04', 'P', NULL, '04', NULL, NULL, NULL), (114, '05', 'P', NULL, '05', NULL, NULL, NULL),
  (115, '06', 'P', NULL, '06', NULL, NULL, NULL), (116, '08A', 'P', NULL, '08A', NULL, NULL, NULL), (117, '10', 'P', NULL, '10', NULL, NULL, NULL),
  (118, '10C', 'P', NULL, '10C', NULL, NULL, NULL), (119, '11', 'P', NULL, '11', NULL, NULL, NULL), (120, '13', 'P', NULL, '13', NULL, NULL, NULL),
  (121, '14', 'P', NULL, '14', NULL, NULL, NULL), (122, '15', 'P', NULL, '15', NULL, NULL, NULL), (123, '16', 'P', NULL, '16', NULL, NULL, NULL),
  (124, '17', 'P', NULL, '17', NULL, NULL, NULL), (125, '18', 'P', NULL, '18', NULL, NULL, NULL), (126, '19', 'P', NULL, '19', NULL, NULL, NULL),
  (127, '2%SN', 'P', NULL, '2%SN', NULL, NULL, NULL), (128, '20', 'P', NULL, '20', NULL, NULL, NULL), (129, '20A', 'P', NULL, '20A', NULL, NULL, NULL),
  (130, '20B', 'P', NULL, '20B', NULL, NULL, NULL), (131, '20C', 'P', NULL, '20C', NULL, NULL, NULL), (132, '20F', 'P', NULL, '20F', NULL, NULL, NULL),
  (133, '21', 'P', NULL, '21', NULL, NULL, NULL), (134, '22', 'P', NULL, '22', NULL, NULL, NULL), (135, '23', 'P', NULL, '23', NULL, NULL, NULL),
  (136, '28', 'P', NULL, '28', NULL, NULL, NULL), (137, '29', 'P', NULL, '29', NULL, NULL, NULL), (138, '30', 'P', NULL, '30', NULL, NULL, NULL),
  (139, '31', 'P', NULL, '31', NULL, NULL, NULL), (140, '31A', 'P', NULL, '31A', NULL, NULL, NULL), (141, '32', 'P', NULL, '32', NULL, NULL, NULL),
  (142, '32A', 'P', NULL, '32A', NULL, NULL, NULL), (143, '32B', 'P', NULL, '32B', NULL, NULL, NULL), (144, '33', 'P', NULL, '33', NULL, NULL, NULL),
  (145, '40', 'P', NULL, '40', NULL, NULL, NULL), (146, '40B', 'P', NULL, '40B', NULL, NULL, NULL), (147, '41', 'P', NULL, '41', NULL, NULL, NULL),
  (148, '41A', 'P', NULL, '41A', NULL, NULL, NULL), (149, '41C', 'P', NULL, '41C', NULL, NULL, NULL), (150, '42', 'P', NULL, '42', NULL, NULL, NULL),
  (151, '44', 'P', NULL, '44', NULL, NULL, NULL), (152, '44A', 'P', NULL, '44A', NULL, NULL, NULL), (153, '44Z', 'P', NULL, '44Z', NULL, NULL, NULL),
  (154, '45', 'P', NULL, '45', NULL, NULL, NULL), (155, '45A', 'P', NULL, '45A', NULL, NULL, NULL), (156, '46', 'P', NULL, '46', NULL, NULL, NULL),
  (157, '47', 'P', NULL, '47', NULL, NULL, NULL), (158, '47A', 'P', NULL, '47A', NULL, NULL, NULL), (159, '49', 'P', NULL, '49', NULL, NULL, NULL),
  (160, '49Y', 'P', NULL, '49Y', NULL, NULL, NULL), (161, '49Z', 'P', NULL, '49Z', NULL, NULL, NULL), (162, '50', 'P', NULL, '50', NULL, NULL, NULL),
  (163, '51A', 'D', NULL, '51A', NULL, NULL, NULL), (164, '51B', 'D', NULL, '51B', NULL, NULL, NULL), (165, '51C', 'D', NULL, '51C', NULL, NULL, NULL),
  (166, '51D', 'D', NULL, '51D', NULL, NULL, NULL), (167, '52', 'D', NULL, '52', NULL, NULL, NULL), (168, '52A', 'D', NULL, '52A', NULL, NULL, NULL),
  (169, '53', 'D', NULL, '53', NULL, NULL, NULL), (170, '53A', 'D', NULL, '53A', NULL, NULL, NULL), (171, '53B', 'D', NULL, '53B', NULL, NULL, NULL),
  (172, '53C', 'D', NULL, '53C', NULL, NULL, NULL), (173, '53E', 'D', NULL, '53E', NULL, NULL, NULL), (174, '54', 'D', NULL, '54', NULL, NULL, NULL),
  (175, '54A', 'D', NULL, '54A', NULL, NULL, NULL), (176, '54B', 'D', NULL, '54B', NULL, NULL, NULL), (177, '55', 'D', NULL, '55', NULL, NULL, NULL),
  (178, '56', 'D', NULL, '56', NULL, NULL, NULL), (179, '57', 'D', NULL, '57', NULL, NULL, NULL), (180, '58', 'D', NULL, '58', NULL, NULL, NULL),
  (181, '58A', 'D', NULL, '58A', NULL, NULL, NULL), (182, '58B', 'D', NULL, '58B', NULL, NULL, NULL), (183, '590Z', 'C', NULL, '590Z', NULL, NULL, NULL),
  (184, '61', 'D', NULL, '61', NULL, NULL, NULL), (185, '64', 'D', NULL, '64', NULL, NULL, NULL), (186, '65', 'D', NULL, '65', NULL, NULL, NULL),
  (187, '66', 'D', NULL, '66', NULL, NULL, NULL), (188, '67', 'D', NULL, '67', NULL, NULL, NULL), (189, '67A', 'D', NULL, '67A', NULL, NULL, NULL),
  (190, '68', 'D', NULL, '68', NULL, NULL, NULL), (191, '69', 'D', NULL, '69', NULL, NULL, NULL), (192, '70', 'D', NULL, '70', NULL, NULL, NULL),
  (193, '70A', 'D', NULL, '70A', NULL, NULL, NULL), (194, '70B', 'D', NULL, '70B', NULL, NULL, NULL), (195, '70C', 'D', NULL, '70C', NULL, NULL, NULL),
  (196, '70D', 'D', NULL, '70D', NULL, NULL, NULL), (197, '70E', 'D', NULL, '70E', NULL, NULL, NULL), (198, '70F', 'D', NULL, '70F', NULL, NULL, NULL),
  (199, '71', 'D', NULL, '71', NULL, NULL, NULL), (200, '72', 'D', NULL, '72', NULL, NULL, NULL), (201, '73', 'D', NULL, '73', NULL, NULL, NULL),
  (202, '74', 'D', NULL, '74', NULL, NULL, NULL), (203, '800', 'C', NULL, '800', NULL, NULL, NULL), (204, '84', 'D', NULL, '84', NULL, NULL, NULL),
  (205, '85', 'D', NULL, '85', NULL, NULL, NULL), (206, '86', 'D', NULL, '86', NULL, NULL, NULL), (207, '890Z', 'C', NULL, '890Z', NULL, NULL, NULL),
  (208, 'AGUI', 'C', NULL, 'AGUI', NULL, NULL, NULL), (209, 'APINF', 'C', NULL, 'APINF', NULL, NULL, NULL), (210, 'AYDE', 'C', NULL, 'AYDE', NULL, NULL, NULL),
  (211, 'BIMS', 'C', NULL, 'BIMS', NULL, NULL, NULL), (212, 'CHEQ', 'C', NULL, 'CHEQ', NULL, NULL, NULL), (213, 'CRED', 'C', NULL, 'CRED', NULL, NULL, NULL),
  (214, 'DAGU', 'C', NULL, 'DAGU', NULL, NULL, NULL), (215, 'DAUS', 'C', NULL, 'DAUS', NULL, NULL, NULL), (216, 'DDESC', 'C', NULL, 'DDESC', NULL, NULL, NULL),
  (217, 'DEDU', 'C', NULL, 'DEDU', NULL, NULL, NULL), (218, 'DIASC', 'C', NULL, 'DIASC', NULL, NULL, NULL), (219, 'DIASF', 'C', NULL, 'DIASF', NULL, NULL, NULL),
  (220, 'DIASM', 'C', NULL, 'DIASM', NULL, NULL, NULL), (221, 'DIASO', 'C', NULL, 'DIASO', NULL, NULL, NULL), (222, 'DIASP', 'C', NULL, 'DIASP', NULL, NULL, NULL),
  (223, 'DIASR', 'C', NULL, 'DIASR', NULL, NULL, NULL), (224, 'DIASS', 'C', NULL, 'DIASS', NULL, NULL, NULL), (225, 'DIAST', 'C', NULL, 'DIAST', NULL, NULL, NULL),
  (226, 'DIASX', 'C', NULL, 'DIASX', NULL, NULL, NULL), (227, 'DIASZ', 'C', NULL, 'DIASZ', NULL, NULL, NULL),
  (228, 'DINCAP', 'C', NULL, 'DINCAP', NULL, NULL, NULL), (229, 'DNOM', 'C', NULL, 'DNOM', NULL, NULL, NULL), (230, 'DPE', 'C', NULL, 'DPE', NULL, NULL, NULL),
  (231, 'DPEND', 'C', NULL, 'DPEND', NULL, NULL, NULL), (232, 'DPTU', 'C', NULL, 'DPTU', NULL, NULL, NULL), (233, 'DPXP', 'C', NULL, 'DPXP', NULL, NULL, NULL),
  (234, 'DVAA', 'C', NULL, 'DVAA', NULL, NULL, NULL), (235, 'DVAC', 'C', NULL, 'DVAC', NULL, NULL, NULL), (236, 'DVIG', 'C', NULL, 'DVIG', NULL, NULL, NULL),
  (237, 'EX10', 'C', NULL, 'EX10', NULL, NULL, NULL), (238, 'EX17', 'C', NULL, 'EX17', NULL, NULL, NULL), (239, 'EX18', 'C', NULL, 'EX18', NULL, NULL, NULL),
  (240, 'EX19', 'C', NULL, 'EX19', NULL, NULL, NULL), (241, 'EX21', 'C', NULL, 'EX21', NULL, NULL, NULL), (242, 'EX30', 'C', NULL, 'EX30', NULL, NULL, NULL),
  (243, 'EX31', 'C', NULL, 'EX31', NULL, NULL, NULL), (244, 'EX32', 'C', NULL, 'EX32', NULL, NULL, NULL), (245, 'EX32A', 'C', NULL, 'EX32A', NULL, NULL, NULL),
  (246, 'EX32B', 'C', NULL, 'EX32B', NULL, NULL, NULL), (247, 'EX33', 'C', NULL, 'EX33', NULL, NULL, NULL), (248, 'EX42', 'C', NULL, 'EX42', NULL, NULL, NULL),
  (249, 'EX44', 'C', NULL, 'EX44', NULL, NULL, NULL), (250, 'EX49', 'C', NULL, 'EX49', NULL, NULL, NULL), (251, 'EXDED', 'C', NULL, 'EXDED', NULL, NULL, NULL),
  (252, 'EXEN', 'C', NULL, 'EXEN', NULL, NULL, NULL), (253, 'EXNDE', 'C', NULL, 'EXNDE', NULL, NULL, NULL), (254, 'IMP1', 'C', NULL, 'IMP1', NULL, NULL, NULL),
  (255, 'NOGR', 'C', NULL, 'NOGR', NULL, NULL, NULL), (256, 'PERC', 'C', NULL, 'PERC', NULL, NULL, NULL), (257, 'PGR1', 'C', NULL, 'PGR1', NULL, NULL, NULL),
  (258, 'PGR2', 'C', NULL, 'PGR2', NULL, NULL, NULL), (259, 'PGR3', 'C', NULL, 'PGR3', NULL, NULL, NULL), (260, 'PIMSP', 'C', NULL, 'PIMSP', NULL, NULL, NULL),
  (261, 'PINFP', 'C', NULL, 'PINFP', NULL, NULL, NULL), (262, 'PROAG', 'C', NULL, 'PROAG', NULL, NULL, NULL), (263, 'PROCV', 'C', NULL, 'PROCV', NULL, NULL, NULL),
  (264, 'PROIV', 'C', NULL, 'PROIV', NULL, NULL, NULL), (265, 'PROPV', 'C', NULL, 'PROPV', NULL, NULL, NULL), (266, 'PSGR', 'C', NULL, 'PSGR', NULL, NULL, NULL),
  (267, 'PVAC', 'C', NULL, 'PVAC', NULL, NULL, NULL), (268, 'REDO', 'C', NULL, 'REDO', NULL, NULL, NULL), (269, 'SAR', 'C', NULL, 'SAR', NULL, NULL, NULL),
  (270, 'SDO64', 'C', NULL, 'SDO64', NULL, NULL, NULL), (271, 'SEPD', 'C', NULL, 'SEPD', NULL, NULL, NULL), (272, 'SEPVA', 'C', NULL, 'SEPVA', NULL, NULL, NULL),
  (273, 'SUBS', 'C', NULL, 'SUBS', NULL, NULL, NULL), (274, 'TOTA', 'C', NULL, 'TOTA', NULL, NULL, NULL);
-- Part 003: the company's group.
INSERT INTO dbCAT_GRUPOS (Clave, Nombre) VALUES ('01', 'GRUPO DEMO');
-- Part 003: the payroll receipt's format and the receipts' files, their report beside the program; the branch's ReciboNet project (Projects.sys).
INSERT INTO dbENC23 (NUM_DOC, cve40, txt29, txt30, INFORMACION, CLAVE_EMPRESA, APLICA) VALUES (1, '1', 'RECIBO DE NOMINA', 'Recibos/ReciboUsuario.rpt', '0', '01', 1);
INSERT INTO dbRECIBOS_CONFIG VALUES ('Recibos/Recibo.rpt', 'Recibos/Recibo.rpt', 'Recibos/Recibo.rpt', 'Recibos/Recibo.rpt');
INSERT INTO dbRECIBONET_SUCURSAL VALUES ('01', '01', 1);
-- The receipts of 202401 that ReciboNet stamped (NR990015 synchronizes them), 1003's still pending.
INSERT INTO RECIBOSTIMBRADOS VALUES ('01', '01', '1', '202401', '1001', 'A1B2C3D4-0001-4000-8000-000000001001', 5487.60, '2024-01-15 00:00:00', '2024-01-16 10:00:00', NULL),
  ('01', '01', '1', '202401', '1002', 'A1B2C3D4-0002-4000-8000-000000001002', 7419.85, '2024-01-15 00:00:00', '2024-01-16 10:05:00', NULL);
-- 010 calendars: two federal entities and their payroll tax (NC500010); the ISR table and settings of payroll type 1 (NC520010).
INSERT INTO dbENC194 (clave, descripcion, abreviacion, porcentaje) VALUES ('09', 'CIUDAD DE MEXICO', 'DF', 3.00), ('15', 'ESTADO DE MEXICO', 'MC', 3.00);
-- The sample address's postal code, which the employee capture looks up for its entity and municipality.
INSERT INTO dbCPMUNICIPIOS VALUES ('06000', 'DF', 'CUAUHTEMOC');
UPDATE dbENC46 SET TABLA_ISPT = '55' WHERE NUM_DOC = 1;
UPDATE dbDET46 SET SECUENCIA = CASE cve64 WHEN '202401' THEN 1 ELSE 2 END, SECUENCIAS_MES = 2, MES_CONTABLE = 'ENERO' WHERE NUM_DOC = 1;
-- 010 (NC380010 … NC910010): the workers' CURP and bank accounts, the company's change reasons, an institution, a teacher's classes.
UPDATE dbENC73 SET CURP = 'PELJ800101HDFRPN09', CUENTA_BANCARIA = '0123456789', CUENTA_CLABE = '012180001234567891' WHERE NUM_DOC = 1;
UPDATE dbENC73 SET CURP = 'GOMM850505MDFMRR02', CUENTA_BANCARIA = '1234567891' WHERE NUM_DOC = 2;
UPDATE dbENC73 SET CURP = 'RULL900909HDFZRS03' WHERE NUM_DOC = 3;
-- 010 (NC100010): the workers' monthly salaries, 30.4 days of their daily salary.
UPDATE dbENC73 SET SUELDO_MENSUAL = CASE NUM_DOC WHEN 1 THEN 12160.00 WHEN 2 THEN 16720.00 ELSE 9120.00 END WHERE NUM_DOC IN (1, 2, 3);
INSERT INTO dbENC105 VALUES ('P', '01', 'PROMOCION', 'user');
INSERT INTO dbINSTITUCIONES (CLAVE, DESCRIPCION, CVE_TIPO) VALUES ('UNAM', 'UNIVERSIDAD NACIONAL AUTONOMA DE MEXICO', 0);
INSERT INTO dbCLASESMAESTROS VALUES ('01', '1002', 'MAT1', 'MATEMATICAS I', 150.00), ('01', '1002', 'FIS1', 'FISICA I', 180.00);
-- The calculation through procedures (CLS_NOMINA_BASE_SQL): the payroll's list, the salary (usp_SUELDO), then the perceptions (usp_PERCEPCIONES).
INSERT INTO dbPROCEDURESDB VALUES (1, 'SUELDO'), (2, 'PERCEPCIONES');
INSERT INTO dbCONCEPTOSCALCULO VALUES (1, '1', 'SUELDO', 'SUELDO', 1, 1, 1, 0, 0, 0, 0), (2, 'PERC', 'PERCEPCIONES', 'PERCEPCIONES', 1, 2, 2, 0, 0, 0, 0);
-- The IMSS insurance branches of an incapacity, with their work risks and sequels.
INSERT INTO dbRAMASIMSS VALUES ('1', 'RIESGO DE TRABAJO'), ('2', 'ENFERMEDAD GENERAL'), ('3', 'MATERNIDAD');
INSERT INTO dbRIESGOSTRABAJO VALUES ('1', '1', 'ACCIDENTE DE TRABAJO'), ('1', '2', 'ACCIDENTE EN TRAYECTO'), ('1', '3', 'ENFERMEDAD DE TRABAJO'), ('2', '0', 'NINGUNO'), ('3', '0', 'NINGUNO');
INSERT INTO dbSECUELASINCAP VALUES ('1', '0', 'NINGUNA'), ('1', '1', 'INCAPACIDAD TEMPORAL'), ('1', '2', 'INCAPACIDAD PERMANENTE PARCIAL'), ('1', '3', 'INCAPACIDAD PERMANENTE TOTAL'),
  ('1', '4', 'DEFUNCION'), ('2', '0', 'NINGUNA'), ('3', '0', 'NINGUNA');
-- The IMSS causes of a termination, the company's termination types with their cause and classifications, its absence types
-- (the engine's letters: F, P without pay, C with pay, I sick leave, V vacations; rubroest the statistic, as NC660011 lists them)
-- and the STPS occupations.
INSERT INTO dtCAUSAIMSS VALUES ('1', 'TERMINO DE CONTRATO'), ('2', 'SEPARACION VOLUNTARIA'), ('3', 'ABANDONO DE EMPLEO'), ('4', 'DEFUNCION'), ('8', 'RESCISION DE CONTRATO');
INSERT INTO dbENC10 VALUES ('01', '01', 'RENUNCIA VOLUNTARIA', '2'), ('01', '02', 'TERMINO DE CONTRATO', '1'), ('01', '03', 'RESCISION', '8');
INSERT INTO dbENC84 VALUES ('01', '01', '01', 'MEJOR OFERTA'), ('01', '01', '02', 'MOTIVOS PERSONALES'), ('01', '02', '01', 'FIN DE OBRA'), ('01', '03', '01', 'FALTAS');
INSERT INTO dbTIPOSAUSENTISMO VALUES ('01', 'C', 'PERMISO CON GOCE', 'SI', 'NO', 0, 'NO', 'SI'), ('01', 'F', 'FALTA', 'NO', 'NO', 1, 'NO', 'NO'),
  ('01', 'I', 'INCAPACIDAD', 'NO', 'NO', 4, 'NO', 'NO'), ('01', 'P', 'PERMISO SIN GOCE', 'NO', 'NO', 2, 'NO', 'NO'), ('01', 'V', 'VACACIONES', 'SI', 'NO', 0, 'NO', 'SI');
INSERT INTO dbSTPSOcupaciones (CLAVE, DESCRIPCION) VALUES ('01', 'CULTIVO, CRIANZA Y APROVECHAMIENTO'), ('05', 'PROCESAMIENTO Y FABRICACION'),
  ('08', 'GESTION Y SOPORTE ADMINISTRATIVO');
-- Part 002: the workers are no paying company's (ESPAGADORA, which the settlement reads).
UPDATE dbENC73 SET ESPAGADORA = '0';
INSERT INTO dbENC49 VALUES (620076, '76', 'D', NULL, 'AGUINALDO ANTICIPADO', NULL, NULL, NULL);
-- 010 (NC560011): the SAT's tax regimes and origins of resources a company picks from, and the default profile (999) and bank of the capture.
INSERT INTO dbREGIMENFISCALSAT (CLAVE, DESCRIPCION) VALUES ('601', 'GENERAL DE LEY PERSONAS MORALES'), ('603', 'PERSONAS MORALES CON FINES NO LUCRATIVOS');
INSERT INTO dbORIGENRECURSOS (CLAVE, DESCRIPCION) VALUES ('IP', 'INGRESOS PROPIOS'), ('IF', 'INGRESOS FEDERALES'), ('IM', 'INGRESOS MIXTOS');
-- 012 (AAN, xINC240010): the SAT's perception (P) and deduction (D) types that the viewer's monthly detail names.
INSERT INTO dbPERCDEDUSAT (CLAVE, TIPO, DESCRIPCION) VALUES ('001', 'P', 'Sueldos, Salarios  Rayas y Jornales'), ('002', 'P', 'Gratificación Anual (Aguinaldo)'), ('005', 'P', 'Fondo de Ahorro'),
  ('019', 'P', 'Horas extra'), ('021', 'P', 'Prima vacacional'), ('001', 'D', 'Seguridad social'), ('002', 'D', 'ISR'), ('004', 'D', 'Otros');
INSERT INTO dbPERFILES (clave, descripcion) VALUES ('999', 'TODOS');
-- 00 is no bank, a worker's paid in cash (1003) as the employee capture checks it.
INSERT INTO dbCAT_BANCOS (clave, nombre, clave_banco, CLAVE_SAT) VALUES ('00', 'NINGUNO', '', ''), ('01', 'BANCO DEMO', '002', '002');
-- The SAT's banks a bank refers to (NC700011).
INSERT INTO dbCAT_BANCOS_SAT (CLAVE, DESCRIPCION) VALUES ('002', 'BANAMEX'), ('012', 'BBVA BANCOMER'), ('014', 'SANTANDER'), ('072', 'BANORTE');
-- Part 009: the tax rule (reglamento) of the salary (01), the seventh day (02), the vacations (20) and their premium (21): ordinary pay (80).
INSERT INTO dbCONCEPTOS_CONFIG (CLAVE_CONCEPTO, reglamento) VALUES ('01', 80), ('02', 80), ('20', 80), ('21', 80);
-- Part 002: a settlement's proportional vacations (20A) are ordinary pay (80), its bonus (30) is taxed apart (86: 51B).
INSERT INTO dbCONCEPTOS_CONFIG (CLAVE_CONCEPTO, reglamento) VALUES ('20A', 80), ('30', 86);
-- Part 009: the concepts the formularios CRYSTAL_INS and SYVILIA name that the catalog lacked (P 01-49, D 50-99, C the others).
INSERT INTO dbENC49 VALUES
  (9001, '01A', 'P', NULL, '01A', NULL, NULL, NULL), (9002, '01B', 'P', NULL, '01B', NULL, NULL, NULL), (9003, '07', 'P', NULL, '07', NULL, NULL, NULL), (9004, '08', 'P', NULL, '08', NULL, NULL, NULL), (9005, '10A', 'P', NULL, '10A', NULL, NULL, NULL), (9006, '12', 'P', NULL, '12', NULL, NULL, NULL),
  (9007, '13A', 'P', NULL, '13A', NULL, NULL, NULL), (9008, '16A', 'P', NULL, '16A', NULL, NULL, NULL), (9009, '16B', 'P', NULL, '16B', NULL, NULL, NULL), (9010, '17B', 'P', NULL, '17B', NULL, NULL, NULL), (9011, '21A', 'P', NULL, '21A', NULL, NULL, NULL), (9012, '24', 'P', NULL, '24', NULL, NULL, NULL),
  (9013, '25', 'P', NULL, '25', NULL, NULL, NULL), (9014, '27', 'P', NULL, '27', NULL, NULL, NULL), (9015, '27B', 'P', NULL, '27B', NULL, NULL, NULL), (9016, '27D', 'P', NULL, '27D', NULL, NULL, NULL), (9017, '27E', 'P', NULL, '27E', NULL, NULL, NULL), (9018, '29B', 'P', NULL, '29B', NULL, NULL, NULL),
  (9019, '41B', 'P', NULL, '41B', NULL, NULL, NULL), (9020, '41D', 'P', NULL, '41D', NULL, NULL, NULL), (9021, '41E', 'P', NULL, '41E', NULL, NULL, NULL), (9022, '43', 'P', NULL, '43', NULL, NULL, NULL), (9023, '51E', 'D', NULL, '51E', NULL, NULL, NULL), (9024, '51I', 'D', NULL, '51I', NULL, NULL, NULL),
  (9025, '52D', 'D', NULL, '52D', NULL, NULL, NULL), (9026, '53D', 'D', NULL, '53D', NULL, NULL, NULL), (9027, '54D', 'D', NULL, '54D', NULL, NULL, NULL), (9028, '56A', 'D', NULL, '56A', NULL, NULL, NULL), (9029, '56B', 'D', NULL, '56B', NULL, NULL, NULL), (9030, '56C', 'D', NULL, '56C', NULL, NULL, NULL),
  (9031, '59', 'D', NULL, '59', NULL, NULL, NULL), (9032, '60A', 'D', NULL, '60A', NULL, NULL, NULL), (9033, '62', 'D', NULL, '62', NULL, NULL, NULL), (9034, '65A', 'D', NULL, '65A', NULL, NULL, NULL), (9035, '65B', 'D', NULL, '65B', NULL, NULL, NULL), (9036, '65C', 'D', NULL, '65C', NULL, NULL, NULL),
  (9037, '65F', 'D', NULL, '65F', NULL, NULL, NULL), (9038, '68A', 'D', NULL, '68A', NULL, NULL, NULL), (9039, '71D', 'D', NULL, '71D', NULL, NULL, NULL), (9040, '75', 'D', NULL, '75', NULL, NULL, NULL), (9041, '77', 'D', NULL, '77', NULL, NULL, NULL), (9042, '78', 'D', NULL, '78', NULL, NULL, NULL),
  (9043, '78A', 'D', NULL, '78A', NULL, NULL, NULL), (9044, '79', 'D', NULL, '79', NULL, NULL, NULL), (9045, '80', 'D', NULL, '80', NULL, NULL, NULL), (9046, '81', 'D', NULL, '81', NULL, NULL, NULL), (9047, '82', 'D', NULL, '82', NULL, NULL, NULL), (9048, '83', 'D', NULL, '83', NULL, NULL, NULL),
  (9049, '84A', 'D', NULL, '84A', NULL, NULL, NULL), (9050, '87', 'D', NULL, '87', NULL, NULL, NULL), (9051, '90', 'D', NULL, '90', NULL, NULL, NULL), (9052, '91', 'D', NULL, '91', NULL, NULL, NULL), (9053, 'B2%N', 'C', NULL, 'B2%N', NULL, NULL, NULL), (9054, 'SGIRO', 'C', NULL, 'SGIRO', NULL, NULL, NULL),
  (9055, 'TARJ', 'C', NULL, 'TARJ', NULL, NULL, NULL), (9056, '2%SN', 'C', NULL, '2%SN', NULL, NULL, NULL), (9057, 'BIETU', 'C', NULL, 'BIETU', NULL, NULL, NULL);
-- The contract documents (dbENC23: 01 for a set term, 07 for an indefinite one, planta; each printed by contratos/Contrato.rpt) and the
-- document types; the first worker's address.
INSERT INTO dbENC23 (NUM_DOC, cve40, txt29, txt30, INFORMACION, CLAVE_EMPRESA, APLICA) VALUES (201, '01', 'CONTRATO POR TIEMPO DETERMINADO', 'contratos/Contrato.rpt', '0', '01', 1), (207, '07', 'CONTRATO POR TIEMPO INDETERMINADO', 'contratos/Contrato.rpt', '0', '01', 1);
INSERT INTO dbTIPODOCUMENTO VALUES ('01', 'ALTA'), ('02', 'REINGRESO'), ('03', 'PLANTA');
INSERT INTO dbTRABAJADOR_CAPTURA (CLAVE_TRABAJADOR, PROPIEDAD, VALOR) VALUES ('1001', 'Calle', 'REFORMA'), ('1001', 'Numero', '10'), ('1001', 'Colonia', 'CENTRO'),
  ('1001', 'Poblacion', 'CUAUHTEMOC'), ('1001', 'CP', '6000');
INSERT INTO dbDOCUMENTOSVARIOS VALUES ('CT', '01', 'CONTRATO POR TIEMPO DETERMINADO'), ('CT', '07', 'CONTRATO POR TIEMPO INDETERMINADO');
-- The renewal contract that mass contracts propose (02) and the company's contract types with their file and category (0 eventual, 1 planta).
INSERT INTO dbENC23 (NUM_DOC, cve40, txt29, txt30, INFORMACION, CLAVE_EMPRESA, APLICA) VALUES (202, '02', 'CONTRATO DE RENOVACION', 'contratos/Contrato.rpt', '0', '01', 1);
INSERT INTO dbDOCUMENTOSVARIOS VALUES ('CT', '02', 'CONTRATO DE RENOVACION');
INSERT INTO dbTIPOSCONTRATOS (CLAVE_COMPANIA, CLAVE, DESCRIPCION, ruta, categoria) VALUES ('01', '01', 'CONTRATO POR TIEMPO DETERMINADO', 'contratos/Contrato.rpt', 0),
  ('01', '02', 'CONTRATO DE RENOVACION', 'contratos/Contrato.rpt', 0), ('01', '07', 'CONTRATO POR TIEMPO INDETERMINADO', 'contratos/Contrato.rpt', 1);
-- The documents NC550010 issues: a worker's (DV, 2 empleado: the workers chosen) and the company's (DF, 3 formato).
INSERT INTO dbENC23 (NUM_DOC, cve40, txt29, txt30, INFORMACION, CLAVE_EMPRESA, APLICA) VALUES (210, '10', 'CONSTANCIA DE EMPLEO', 'contratos/Constancia.rpt', '0', '01', 1),
  (211, '11', 'RELACION DE PERSONAL', 'contratos/Relacion.rpt', '0', '01', 1);
INSERT INTO dbDOCUMENTOSVARIOS VALUES ('DV', '10', 'CONSTANCIA DE EMPLEO'), ('DF', '11', 'RELACION DE PERSONAL');
INSERT INTO dbTIPOSCONTRATOS (CLAVE_COMPANIA, CLAVE, DESCRIPCION, ruta, categoria) VALUES ('01', '10', 'CONSTANCIA DE EMPLEO', 'contratos/Constancia.rpt', 2),
  ('01', '11', 'RELACION DE PERSONAL', 'contratos/Relacion.rpt', 3);
-- The SAT's contract types (c_TipoContrato) that NC540010 offers, and those of the company's contracts.
INSERT INTO dbTIPOSCONTRATOSSAT (CLAVE, DESCRIPCION) VALUES ('01', 'CONTRATO DE TRABAJO POR TIEMPO INDETERMINADO'), ('02', 'CONTRATO DE TRABAJO PARA OBRA DETERMINADA'),
  ('03', 'CONTRATO DE TRABAJO POR TIEMPO DETERMINADO'), ('04', 'CONTRATO DE TRABAJO POR TEMPORADA'), ('05', 'CONTRATO DE TRABAJO SUJETO A PRUEBA'),
  ('06', 'CONTRATO DE TRABAJO CON CAPACITACION INICIAL'), ('07', 'MODALIDAD DE CONTRATACION POR PAGO DE HORA LABORADA'), ('08', 'MODALIDAD DE TRABAJO POR COMISION LABORAL'),
  ('09', 'MODALIDADES DE CONTRATACION DONDE NO EXISTE RELACION DE TRABAJO'), ('10', 'JUBILACION, PENSION, RETIRO'), ('99', 'OTRO CONTRATO');
UPDATE dbTIPOSCONTRATOS SET CONTRATO_SAT = CASE CLAVE WHEN '07' THEN '01' ELSE '03' END WHERE CLAVE IN ('01', '02', '07');
-- 010 (NC410012): how a period's ISR is projected, and the company's modes (the parameter keeps the mode's letter).
INSERT INTO dbCRITERIOSISR VALUES (0, 'NO PROYECTA'), (1, 'PROYECTA EL PERIODO');
INSERT INTO dbMODOOPERACION VALUES ('A', 'A'), ('B', 'B'), ('C', 'C');
-- 010 (NC100010): the SAT's kinds of working day and hiring regimes, the documents that prove studies, the ways of paying and the
-- company's shift 01 (the workers' cve117).
INSERT INTO dbTIPOSJORNADA VALUES ('01', 'DIURNA'), ('02', 'NOCTURNA'), ('03', 'MIXTA'), ('04', 'POR HORA'), ('05', 'REDUCIDA');
INSERT INTO dbREGIMENCONTRATACION VALUES ('02', 'SUELDOS'), ('03', 'JUBILADOS'), ('04', 'PENSIONADOS'), ('09', 'ASIMILADOS HONORARIOS');
INSERT INTO dbSTPSPROBATORIOS VALUES ('1', 'TITULO'), ('2', 'CERTIFICADO'), ('3', 'DIPLOMA'), ('4', 'CONSTANCIA');
INSERT INTO dbTIPOSPAGO VALUES ('CHEQUE'), ('DEPOSITO'), ('EFECTIVO'), ('TARJETA');
INSERT INTO dbHORARIOS VALUES ('01', '01', 'MATUTINO');
INSERT INTO dtENC_ESCOLARIDAD VALUES ('01', 'PRIMARIA'), ('02', 'SECUNDARIA'), ('03', 'PREPARATORIA'), ('04', 'LICENCIATURA');
INSERT INTO dtDET_ESCOLARIDAD VALUES ('01', 'CONTADURIA', '04'), ('02', 'ADMINISTRACION', '04');
INSERT INTO dbPUESTOS_SUELDO VALUES ('01', '01', 1000.00);
INSERT INTO dbTRABAJADOR_CAPTURA (CLAVE_TRABAJADOR, PROPIEDAD, VALOR) VALUES ('1001', 'TurnoActual', '01'), ('1002', 'TurnoActual', '01'), ('1003', 'TurnoActual', '01'),
  ('1001', 'EstadoCivil', 'CASADO'), ('1002', 'EstadoCivil', 'SOLTERO'), ('1003', 'EstadoCivil', 'SOLTERO');
-- Part 009: the concepts the other formularios name in their full run that the catalog lacked (P 01-49, D 50-99, C the others, or the kind of the rule that computes it).
INSERT INTO dbENC49 VALUES
  (9101, '02J', 'P', NULL, '02J', NULL, NULL, NULL), (9102, '02K', 'P', NULL, '02K', NULL, NULL, NULL), (9103, '02L', 'P', NULL, '02L', NULL, NULL, NULL), (9104, '02M', 'P', NULL, '02M', NULL, NULL, NULL), (9105, '02Q', 'P', NULL, '02Q', NULL, NULL, NULL), (9106, '02R', 'P', NULL, '02R', NULL, NULL, NULL),
  (9107, '02S', 'P', NULL, '02S', NULL, NULL, NULL), (9108, '02T', 'P', NULL, '02T', NULL, NULL, NULL), (9109, '02U', 'P', NULL, '02U', NULL, NULL, NULL), (9110, '02Z', 'P', NULL, '02Z', NULL, NULL, NULL), (9111, '03A', 'P', NULL, '03A', NULL, NULL, NULL), (9112, '04A', 'P', NULL, '04A', NULL, NULL, NULL),
  (9113, '05A', 'P', NULL, '05A', NULL, NULL, NULL), (9114, '05B', 'P', NULL, '05B', NULL, NULL, NULL), (9115, '06A', 'P', NULL, '06A', NULL, NULL, NULL), (9116, '06B', 'P', NULL, '06B', NULL, NULL, NULL), (9117, '06C', 'P', NULL, '06C', NULL, NULL, NULL), (9118, '07B', 'P', NULL, '07B', NULL, NULL, NULL),
  (9119, '09', 'P', NULL, '09', NULL, NULL, NULL), (9120, '10B', 'P', NULL, '10B', NULL, NULL, NULL), (9121, '11A', 'P', NULL, '11A', NULL, NULL, NULL), (9122, '11B', 'P', NULL, '11B', NULL, NULL, NULL), (9123, '12A', 'P', NULL, '12A', NULL, NULL, NULL), (9124, '15A', 'P', NULL, '15A', NULL, NULL, NULL),
  (9125, '15B', 'P', NULL, '15B', NULL, NULL, NULL), (9126, '15C', 'P', NULL, '15C', NULL, NULL, NULL), (9127, '16C', 'P', NULL, '16C', NULL, NULL, NULL), (9128, '16D', 'P', NULL, '16D', NULL, NULL, NULL), (9129, '17A', 'P', NULL, '17A', NULL, NULL, NULL), (9130, '18A', 'P', NULL, '18A', NULL, NULL, NULL),
  (9131, '19A', 'P', NULL, '19A', NULL, NULL, NULL), (9132, '22A', 'P', NULL, '22A', NULL, NULL, NULL), (9133, '23A', 'P', NULL, '23A', NULL, NULL, NULL), (9134, '24A', 'P', NULL, '24A', NULL, NULL, NULL), (9135, '26', 'P', NULL, '26', NULL, NULL, NULL), (9136, '27H', 'P', NULL, '27H', NULL, NULL, NULL),
  (9137, '28A', 'P', NULL, '28A', NULL, NULL, NULL), (9138, '29A', 'P', NULL, '29A', NULL, NULL, NULL), (9139, '30A', 'P', NULL, '30A', NULL, NULL, NULL), (9140, '31B', 'P', NULL, '31B', NULL, NULL, NULL), (9141, '31C', 'P', NULL, '31C', NULL, NULL, NULL), (9142, '34', 'P', NULL, '34', NULL, NULL, NULL),
  (9143, '34A', 'P', NULL, '34A', NULL, NULL, NULL), (9144, '35', 'P', NULL, '35', NULL, NULL, NULL), (9145, '35A', 'P', NULL, '35A', NULL, NULL, NULL), (9146, '39', 'P', NULL, '39', NULL, NULL, NULL), (9147, '40A', 'P', NULL, '40A', NULL, NULL, NULL), (9148, '42A', 'P', NULL, '42A', NULL, NULL, NULL),
  (9149, '42B', 'P', NULL, '42B', NULL, NULL, NULL), (9150, '45P', 'P', NULL, '45P', NULL, NULL, NULL), (9151, '46A', 'P', NULL, '46A', NULL, NULL, NULL), (9152, '46B', 'P', NULL, '46B', NULL, NULL, NULL), (9153, '46C', 'P', NULL, '46C', NULL, NULL, NULL), (9154, '46D', 'P', NULL, '46D', NULL, NULL, NULL),
  (9155, '46E', 'P', NULL, '46E', NULL, NULL, NULL), (9156, '46Z', 'P', NULL, '46Z', NULL, NULL, NULL), (9157, '48', 'P', NULL, '48', NULL, NULL, NULL), (9158, '50B', 'P', NULL, '50B', NULL, NULL, NULL), (9159, '51F', 'D', NULL, '51F', NULL, NULL, NULL), (9160, '52S', 'D', NULL, '52S', NULL, NULL, NULL),
  (9161, '54C', 'D', NULL, '54C', NULL, NULL, NULL), (9162, '55A', 'D', NULL, '55A', NULL, NULL, NULL), (9163, '57A', 'D', NULL, '57A', NULL, NULL, NULL), (9164, '59A', 'D', NULL, '59A', NULL, NULL, NULL), (9165, '60', 'D', NULL, '60', NULL, NULL, NULL), (9166, '60B', 'D', NULL, '60B', NULL, NULL, NULL),
  (9167, '61A', 'D', NULL, '61A', NULL, NULL, NULL), (9168, '61B', 'D', NULL, '61B', NULL, NULL, NULL), (9169, '63', 'D', NULL, '63', NULL, NULL, NULL), (9170, '63A', 'D', NULL, '63A', NULL, NULL, NULL), (9171, '64A', 'D', NULL, '64A', NULL, NULL, NULL), (9172, '64C', 'D', NULL, '64C', NULL, NULL, NULL),
  (9173, '65D', 'D', NULL, '65D', NULL, NULL, NULL), (9174, '65E', 'D', NULL, '65E', NULL, NULL, NULL), (9175, '65G', 'D', NULL, '65G', NULL, NULL, NULL), (9176, '65H', 'D', NULL, '65H', NULL, NULL, NULL), (9177, '65I', 'D', NULL, '65I', NULL, NULL, NULL), (9178, '65J', 'D', NULL, '65J', NULL, NULL, NULL),
  (9179, '66A', 'D', NULL, '66A', NULL, NULL, NULL), (9180, '66B', 'D', NULL, '66B', NULL, NULL, NULL), (9181, '66C', 'D', NULL, '66C', NULL, NULL, NULL), (9182, '66D', 'D', NULL, '66D', NULL, NULL, NULL), (9183, '67B', 'D', NULL, '67B', NULL, NULL, NULL), (9184, '71A', 'D', NULL, '71A', NULL, NULL, NULL),
  (9185, '89', 'D', NULL, '89', NULL, NULL, NULL), (9186, '99', 'D', NULL, '99', NULL, NULL, NULL), (9187, 'AEAD', 'C', NULL, 'AEAD', NULL, NULL, NULL), (9188, 'AEBE', 'C', NULL, 'AEBE', NULL, NULL, NULL), (9189, 'AEDE', 'C', NULL, 'AEDE', NULL, NULL, NULL), (9190, 'AERE', 'C', NULL, 'AERE', NULL, NULL, NULL),
  (9191, 'AGMD', 'C', NULL, 'AGMD', NULL, NULL, NULL), (9192, 'AJUS', 'D', NULL, 'AJUS', NULL, NULL, NULL), (9193, 'BAPS', 'C', NULL, 'BAPS', NULL, NULL, NULL), (9194, 'COSO', 'C', NULL, 'COSO', NULL, NULL, NULL), (9195, 'DDEF', 'C', NULL, 'DDEF', NULL, NULL, NULL), (9196, 'DFXV', 'C', NULL, 'DFXV', NULL, NULL, NULL),
  (9197, 'DIASJ', 'C', NULL, 'DIASJ', NULL, NULL, NULL), (9198, 'DIASPA', 'C', NULL, 'DIASPA', NULL, NULL, NULL), (9199, 'DIASU', 'C', NULL, 'DIASU', NULL, NULL, NULL), (9200, 'DICG', 'C', NULL, 'DICG', NULL, NULL, NULL), (9201, 'DINC', 'C', NULL, 'DINC', NULL, NULL, NULL), (9202, 'DINCS', 'C', NULL, 'DINCS', NULL, NULL, NULL),
  (9203, 'DIPE', 'C', NULL, 'DIPE', NULL, NULL, NULL), (9204, 'DMAT', 'C', NULL, 'DMAT', NULL, NULL, NULL), (9205, 'DNETO', 'C', NULL, 'DNETO', NULL, NULL, NULL), (9206, 'DSOL', 'C', NULL, 'DSOL', NULL, NULL, NULL), (9207, 'EX06', 'C', NULL, 'EX06', NULL, NULL, NULL), (9208, 'EX07', 'C', NULL, 'EX07', NULL, NULL, NULL),
  (9209, 'EX25', 'C', NULL, 'EX25', NULL, NULL, NULL), (9210, 'EX43', 'C', NULL, 'EX43', NULL, NULL, NULL), (9211, 'GADM', 'C', NULL, 'GADM', NULL, NULL, NULL), (9212, 'HRSEX', 'C', NULL, 'HRSEX', NULL, NULL, NULL), (9213, 'IVA', 'C', NULL, 'IVA', NULL, NULL, NULL), (9214, 'PCOSM', 'C', NULL, 'PCOSM', NULL, NULL, NULL),
  (9215, 'PIMTP', 'C', NULL, 'PIMTP', NULL, NULL, NULL), (9216, 'PIMTPC', 'C', NULL, 'PIMTPC', NULL, NULL, NULL), (9217, 'PIVOB', 'C', NULL, 'PIVOB', NULL, NULL, NULL), (9218, 'PROCN', 'C', NULL, 'PROCN', NULL, NULL, NULL), (9219, 'PROVAC', 'C', NULL, 'PROVAC', NULL, NULL, NULL), (9220, 'PSIN', 'C', NULL, 'PSIN', NULL, NULL, NULL),
  (9221, 'REMA', 'C', NULL, 'REMA', NULL, NULL, NULL), (9222, 'RETA', 'C', NULL, 'RETA', NULL, NULL, NULL), (9223, 'RPGR1', 'C', NULL, 'RPGR1', NULL, NULL, NULL), (9224, 'SEGU', 'C', NULL, 'SEGU', NULL, NULL, NULL), (9225, 'SUBT', 'C', NULL, 'SUBT', NULL, NULL, NULL), (9226, 'SUNE', 'C', NULL, 'SUNE', NULL, NULL, NULL),
  (9227, 'TFAC', 'C', NULL, 'TFAC', NULL, NULL, NULL),
  (9228, '54E', 'D', NULL, '54E', NULL, NULL, NULL), (9229, '58C', 'D', NULL, '58C', NULL, NULL, NULL), (9230, 'COS1', 'C', NULL, 'COS1', NULL, NULL, NULL), (9231, 'COS2', 'C', NULL, 'COS2', NULL, NULL, NULL), (9232, 'COS3', 'C', NULL, 'COS3', NULL, NULL, NULL), (9233, 'COS4', 'C', NULL, 'COS4', NULL, NULL, NULL),
  (9234, 'EX40', 'C', NULL, 'EX40', NULL, NULL, NULL), (9235, 'EX41', 'C', NULL, 'EX41', NULL, NULL, NULL), (9236, 'EX46', 'C', NULL, 'EX46', NULL, NULL, NULL), (9237, 'HRSTR', 'C', NULL, 'HRSTR', NULL, NULL, NULL), (9238, 'PIPRCV', 'C', NULL, 'PIPRCV', NULL, NULL, NULL), (9239, 'PSEX', 'C', NULL, 'PSEX', NULL, NULL, NULL),
  (9240, 'SDN', 'C', NULL, 'SDN', NULL, NULL, NULL), (9241, '54F', 'D', NULL, '54F', NULL, NULL, NULL);
-- Every concept of the sample is in force (cve95 'V', the state NC510011 keeps), as the catalogs of 30 and 011 list them.
UPDATE dbENC49 SET cve95 = 'V';
-- The workers' extra data that RSA's canteen deduction reads: none uses the canteen.
UPDATE dbENC73 SET USO_COMEDOR = 'NO';
-- A third teacher and his class hours in the open period, which the engine loads for the teachers' formulario (CBMAESTROS).
INSERT INTO dbCLASESMAESTROS VALUES ('01', '1003', 'QUI1', 'QUIMICA I', 160.00);
INSERT INTO dbCAPTURASMAESTROS (CLAVE_EMPRESA, CLAVE_MAESTRO, CLAVE_PERIODO, CLAVE_CLASE, NUM_HORAS, COSTO, TOTAL) VALUES ('01', '1003', '202402', 'QUI1', 8, 160.00, 1280.00);
-- p010procC: the expiring contracts NC430011 renews (kind CE).
INSERT INTO dbDOCUMENTOSVARIOS VALUES ('CE', '01', 'CONTRATO POR TIEMPO DETERMINADO');
