-- A small data set that a try can load: the user user/password, one company (01) with one branch,
-- a few workers, the fortnightly payroll type 1 and its periods 202401 (closed) and 202402 (current).
INSERT INTO USUARIOS VALUES ('user', 'password', 'USR', 'Usuario de prueba', 'ADMIN');

INSERT INTO dbENC102 VALUES (1, '01', 'EMPRESA DEMO SA DE CV', 'EDE010101AAA', '01', '01', NULL);
INSERT INTO dbENC7 VALUES (1, '01', '01', 'MATRIZ', 'A1234567890');
INSERT INTO dbENC128 VALUES (1, 'A1234567890', 'A', 0.54355);
INSERT INTO dbENC2 VALUES (1, '01', 'ADMINISTRACION', '01', '01', '01');
INSERT INTO dbENC5 VALUES (1, '01', 'AUXILIAR', '01', '01', 'F1', 5, 0, 1, 25, 0);
INSERT INTO dbENC4 VALUES (1, 'F1', 'F1', 'PRESTACIONES DE LEY', '01');
INSERT INTO dbDET4 VALUES (1, 1, 15, 12, 25, 1.0493), (1, 2, 15, 14, 25, 1.0500), (1, 3, 15, 16, 25, 1.0507), (1, 4, 15, 18, 25, 1.0514), (1, 5, 15, 20, 25, 1.0521);

INSERT INTO dbENC70 (NUM_DOC, txt107, txt110) VALUES (1, '12345678901', 'INDETERMINADO'), (2, '12345678902', 'INDETERMINADO'), (3, '12345678903', 'INDETERMINADO');
INSERT INTO dbENC73 (NUM_DOC, cve116, cve117, txt123, BANCO, TIPO_PAGO, DESCANSO1, DESCANSO2) VALUES
  (1, '1', '01', 'PELJ800101AB1', '01', 'DEPOSITO', 7, 0), (2, '1', '01', 'GOMM850505CD2', '01', 'DEPOSITO', 7, 0), (3, '1', '01', 'RUIL900909EF3', '01', 'EFECTIVO', 7, 0);
INSERT INTO dbENC76 VALUES (1, '1980-01-01 00:00:00', 'MASCULINO', NULL, NULL, NULL, NULL, NULL), (2, '1985-05-05 00:00:00', 'FEMENINO', NULL, NULL, NULL, NULL, NULL), (3, '1990-09-09 00:00:00', 'MASCULINO', NULL, NULL, NULL, NULL, NULL);
INSERT INTO dbENC77 VALUES
  (1, '1001', 'PEREZ', 'LOPEZ', 'JUAN', '2020-03-01 00:00:00', '2020-03-01 00:00:00', '01', '01', '01', '01', 'F1', 1.0507, 400.00, 0, 420.28, 420.28, 'SI', NULL, 1, 1, 1),
  (2, '1002', 'GOMEZ', 'MARTINEZ', 'MARIA', '2022-06-16 00:00:00', '2022-06-16 00:00:00', '01', '01', '01', '01', 'F1', 1.0500, 550.00, 0, 577.50, 577.50, 'SI', NULL, 2, 2, 2),
  (3, '1003', 'RUIZ', 'LARA', 'LUIS', '2023-11-01 00:00:00', '2023-11-01 00:00:00', '01', '01', '01', '01', 'F1', 1.0493, 300.00, 0, 314.79, 314.79, 'SI', NULL, 3, 3, 3);

INSERT INTO dbENC46 VALUES (1, '1', '01', 'QUINCENAL', 'QUINCENAL', '202402');
INSERT INTO dbENC45 VALUES (1, 'SI', 'NO', 'SI', 'NO', 'SI', 'NO', 'NO', 'NO', '1'), (2, 'NO', 'SI', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', '1');
INSERT INTO dbDET46 VALUES
  (1, '202401', 1, '2024-01-01 00:00:00', '2024-01-15 00:00:00', 15, '2024-01-01 00:00:00', '2024-01-15 00:00:00', 'CERRADO', '2024-01-15 00:00:00', 2024),
  (1, '202402', 2, '2024-01-16 00:00:00', '2024-01-31 00:00:00', 16, '2024-01-16 00:00:00', '2024-01-31 00:00:00', 'ABIERTO', '2024-01-31 00:00:00', 2024);

INSERT INTO dbENC14 VALUES (1, '2024-01-01 00:00:00', 20.40, 1.10, 0.40, 0.70, 0.25, 1.05, 0.375, 1.75, 0.625, 0, 1.00, 2.00, 3.15, 1.125, 0, 5.00);
INSERT INTO dbENC49 VALUES (1, '1', 'P', NULL, 'SUELDO', 'DIAS', NULL, NULL), (2, '51', 'D', NULL, 'ISR', NULL, NULL, NULL), (3, 'DIAS', 'C', NULL, 'DIAS TRABAJADOS', NULL, NULL, NULL);
-- Part 008: the worker 1001 supervises 1002 and 1003.
UPDATE dbENC73 SET REL_CLAVE_SUPERVISOR = '1001' WHERE NUM_DOC IN (2, 3);
-- Part 001: a declaration line and its concept.
INSERT INTO dbDEMRENGLON (renglon, descripcion) VALUES (1, 'SUELDOS, SALARIOS Y CONCEPTOS ASIMILADOS');
INSERT INTO dbDEMCONFIG (renglon, CLAVE_CONCEPTO, gravado_exento) VALUES (1, '1', 'G');
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, CAP1, TOTAL, EXENTO, SALDO) VALUES
  ('1001', '1', '202401', '01', 15, 6000.00, 0, 0), ('1001', '51', '202401', '01', 0, 512.40, 0, 0), ('1001', 'DIAS', '202401', '01', 15, 15, 0, 0),
  ('1002', '1', '202401', '01', 15, 8250.00, 0, 0), ('1002', '51', '202401', '01', 0, 830.15, 0, 0), ('1002', 'DIAS', '202401', '01', 15, 15, 0, 0),
  ('1003', '1', '202401', '01', 15, 4500.00, 0, 0), ('1003', '51', '202401', '01', 0, 301.67, 0, 0), ('1003', 'DIAS', '202401', '01', 15, 15, 0, 0);
INSERT INTO dbTRABACUM_M (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, enero) VALUES
  ('1001', '51', '01', 2024, 512.40), ('1001', 'DIAS', '01', 2024, 15), ('1002', '51', '01', 2024, 830.15), ('1002', 'DIAS', '01', 2024, 15), ('1003', '51', '01', 2024, 301.67), ('1003', 'DIAS', '01', 2024, 15);
-- 011: the book "Acumulados Anual" and the stamped receipts report.
INSERT INTO dbBOOKS (Id, Name, Description, ModuleName, HeaderTableName, DetailTableName, Version) VALUES (164, 'Acumulados Anual', 'Acumulados Anual', 'Espirit', 'dbENC164', 'dbDET164', '1');
INSERT INTO dbREPORTS (Id, Name, Description, ReportType, SQLStatement, ActualizarPorChk) VALUES (1, 'GetRecibosTimbrados', 'Recibos timbrados', 1, 'usp_GetRecibosTimbrados', 0);

-- The payroll calculation (part 009): the company's parameters for 2024 (formulario NOMINABASE, the period's own
-- dates for absences, vacations and incapacities), the 2024 income tax and 2023 employment credit tables, monthly
-- and fortnightly, and the workers' altas.
INSERT INTO dbPARAMETROS02 VALUES ('01', 2024, 'ClaveCompania', '01'), ('01', 2024, 'ClaveFormulario', 'NOMINABASE'),
  ('01', 2024, 'TipoCorteAusentismo', 'P'), ('01', 2024, 'TipoCorteVacaciones', 'P'), ('01', 2024, 'TipoCorteIncapacidades', 'P'),
  ('01', 2024, 'PagoVigencia', 'NO'), ('01', 2024, 'PagoConfianza', 'False'), ('01', 2024, 'SalarioMinimoDf', '248.93'),
  ('01', 2024, 'UMA_Diario', '108.57'), ('01', 2024, 'DiasProyecta', '30.4'), ('01', 2024, 'ISPTProyectaPeriodo', '1'),
  ('01', 2024, 'TipoPrimaVacacional', 'A'), ('01', 2024, 'Frecuencia_PrimaVac', 'PA'), ('01', 2024, 'Modo_Operacion', 'C');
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
INSERT INTO dbMOVIMIENTOS VALUES ('1001', '2020-03-01 00:00:00', 'A', 400.00, 420.28, 0), ('1002', '2022-06-16 00:00:00', 'A', 550.00, 577.50, 0),
  ('1003', '2023-11-01 00:00:00', 'A', 300.00, 314.79, 0);
-- The engine's table loads: absences, balances, holidays, minimum wages, captures of 202402.
INSERT INTO dbAUSENTISMOS (CLAVE_EMPRESA, cve146, fha194, tipo, clasificacion, duracion) VALUES
  ('01', '1002', '2024-01-22 00:00:00', 'F', NULL, 1), ('01', '1003', '2024-01-18 00:00:00', 'I', 'E', 2), ('01', '1003', '2024-01-19 00:00:00', 'I', 'E', 2);
INSERT INTO dbVACACIONES_SALDOS VALUES ('1001', 2024, 16, 0, 16), ('1002', 2024, 14, 0, 14), ('1003', 2024, 12, 0, 12);
INSERT INTO dbTRABPRESTAMO (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, IMPORTE, DESCUENTO, SALDO, INTERES) VALUES ('1001', '60', '01', 5000, 500, 4500, 0);
INSERT INTO dbFESTIVOS (CLAVE_EMPRESA, DIA, MES, DESCRIPCION) VALUES ('01', 1, 1, 'AÑO NUEVO'), ('01', 5, 2, 'CONSTITUCION'), ('01', 18, 3, 'BENITO JUAREZ'), ('01', 1, 5, 'DIA DEL TRABAJO'),
  ('01', 16, 9, 'INDEPENDENCIA'), ('01', 18, 11, 'REVOLUCION'), ('01', 25, 12, 'NAVIDAD');
INSERT INTO dbSALARIOSMINIMOS VALUES ('2024-01-01 00:00:00', 248.93, 248.93, 374.89);
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, CAP1) VALUES ('1001', 'DIAS', '202402', '01', 16), ('1002', 'DIAS', '202402', '01', 15), ('1003', 'DIAS', '202402', '01', 16);
-- 010: the system's settings and the workers' yearly and bimonthly totals of 2024.
INSERT INTO dbSISTEMA VALUES ('ES_INVERT', 'SI');
INSERT INTO dbTRABACUM_A (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, ANUAL) VALUES
  ('1001', '51', '01', 2024, 512.40), ('1001', 'DIAS', '01', 2024, 15), ('1002', '51', '01', 2024, 830.15), ('1002', 'DIAS', '01', 2024, 15), ('1003', '51', '01', 2024, 301.67), ('1003', 'DIAS', '01', 2024, 15);
INSERT INTO dbTRABACUM_B (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, bimestre_1) VALUES
  ('1001', '51', '01', 2024, 512.40), ('1001', 'DIAS', '01', 2024, 15), ('1002', '51', '01', 2024, 830.15), ('1002', 'DIAS', '01', 2024, 15), ('1003', '51', '01', 2024, 301.67), ('1003', 'DIAS', '01', 2024, 15);
INSERT INTO dbENC1 VALUES (1, '01', 'OFICINAS', '01');
INSERT INTO dbTRAHISCO (CLAVE_TRABAJADOR, fecha_inicial, fecha_final, tipo_contrato) VALUES ('1003', '2026-11-01 00:00:00', '2027-01-31 00:00:00', 'DETERMINADO');
