-- A small data set that a try can load: the user user/password, one company (01) with one branch,
-- a few workers, the biweekly payroll type Q and its periods 202401 (closed) and 202402 (current).
INSERT INTO USUARIOS VALUES ('user', 'password', 'USR', 'Usuario de prueba', 'ADMIN');

INSERT INTO dbENC102 VALUES (1, '01', 'EMPRESA DEMO SA DE CV', 'EDE010101AAA', '01', '01');
INSERT INTO dbENC7 VALUES (1, '01', '01', 'MATRIZ', 'A1234567890');
INSERT INTO dbENC128 VALUES (1, 'A1234567890', 'A', 0.54355);
INSERT INTO dbENC2 VALUES (1, '01', 'ADMINISTRACION', '01', '01', '01');
INSERT INTO dbENC5 VALUES (1, '01', 'AUXILIAR', '01', '01', 'F1', 5);
INSERT INTO dbENC4 VALUES (1, 'F1', 'F1', 'PRESTACIONES DE LEY', '01');
INSERT INTO dbDET4 VALUES (1, 1, 15, 12, 25, 1.0493), (1, 2, 15, 14, 25, 1.0500), (1, 3, 15, 16, 25, 1.0507), (1, 4, 15, 18, 25, 1.0514), (1, 5, 15, 20, 25, 1.0521);

INSERT INTO dbENC70 VALUES (1, '12345678901', 'INDETERMINADO'), (2, '12345678902', 'INDETERMINADO'), (3, '12345678903', 'INDETERMINADO');
INSERT INTO dbENC73 VALUES (1, 'Q', '01', 'PELJ800101AB1', '01'), (2, 'Q', '01', 'GOMM850505CD2', '01'), (3, 'Q', '01', 'RUIL900909EF3', '01');
INSERT INTO dbENC76 VALUES (1, '1980-01-01 00:00:00', 'MASCULINO', NULL, NULL, NULL, NULL, NULL), (2, '1985-05-05 00:00:00', 'FEMENINO', NULL, NULL, NULL, NULL, NULL), (3, '1990-09-09 00:00:00', 'MASCULINO', NULL, NULL, NULL, NULL, NULL);
INSERT INTO dbENC77 VALUES
  (1, '1001', 'PEREZ', 'LOPEZ', 'JUAN', '2020-03-01 00:00:00', '2020-03-01 00:00:00', '01', '01', '01', '01', 'F1', 1.0507, 400.00, 0, 420.28, 420.28, 'SI', NULL, 1, 1, 1),
  (2, '1002', 'GOMEZ', 'MARTINEZ', 'MARIA', '2022-06-16 00:00:00', '2022-06-16 00:00:00', '01', '01', '01', '01', 'F1', 1.0500, 550.00, 0, 577.50, 577.50, 'SI', NULL, 2, 2, 2),
  (3, '1003', 'RUIZ', 'LARA', 'LUIS', '2023-11-01 00:00:00', '2023-11-01 00:00:00', '01', '01', '01', '01', 'F1', 1.0493, 300.00, 0, 314.79, 314.79, 'SI', NULL, 3, 3, 3);

INSERT INTO dbENC46 VALUES (1, 'Q', '01', 'N', 'QUINCENAL', '202402');
INSERT INTO dbENC45 VALUES (1, 'SI', 'NO', 'SI', 'NO', 'SI', 'NO', 'NO', 'NO', '1'), (2, 'NO', 'SI', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', '1');
INSERT INTO dbDET46 VALUES
  (1, '202401', 1, '2024-01-01 00:00:00', '2024-01-15 00:00:00', 15, '2024-01-01 00:00:00', '2024-01-15 00:00:00', 'CERRADO', '2024-01-15 00:00:00', 2024),
  (1, '202402', 2, '2024-01-16 00:00:00', '2024-01-31 00:00:00', 16, '2024-01-16 00:00:00', '2024-01-31 00:00:00', 'ABIERTO', '2024-01-31 00:00:00', 2024);

INSERT INTO dbENC14 VALUES (1, '2024-01-01 00:00:00', 20.40, 1.10, 0.40, 0.70, 0.25, 1.05, 0.375, 1.75, 0.625, 0, 1.00, 2.00, 3.15, 1.125, 0, 5.00);
INSERT INTO dbENC49 VALUES (1, '1', 'P', NULL, 'SUELDO', 'DIAS', NULL, NULL), (2, '51', 'D', NULL, 'ISR', NULL, NULL, NULL), (3, 'DIAS', 'C', NULL, 'DIAS TRABAJADOS', NULL, NULL, NULL);
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, CAP1, TOTAL, EXENTO, SALDO) VALUES
  ('1001', '1', '202401', '01', 15, 6000.00, 0, 0), ('1001', '51', '202401', '01', 0, 512.40, 0, 0), ('1001', 'DIAS', '202401', '01', 15, 15, 0, 0),
  ('1002', '1', '202401', '01', 15, 8250.00, 0, 0), ('1002', '51', '202401', '01', 0, 830.15, 0, 0), ('1002', 'DIAS', '202401', '01', 15, 15, 0, 0),
  ('1003', '1', '202401', '01', 15, 4500.00, 0, 0), ('1003', '51', '202401', '01', 0, 301.67, 0, 0), ('1003', 'DIAS', '202401', '01', 15, 15, 0, 0);
INSERT INTO dbTRABACUM_M (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, enero) VALUES
  ('1001', '51', '01', 2024, 512.40), ('1001', 'DIAS', '01', 2024, 15), ('1002', '51', '01', 2024, 830.15), ('1002', 'DIAS', '01', 2024, 15), ('1003', '51', '01', 2024, 301.67), ('1003', 'DIAS', '01', 2024, 15);
-- 011: the book "Acumulados Anual" and the stamped receipts report.
INSERT INTO dbBOOKS (Id, Name, Description, ModuleName, HeaderTableName, DetailTableName, Version) VALUES (164, 'Acumulados Anual', 'Acumulados Anual', 'Espirit', 'dbENC164', 'dbDET164', '1');
INSERT INTO dbREPORTS (Id, Name, Description, ReportType, SQLStatement, ActualizarPorChk) VALUES (1, 'GetRecibosTimbrados', 'Recibos timbrados', 1, 'usp_GetRecibosTimbrados', 0);
