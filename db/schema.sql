-- The suite's tables, in their plainest form, for the SQL Server stand-in (stubs/SqlServer):
-- every database (Initial Catalog) is created from this file, then from db/data.sql.
-- Dates are stored as text 'yyyy-MM-dd HH:mm:ss'. Column names are the ones the code's SQL names.

-- Users (Pass database): CLS_USUARIO.
CREATE TABLE USUARIOS (LOGIN VARCHAR(20) PRIMARY KEY, PASSWORD VARCHAR(20), INICIALES VARCHAR(5), NOMBRE VARCHAR(60), PERMISO VARCHAR(20));

-- Companies: cve153 key, txt204 name, txt205 RFC.
CREATE TABLE dbENC102 (NUM_DOC INT PRIMARY KEY, cve153 VARCHAR(10), txt204 VARCHAR(100), txt205 VARCHAR(15), CLAVE_GRUPO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10));
-- Branches: cve16 key, cve349 company, txt12 name, txt163 employer registration.
CREATE TABLE dbENC7 (NUM_DOC INT PRIMARY KEY, cve16 VARCHAR(10), cve349 VARCHAR(10), txt12 VARCHAR(100), txt163 VARCHAR(20));
-- Employer registrations: cve13 registration, cve14 wage zone, num156 work-risk premium.
CREATE TABLE dbENC128 (NUM_DOC INT PRIMARY KEY, cve13 VARCHAR(20), cve14 VARCHAR(5), num156 DECIMAL(18,5));
-- Departments and positions (txt342: the position's integration factor type).
CREATE TABLE dbENC2 (NUM_DOC INT PRIMARY KEY, cve3 VARCHAR(10), txt2 VARCHAR(100), CLAVE_EMPRESA VARCHAR(10), cve4 VARCHAR(10), CVE_CATEGORIA VARCHAR(10));
CREATE TABLE dbENC5 (NUM_DOC INT PRIMARY KEY, cve10 VARCHAR(10), txt6 VARCHAR(100), CLAVE_EMPRESA VARCHAR(10), CLAVE_DEPTO VARCHAR(10), txt342 VARCHAR(10), num10 INT);
-- Integration factor types (cve6) and their seniority table: years, bonus days, vacation days, vacation premium %.
CREATE TABLE dbENC4 (NUM_DOC INT PRIMARY KEY, cve6 VARCHAR(10), cve7 VARCHAR(10), txt4 VARCHAR(100), CLAVE_EMPRESA VARCHAR(10));
CREATE TABLE dbDET4 (NUM_DOC INT, cve9 INT, num2 DECIMAL(18,2), num3 DECIMAL(18,2), num4 DECIMAL(18,2), num7 DECIMAL(18,4));

-- Workers (kardex): cve107 key, txt91-93 names, fha90 hire date, fha569 registration date,
-- cve340 company, cve111 branch, cve109 department, cve110 position, cve329 factor type,
-- num316 integration factor, num65 daily wage, num66 variable, num67 integrated, num273 Infonavit wage,
-- cve343 active (SI/NO); num74, num75, num76 point at dbENC70 (IMSS), dbENC73 (payroll), dbENC76 (personal).
CREATE TABLE dbENC77 (NUM_DOC INT PRIMARY KEY, cve107 VARCHAR(10), txt91 VARCHAR(50), txt92 VARCHAR(50), txt93 VARCHAR(50), fha90 DATETIME, fha569 DATETIME,
  cve340 VARCHAR(10), cve111 VARCHAR(10), cve109 VARCHAR(10), cve110 VARCHAR(10), cve329 VARCHAR(10), num316 DECIMAL(18,4),
  num65 DECIMAL(18,2), num66 DECIMAL(18,2), num67 DECIMAL(18,2), num273 DECIMAL(18,2), cve343 VARCHAR(2), FOTO IMAGE, num74 INT, num75 INT, num76 INT);
-- IMSS data: txt107 social security number, txt110 contract type.
CREATE TABLE dbENC70 (NUM_DOC INT PRIMARY KEY, txt107 VARCHAR(20), txt110 VARCHAR(50));
-- Payroll data: cve116 payroll type, cve117 shift, txt123 RFC, BANCO.
CREATE TABLE dbENC73 (NUM_DOC INT PRIMARY KEY, cve116 VARCHAR(10), cve117 VARCHAR(10), txt123 VARCHAR(15), BANCO VARCHAR(10));
-- Personal data: fha146 birth date, txt143 sex.
CREATE TABLE dbENC76 (NUM_DOC INT PRIMARY KEY, fha146 DATETIME, txt143 VARCHAR(10), txt138 VARCHAR(20), txt145 VARCHAR(20), txt147 VARCHAR(20), txt586 VARCHAR(50), CVE_INSTITUTO VARCHAR(10));

-- Payroll types (cve63, per company; txt61 the current period), period types (cve65-cve72 flags:
-- month/bimester/year start and end, special; cve73 accumulation month) and periods (cve64 key,
-- num49 period type, fha64-fha65 dates, num48 days, fha538-fha539 cut dates, txt388 status).
CREATE TABLE dbENC46 (NUM_DOC INT PRIMARY KEY, cve63 VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), CATEGORIA VARCHAR(10), txt60 VARCHAR(100), txt61 VARCHAR(10));
CREATE TABLE dbENC45 (NUM_DOC INT PRIMARY KEY, cve65 VARCHAR(2), cve66 VARCHAR(2), cve67 VARCHAR(2), cve68 VARCHAR(2), cve69 VARCHAR(2), cve70 VARCHAR(2), cve71 VARCHAR(2), cve72 VARCHAR(2), cve73 VARCHAR(2));
CREATE TABLE dbDET46 (NUM_DOC INT, cve64 VARCHAR(10), num49 INT, fha64 DATETIME, fha65 DATETIME, num48 INT, fha538 DATETIME, fha539 DATETIME, txt388 VARCHAR(20), FECHA_PAGO DATETIME, EJERCICIO INT);

-- IMSS contribution percentages by date.
CREATE TABLE dbENC14 (NUM_DOC INT PRIMARY KEY, fha20 DATETIME, num26 DECIMAL(18,4), num27 DECIMAL(18,4), num28 DECIMAL(18,4), num29 DECIMAL(18,4), num30 DECIMAL(18,4), num31 DECIMAL(18,4),
  num32 DECIMAL(18,4), num33 DECIMAL(18,4), num34 DECIMAL(18,4), num35 DECIMAL(18,4), num36 DECIMAL(18,4), num37 DECIMAL(18,4), num38 DECIMAL(18,4), num39 DECIMAL(18,4), num40 DECIMAL(18,4), num335 DECIMAL(18,4));

-- Concepts (cve93 key, cve94 type P/D/C, txt79 description, txt80-82 capture captions).
CREATE TABLE dbENC49 (NUM_DOC INT PRIMARY KEY, cve93 VARCHAR(10), cve94 VARCHAR(2), cve95 VARCHAR(10), txt79 VARCHAR(100), txt80 VARCHAR(30), txt81 VARCHAR(30), txt82 VARCHAR(30));
-- Payroll per period, worker and concept: captures and results.
CREATE TABLE dbTRABNOMI_ACT (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_PERIODO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10),
  CAP1 DECIMAL(18,4), CAP2 DECIMAL(18,4), CAP3 DECIMAL(18,4), TOTAL DECIMAL(18,2), EXENTO DECIMAL(18,2), SALDO DECIMAL(18,2));
-- Accumulated totals per worker, concept and year: by month, by bimester, by year.
CREATE TABLE dbTRABACUM_M (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), ANIO INT,
  enero DECIMAL(18,2), febrero DECIMAL(18,2), marzo DECIMAL(18,2), abril DECIMAL(18,2), mayo DECIMAL(18,2), junio DECIMAL(18,2), julio DECIMAL(18,2),
  agosto DECIMAL(18,2), septiembre DECIMAL(18,2), octubre DECIMAL(18,2), noviembre DECIMAL(18,2), diciembre DECIMAL(18,2));
CREATE TABLE dbTRABACUM_B (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), ANIO INT,
  bimestre_1 DECIMAL(18,2), bimestre_2 DECIMAL(18,2), bimestre_3 DECIMAL(18,2), bimestre_4 DECIMAL(18,2), bimestre_5 DECIMAL(18,2), bimestre_6 DECIMAL(18,2));
CREATE TABLE dbTRABACUM_A (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), ANIO INT, ANUAL DECIMAL(18,2));
-- 011 LORVAVEX.ESPIRIT.
-- The books (dbBOOKS, eBook Functions and CLS_MAESTRA) and the report catalog (CLS_ReportBAL).
CREATE TABLE IF NOT EXISTS dbBOOKS (Id INT PRIMARY KEY, Name VARCHAR(60), Description VARCHAR(120), ModuleName VARCHAR(60), HeaderTableName VARCHAR(30), DetailTableName VARCHAR(30), Version VARCHAR(20));
CREATE TABLE IF NOT EXISTS dbREPORTS (Id INT PRIMARY KEY, Name VARCHAR(60), Description VARCHAR(120), ReportType INT, SQLStatement TEXT, ActualizarPorChk BIT);
-- Book "Acumulados Anual" (CLS_AcumuladosAnualDAL): a worker's year, one detail row a concept.
CREATE TABLE dbENC164 (NUM_DOC INT PRIMARY KEY, cve212 INT, num208 DECIMAL(18,2));
CREATE TABLE dbDET164 (NUM_DOC INT, cve213 INT, num209 DECIMAL(18,2), num210 DECIMAL(18,2), num211 DECIMAL(18,2), num212 DECIMAL(18,2), num213 DECIMAL(18,2));
-- Stamped payroll receipts (usp_GetRecibosTimbrados) and the receipt settings (CLS_ReciboDAL).
CREATE TABLE RECIBOSTIMBRADOS (EMPRESA VARCHAR(10), SUCURSAL VARCHAR(10), TIPONOMINA VARCHAR(10), PERIODO VARCHAR(10), EMPLEADO VARCHAR(20), UUID VARCHAR(40), SUBTOTAL DECIMAL(18,2), FECHA DATETIME, FECHATIMBRADO DATETIME, FECHACANCELADO DATETIME);
CREATE TABLE RECIBOGENERALCONFIG (idGuardataProject INT);
-- Groups of stamped receipts (Facturak CLS_GruposComprobantesBAL).
CREATE TABLE dbGRUPOSCOMPROBANTES (ID INT, IDGUARDATAPROJECT INT, NOMBRE VARCHAR(60), DESCRIPCION VARCHAR(120), UUIDGRUPO VARCHAR(40));
CREATE TABLE dbGRUPOSCOMPROBANTESDET (UUIDGRUPO VARCHAR(40), UUID VARCHAR(40));

-- The payroll calculation (part 009).
-- A period as CLS_PERIODO reads it: its payroll type (cve63, CATEGORIA) and period-type flags.
CREATE VIEW vwCLS_PERIODO AS
SELECT D.cve64 AS Clave, D.fha64 AS FechaInicial, D.fha65 AS FechaFinal, D.num48 AS Dias, D.fha538 AS FechaCorteInicial, D.fha539 AS FechaCorteFinal,
  CASE WHEN P.cve65 = 'SI' THEN 1 ELSE 0 END AS MesInicio, CASE WHEN P.cve66 = 'SI' THEN 1 ELSE 0 END AS MesFin,
  CASE WHEN P.cve67 = 'SI' THEN 1 ELSE 0 END AS AnioInicio, CASE WHEN P.cve68 = 'SI' THEN 1 ELSE 0 END AS AnioFin,
  CASE WHEN P.cve69 = 'SI' THEN 1 ELSE 0 END AS BimestreInicio, CASE WHEN P.cve70 = 'SI' THEN 1 ELSE 0 END AS BimestreFin,
  CASE WHEN P.cve71 = 'SI' THEN 1 ELSE 0 END AS Especial, CASE WHEN P.cve71 = 'SI' THEN 'ESPECIAL' WHEN P.cve72 = 'SI' THEN 'ESPECIAL 2' ELSE 'NOMINA' END AS Tipo_Periodo,
  P.cve73 AS MesAcumula, E.cve63 AS TipoNomina, E.CATEGORIA AS Categoria, D.EJERCICIO AS Ejercicio,
  (CAST(strftime('%m', D.fha65) AS INT) + 1) / 2 AS Bimestre,
  CASE E.CATEGORIA WHEN 'SEMANAL' THEN '22' WHEN 'DECENAL' THEN '33' WHEN 'CATORCENAL' THEN '44' WHEN 'QUINCENAL' THEN '55' WHEN 'MENSUAL' THEN '66' END AS Tabla_Ispt
FROM dbDET46 D INNER JOIN dbENC46 E ON D.NUM_DOC = E.NUM_DOC INNER JOIN dbENC45 P ON D.num49 = P.NUM_DOC;
-- Calculation parameters (CLS_PARAMS02), a row a parameter, by company and fiscal year (company NULL: the system's).
CREATE TABLE dbPARAMETROS02 (CLAVE_EMPRESA VARCHAR(10), EJERCICIO INT, PARAMETRO VARCHAR(50), VALOR VARCHAR(200));
-- Tax brackets (CLS_TABLAS_IMPUESTOS): TABLA 113 monthly income tax, 114 subsidy, 115 employment credit;
-- 113-NN and 115-NN those of the period length NN (the period's Tabla_Ispt). EXCEDENTE in percent.
CREATE TABLE TABLAS_IMPUESTOS (TABLA VARCHAR(10), LIMITE_INFERIOR DECIMAL(18,2), LIMITE_SUPERIOR DECIMAL(18,2), CUOTA_FIJA DECIMAL(18,2), EXCEDENTE DECIMAL(18,4));
-- Affiliation movements (the kardex): A alta, R reingreso, M salary change, B baja, with the salaries they set.
CREATE TABLE dbMOVIMIENTOS (CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, MOV_TIPO VARCHAR(2), SALARIO_DIARIO DECIMAL(18,2), SALARIO_INTEGRADO DECIMAL(18,2), SALARIO_VARIABLE DECIMAL(18,2));
