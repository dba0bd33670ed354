-- The suite's tables, in their plainest form, for the SQL Server stand-in (stubs/SqlServer):
-- every database (Initial Catalog) is created from this file, then from db/data.sql.
-- Dates are stored as text 'yyyy-MM-dd HH:mm:ss'. Column names are the ones the code's SQL names.

-- Users (Pass database): CLS_USUARIO.
CREATE TABLE USUARIOS (LOGIN VARCHAR(20) PRIMARY KEY, PASSWORD VARCHAR(20), INICIALES VARCHAR(5), NOMBRE VARCHAR(60), PERMISO VARCHAR(20));
-- The users' sessions; NP210010 (P21) unlocks them all (field03 = 1).
CREATE TABLE dbCAT_SEC (field01 VARCHAR(20), field02 VARCHAR(60), field03 INT);

-- Companies: cve153 key, txt204 name, txt205 RFC.
CREATE TABLE dbENC102 (NUM_DOC INT PRIMARY KEY, cve153 VARCHAR(10), txt204 VARCHAR(100), txt205 VARCHAR(15), CLAVE_GRUPO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), PREFIJO VARCHAR(5));
-- Whether the company's catalogs are replicated (NC600011 reads it; NC560011 keeps it, as in dbEMPRESAS_CONFIG).
ALTER TABLE dbENC102 ADD COLUMN replica_cat VARCHAR(2) DEFAULT 'SI';
-- Branches: cve16 key, cve349 company, txt12 name, txt163 employer registration.
CREATE TABLE dbENC7 (NUM_DOC INT PRIMARY KEY, cve16 VARCHAR(10), cve349 VARCHAR(10), txt12 VARCHAR(100), txt163 VARCHAR(20));
-- Employer registrations: cve13 registration, cve14 wage zone, num156 work-risk premium.
CREATE TABLE dbENC128 (NUM_DOC INT PRIMARY KEY, cve13 VARCHAR(20), cve14 VARCHAR(5), num156 DECIMAL(18,5));
-- Departments and positions (txt342: the position's integration factor type).
CREATE TABLE dbENC2 (NUM_DOC INT PRIMARY KEY, cve3 VARCHAR(10), txt2 VARCHAR(100), CLAVE_EMPRESA VARCHAR(10), cve4 VARCHAR(10), CVE_CATEGORIA VARCHAR(10));
-- 010 (NC610011): a department's account, division, supervisor (a worker's key), concepts and daily-salary factor.
ALTER TABLE dbENC2 ADD COLUMN txt3 VARCHAR(30);
ALTER TABLE dbENC2 ADD COLUMN cve_division VARCHAR(10);
ALTER TABLE dbENC2 ADD COLUMN clave_supervisor VARCHAR(10);
ALTER TABLE dbENC2 ADD COLUMN conceptos VARCHAR(200);
ALTER TABLE dbENC2 ADD COLUMN FACTOR_SD DECIMAL(18,4) DEFAULT 0;
CREATE TABLE dbENC5 (NUM_DOC INT PRIMARY KEY, cve10 VARCHAR(10), txt6 VARCHAR(100), CLAVE_EMPRESA VARCHAR(10), CLAVE_DEPTO VARCHAR(10), txt342 VARCHAR(10), num10 INT,
  CUOTA_SINDICAL DECIMAL(18,2), FACTOR_SD DECIMAL(18,4), TOPE_SM DECIMAL(18,2), PROY_IMPORTE DECIMAL(18,2));
-- Integration factor types (cve6; cve7 the category; INTEGRA SI when the benefits integrate the salary) and their seniority table:
-- years, bonus days, vacation days, vacation premium %, the factor (num7), extra % and the yearly variable.
CREATE TABLE dbENC4 (NUM_DOC INT PRIMARY KEY, cve6 VARCHAR(10), cve7 VARCHAR(10), txt4 VARCHAR(100), CLAVE_EMPRESA VARCHAR(10), INTEGRA VARCHAR(2) DEFAULT 'SI');
CREATE TABLE dbDET4 (NUM_DOC INT, cve9 INT, num2 DECIMAL(18,2), num3 DECIMAL(18,2), num4 DECIMAL(18,2), num7 DECIMAL(18,4),
  P_EXTRA DECIMAL(18,2), P_EXTRADIAS DECIMAL(18,2), VARIABLE DECIMAL(18,2), IMPORTE_ANUAL DECIMAL(18,2));

-- Workers (kardex): cve107 key, txt91-93 names, fha90 hire date, fha569 registration date,
-- cve340 company, cve111 branch, cve109 department, cve110 position, cve329 factor type,
-- num316 integration factor, num65 daily wage, num66 variable, num67 integrated, num273 Infonavit wage,
-- cve343 active (SI/NO); num74, num75, num76 point at dbENC70 (IMSS), dbENC73 (payroll), dbENC76 (personal).
CREATE TABLE dbENC77 (NUM_DOC INT PRIMARY KEY, cve107 VARCHAR(10), txt91 VARCHAR(50), txt92 VARCHAR(50), txt93 VARCHAR(50), fha90 DATETIME, fha569 DATETIME,
  cve340 VARCHAR(10), cve111 VARCHAR(10), cve109 VARCHAR(10), cve110 VARCHAR(10), cve329 VARCHAR(10), num316 DECIMAL(18,4),
  num65 DECIMAL(18,2), num66 DECIMAL(18,2), num67 DECIMAL(18,2), num273 DECIMAL(18,2), cve343 VARCHAR(2), FOTO IMAGE, num74 INT, num75 INT, num76 INT);
-- IMSS data: txt107 social security number, txt110 contract type, and the Infonavit credit.
CREATE TABLE dbENC70 (NUM_DOC INT PRIMARY KEY, txt107 VARCHAR(20), txt110 VARCHAR(50), NUM_CRED_INFO VARCHAR(20), FECHA_OTORGA_INFO DATETIME, FECHA_I_CRED DATETIME,
  PORC_CRED_INFO DECIMAL(18,4), PORC_CRED_BIM DECIMAL(18,4), TIPO_CREDITO_INFO VARCHAR(10), TIPO_MOV_INF VARCHAR(10), FECHA_MOV_INF DATETIME);
-- Payroll data: cve116 payroll type, cve117 shift, txt123 RFC, CURP, BANCO, and how the worker is paid (account, card, CLABE).
CREATE TABLE dbENC73 (NUM_DOC INT PRIMARY KEY, cve116 VARCHAR(10), cve117 VARCHAR(10), txt123 VARCHAR(15), BANCO VARCHAR(10), TIPO_PAGO VARCHAR(10), PTU VARCHAR(2) DEFAULT 'SI',
  COMISIONES VARCHAR(2) DEFAULT 'NO', DESCANSO1 INT, DESCANSO2 INT, CUOTA_SINDICAL DECIMAL(18,2), VALES_FRECUENCIA INT, VALES_MES INT, VALES_TIPO INT, VALES_VALOR DECIMAL(18,2),
  REL_PERMITIR_CHECAR INT, REL_HORAS_EXTRAS INT, REL_HORARIO_FLEXIBLE INT, REL_PRIMA_DOMINICAL INT, REL_FESTIVOS_TRABAJADOS INT, REL_CLAVE_SUPERVISOR VARCHAR(10),
  FECHA_INICIO_PENSION DATETIME, TIPO_PENSION INT, TRATAMIENTO_PENSION INT, VALOR_PENSION DECIMAL(18,4),
  APLICA_DEV_ISR VARCHAR(2) DEFAULT 'NO', APLICA_COBRO_SUBS VARCHAR(2) DEFAULT 'NO', APLICA_PS_FISCAL VARCHAR(2) DEFAULT 'NO', APLICA_UMA VARCHAR(2) DEFAULT 'SI',
  COMP_EJECUTIVA DECIMAL(18,2), USO_COMEDOR VARCHAR(2), VALES_DESPENSA VARCHAR(2), BONO_PRODUCTIVIDAD DECIMAL(18,2), P_PUNTUALIDAD VARCHAR(2), P_ASISTENCIA VARCHAR(2),
  CALCULAR_NOMINA VARCHAR(2) DEFAULT 'SI', REFERENCIA VARCHAR(30), ESPAGADORA VARCHAR(2), APLICA_PAGO_SUBS VARCHAR(2) DEFAULT 'NO',
  CURP VARCHAR(18), CUENTA_BANCARIA VARCHAR(30), NUMERO_TARJETA VARCHAR(30), CUENTA_CLABE VARCHAR(30));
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
-- Part 001: the declaration's lines and the concepts each line adds up as gravado (G) or exento (E).
CREATE TABLE dbDEMRENGLON (ID INTEGER PRIMARY KEY, renglon INT, descripcion VARCHAR(100));
CREATE TABLE dbDEMCONFIG (ID INTEGER PRIMARY KEY, renglon INT, CLAVE_CONCEPTO VARCHAR(10), gravado_exento VARCHAR(1));
-- Payroll per period, worker and concept: captures and results. CAPTURADO is what the engine says of its line (a line written
-- by a capture is captured).
CREATE TABLE dbTRABNOMI_ACT (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_PERIODO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10),
  CAP1 DECIMAL(18,4), CAP2 DECIMAL(18,4), CAP3 DECIMAL(18,4), TOTAL DECIMAL(18,2), EXENTO DECIMAL(18,2), SALDO DECIMAL(18,2), CAPTURADO BIT DEFAULT 1);
-- Accumulated totals per worker, concept and year: by month, by bimester, by year.
CREATE TABLE dbTRABACUM_M (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), ANIO INT,
  enero DECIMAL(18,2), febrero DECIMAL(18,2), marzo DECIMAL(18,2), abril DECIMAL(18,2), mayo DECIMAL(18,2), junio DECIMAL(18,2), julio DECIMAL(18,2),
  agosto DECIMAL(18,2), septiembre DECIMAL(18,2), octubre DECIMAL(18,2), noviembre DECIMAL(18,2), diciembre DECIMAL(18,2));
CREATE TABLE dbTRABACUM_B (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), ANIO INT,
  bimestre_1 DECIMAL(18,2), bimestre_2 DECIMAL(18,2), bimestre_3 DECIMAL(18,2), bimestre_4 DECIMAL(18,2), bimestre_5 DECIMAL(18,2), bimestre_6 DECIMAL(18,2));
CREATE TABLE dbTRABACUM_A (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), ANIO INT, ANUAL DECIMAL(18,2),
  AGUINALDO DECIMAL(18,2), PTU DECIMAL(18,2), FINIQUITO DECIMAL(18,2), FONDOAHORRO DECIMAL(18,2));
-- 011 LORVAVEX.ESPIRIT.
-- The books (dbBOOKS, eBook Functions and CLS_MAESTRA) and the report catalog (CLS_ReportBAL).
CREATE TABLE IF NOT EXISTS dbBOOKS (Id INT PRIMARY KEY, Name VARCHAR(60) COLLATE NOCASE, Description VARCHAR(120), ModuleName VARCHAR(60), HeaderTableName VARCHAR(30), DetailTableName VARCHAR(30), Version VARCHAR(20));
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
-- A period as CLS_PERIODO reads it: its payroll type (cve63, CATEGORIA), period-type flags, the days of its month and bimester
-- and its sequence among the type's periods that end in the same month.
CREATE VIEW vwCLS_PERIODO AS
SELECT D.cve64 AS Clave, D.fha64 AS FechaInicial, D.fha65 AS FechaFinal, D.num48 AS Dias, D.fha538 AS FechaCorteInicial, D.fha539 AS FechaCorteFinal,
  CASE WHEN P.cve65 = 'SI' THEN 1 ELSE 0 END AS MesInicio, CASE WHEN P.cve66 = 'SI' THEN 1 ELSE 0 END AS MesFin,
  CASE WHEN P.cve67 = 'SI' THEN 1 ELSE 0 END AS AnioInicio, CASE WHEN P.cve68 = 'SI' THEN 1 ELSE 0 END AS AnioFin,
  CASE WHEN P.cve69 = 'SI' THEN 1 ELSE 0 END AS BimestreInicio, CASE WHEN P.cve70 = 'SI' THEN 1 ELSE 0 END AS BimestreFin,
  CASE WHEN P.cve71 = 'SI' THEN 1 ELSE 0 END AS Especial, CASE WHEN P.cve71 = 'SI' THEN 'ESPECIAL' WHEN P.cve72 = 'SI' THEN 'ESPECIAL 2' ELSE 'NOMINA' END AS Tipo_Periodo,
  P.cve73 AS MesAcumula, E.cve63 AS TipoNomina, E.CATEGORIA AS Categoria, D.EJERCICIO AS Ejercicio,
  (CAST(strftime('%m', D.fha65) AS INT) + 1) / 2 AS Bimestre,
  CASE E.CATEGORIA WHEN 'SEMANAL' THEN '22' WHEN 'DECENAL' THEN '33' WHEN 'CATORCENAL' THEN '44' WHEN 'QUINCENAL' THEN '55' WHEN 'MENSUAL' THEN '66' END AS Tabla_Ispt,
  CASE WHEN (D.EJERCICIO % 4 = 0 AND D.EJERCICIO % 100 <> 0) OR D.EJERCICIO % 400 = 0 THEN 1 ELSE 0 END AS IsBisiesto,
  CAST(strftime('%d', D.fha65, 'start of month', '+1 month', '-1 day') AS INT) AS Dias_Mes,
  CAST(julianday(D.fha65, 'start of month', (CAST(strftime('%m', D.fha65) AS INT) % 2 - 1) || ' months', '+2 months')
    - julianday(D.fha65, 'start of month', (CAST(strftime('%m', D.fha65) AS INT) % 2 - 1) || ' months') AS INT) AS Dias_Bim,
  (SELECT COUNT(*) FROM dbDET46 X WHERE X.NUM_DOC = D.NUM_DOC AND strftime('%Y-%m', X.fha65) = strftime('%Y-%m', D.fha65)) AS SecuenciasMes,
  (SELECT COUNT(*) FROM dbDET46 X WHERE X.NUM_DOC = D.NUM_DOC AND strftime('%Y-%m', X.fha65) = strftime('%Y-%m', D.fha65) AND X.fha65 <= D.fha65) AS SecuenciaActual
FROM dbDET46 D INNER JOIN dbENC46 E ON D.NUM_DOC = E.NUM_DOC INNER JOIN dbENC45 P ON D.num49 = P.NUM_DOC;
-- Calculation parameters (CLS_PARAMS02), a row a parameter, by company, branch and fiscal year (company NULL: the system's); 59 (NC590010)
-- lists a company's branches that have them and deletes a branch's.
CREATE TABLE dbPARAMS02 (CLAVE_COMPANIA VARCHAR(10), CLAVE_SUCURSAL VARCHAR(10), EJERCICIO INT, PARAMETRO VARCHAR(50), VALOR VARCHAR(200));
-- Tax brackets (CLS_TABLAS_IMPUESTOS): TABLA 113 monthly income tax, 114 subsidy, 115 employment credit;
-- 113-NN and 115-NN those of the period length NN (the period's Tabla_Ispt). EXCEDENTE in percent.
CREATE TABLE TABLAS_IMPUESTOS (TABLA VARCHAR(10), LIMITE_INFERIOR DECIMAL(18,2), LIMITE_SUPERIOR DECIMAL(18,2), CUOTA_FIJA DECIMAL(18,2), EXCEDENTE DECIMAL(18,4));
-- Affiliation movements (the kardex): A alta, R reingreso, M salary change, B baja, with the salaries they set.
CREATE TABLE dbMOVIMIENTOS (CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, MOV_TIPO VARCHAR(2), SALARIO_DIARIO DECIMAL(18,2), SALARIO_INTEGRADO DECIMAL(18,2), SALARIO_VARIABLE DECIMAL(18,2),
  ID INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), FECHA_IMSS DATETIME, SALARIO_INFONAVIT DECIMAL(18,2), TIPO_SUELDO VARCHAR(10), REG_PAT VARCHAR(20), GEN_IDSE VARCHAR(2));
-- Salaries in force for a worker's pay (CLS_TRABAJADOR.GetVigenciasSueldoDiario): salary, integrated, seventh day, averages.
CREATE TABLE dbVIGENCIAS_SUELDO (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), TIPO_NOMINA VARCHAR(10), SUELDO_D DECIMAL(18,2), SUELDO_I DECIMAL(18,2),
  SEP_DIA DECIMAL(18,2), SD_PROM DECIMAL(18,2), SI_PROM DECIMAL(18,2));
-- The calculated state of a worker in a period (sp_GRL_ActualizaEstadoCalculado_).
CREATE TABLE dbESTADO_CALCULO (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_PERIODO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), ESTADO VARCHAR(2));
-- The copy of a period's results taken after each calculation (sp_PRO_CierrePaso1RespaldosPeriodo_).
CREATE TABLE dbTRABNOMI_RESPALDO (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_PERIODO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10),
  CAP1 DECIMAL(18,4), CAP2 DECIMAL(18,4), CAP3 DECIMAL(18,4), TOTAL DECIMAL(18,2), EXENTO DECIMAL(18,2), SALDO DECIMAL(18,2), USUARIO VARCHAR(10));
-- The summary of a period, a row a concept (sp_CAL_CreaResumenGeneralByPeriodo_).
CREATE TABLE dbRESUMEN_GENERAL (CLAVE_EMPRESA VARCHAR(10), CLAVE_PERIODO VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), TOTAL DECIMAL(18,2), TRABAJADORES INT);
-- A worker's remainder of extras (CLS_CALCULO.AfectaRemanenteExtras).
CREATE TABLE dbREMANENTE_EXTRAS (CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), REMANENTE DECIMAL(18,2));
-- The engine's table loads (MOD_TABLAS).
-- Absences, one row a day: cve146 worker, fha194 day, tipo (F, O, P, R, S absences without pay; C with
-- pay; D rest day; I sick leave, with clasificacion and duracion; V vacations), ANTICIPADA for days
-- paid ahead, PRIMA for the vacation premium paid ahead.
CREATE TABLE dbAUSENTISMOS (ID INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), cve146 VARCHAR(10), fha194 DATETIME, tipo VARCHAR(2), clasificacion VARCHAR(2),
  duracion INT, ANTICIPADA VARCHAR(2) DEFAULT 'NO', PRIMA DECIMAL(18,2));
-- Vacation balances per worker and year of service.
CREATE TABLE dbVACACIONES_SALDOS (CLAVE_TRABAJADOR VARCHAR(10), ANIO INT, PRESTACION INT, DURACION INT, SALDO INT);
-- Overtime per worker, period and day: hours, rest days and holidays worked, fixed extras, extra cuartos (NC380010; CLS_CALCULO.CalculoCuartosExtras).
CREATE TABLE dbHORASEXTRA (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_PERIODO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), FECHA DATETIME, SEMANA INT, HORAS DECIMAL(18,2),
  DESCANSOS DECIMAL(18,2), FESTIVOS DECIMAL(18,2), EXTRA_FIJOS DECIMAL(18,2), CUARTOS_EXTRAS DECIMAL(18,2), ID INTEGER PRIMARY KEY);
-- Loans and other balances discounted each period.
CREATE TABLE dbTRABPRESTAMO (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), CLAVE_CONCEPTO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), IMPORTE DECIMAL(18,2),
  DESCUENTO DECIMAL(18,2), SALDO DECIMAL(18,2), INTERES DECIMAL(18,4));
CREATE TABLE dbTRABPRESTAMO_ABONO (ID INTEGER PRIMARY KEY, ID_PRESTAMO INT, CLAVE_PERIODO VARCHAR(10), ABONO DECIMAL(18,2));
-- Holidays per company, minimum wages by date and zone.
CREATE TABLE dbFESTIVOS (ID INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), DIA INT, MES INT, DESCRIPCION VARCHAR(60));
CREATE TABLE dbSALARIOSMINIMOS (FECHA DATETIME, MINIMO_A DECIMAL(18,2), MINIMO_B DECIMAL(18,2), MINIMO_C DECIMAL(18,2), TOPE DECIMAL(18,2) DEFAULT 0, ZONAF DECIMAL(18,2) DEFAULT 0);

-- Part 005: time clocks (configurations, punches, entry/exit pairs and their captured copies, the
-- selected clock, purged punches, personal messages, contracts, family) and requisitions (new
-- workers, settlements and their concept lines).
CREATE TABLE dbRECONFIG (ID INTEGER PRIMARY KEY, CLAVE_RELOJ VARCHAR(10), clave_empresa VARCHAR(10), desc_reloj VARCHAR(60), mensaje VARCHAR(200), tolerancia_entrada INT, tolerancia_retardo INT, ret_para_falta INT, tiempo_entre_chk INT, CLAVE_AUSENTISMO VARCHAR(10), CLAVE_RETARDOS VARCHAR(10), CLAVE_HRS_EXTRA VARCHAR(10), CLAVE_PRIMA_DOM VARCHAR(10), CLAVE_DIAS_FEST VARCHAR(10), CLAVE_OMISION VARCHAR(10), ID_LECTOR INT, ip VARCHAR(20), puerto VARCHAR(10), msj_personal INT, msj_vencimiento INT, msj_cumpleanios INT, msj_aniversario INT, msj_festividades INT, dias_anticipa INT, HORAS_CORTEDIA INT, driver_lector INT, mostrar_registros INT, modelo_lector INT, tomar_fecha INT, enter_automatico INT, DIGITOS_CLAVE INT, HABILITAR_CONEC BIT, PC_RELOJ VARCHAR(60), PC_IP VARCHAR(20), NOMBRE_SQL VARCHAR(60), USUARIO_SQL VARCHAR(60), PASS_SQL VARCHAR(60), BASE_DATOS VARCHAR(60), reloj_activado VARCHAR(2), nombre_pc VARCHAR(60), ORIGEN_SALIDA INT, VERIFICA_CONEXION VARCHAR(2), VERIFICA_TIEMPO VARCHAR(10), TIEMPO_MENSAJES INT, MENSAJE_SALIDA VARCHAR(200), ORIGEN_OPERACION INT, TRANSFER_AUTO VARCHAR(2), TRANSFER_HORAS INT, HORARIO_NOCTURNO DATETIME);
CREATE TABLE dbTBCHECA (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, fecha_origen DATETIME, hora VARCHAR(10), tipo INT, descripcion VARCHAR(100), CLAVE_RELOJ VARCHAR(10), CLAVE_TURNO VARCHAR(10), CLAVE_TURNO_ORIGEN VARCHAR(10), autoriza VARCHAR(20), secuencia INT, clave_empresa VARCHAR(10));
CREATE TABLE dbTBCHECA_CAP (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, fecha_origen DATETIME, hora VARCHAR(10), tipo INT, descripcion VARCHAR(100), CLAVE_RELOJ VARCHAR(10), CLAVE_TURNO VARCHAR(10), CLAVE_TURNO_ORIGEN VARCHAR(10), autoriza VARCHAR(20), secuencia INT, clave_empresa VARCHAR(10), TRANSFER_REGISTRO VARCHAR(2));
CREATE TABLE dbTBCHECADAS (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, fecha_entrada DATETIME, hora_entrada VARCHAR(10), fecha_salida DATETIME, hora_salida VARCHAR(10), secuencia INT);
CREATE TABLE dbTBCHECADAS_CAP (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, fecha_entrada DATETIME, hora_entrada VARCHAR(10), fecha_salida DATETIME, hora_salida VARCHAR(10), secuencia INT, TRANSFER_REGISTRO VARCHAR(2));
CREATE TABLE dtRELOJSEL (CLAVE VARCHAR(10));
CREATE TABLE dbTRAMENSA (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), fecha_inicial DATETIME, fecha_final DATETIME, mensaje VARCHAR(200), estatus INT);
CREATE TABLE dbTRAHISCO (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), fecha_inicial DATETIME, fecha_final DATETIME, tipo_contrato VARCHAR(20));
CREATE TABLE dbTRABFAMI (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), nombre VARCHAR(60), parentesco VARCHAR(20), finado VARCHAR(2));
CREATE TABLE dbREQTRABAJADOR (ID INTEGER PRIMARY KEY, activo BIT, cve_Trabajador VARCHAR(10), cve_Empresa VARCHAR(10), cve_Sucursal VARCHAR(10), cve_Departamento VARCHAR(10), cve_Puesto VARCHAR(10), tipo_Contrato VARCHAR(20), fecha_Ingerso DATETIME, tipo_Empleado VARCHAR(20), contrato_Por VARCHAR(20), fecha_Vencimiento DATETIME, sustituye_A VARCHAR(60), apellido_Paterno VARCHAR(40), apellido_Materno VARCHAR(40), Nombres VARCHAR(40), Fecha_Nacimiento DATETIME, lugar_Nacimiento VARCHAR(60), edad INT, estado_Civil VARCHAR(20), sexo VARCHAR(10), nivel_Maximo_Estudios VARCHAR(40), documento_Probatorio VARCHAR(40), año_Emisión INT, institución_Educativa VARCHAR(60), nombre_Carrera VARCHAR(60), IMSS VARCHAR(20), UMFF VARCHAR(10), RFC_y_Homoclave VARCHAR(13), credito_Infonavit BIT, numero_Credito_Infonavit BIGINT, credito_FONACOT BIT, numero_Credito_FONACOT BIGINT, calle VARCHAR(60), numero_Exterior VARCHAR(10), numero_interior VARCHAR(10), colonia VARCHAR(60), municipio VARCHAR(60), estado VARCHAR(60), codigo_Postal VARCHAR(10), telefono VARCHAR(30), cuenta_Banco VARCHAR(30), eMail VARCHAR(60), CURP VARCHAR(18), nombre_Madre VARCHAR(60), nombre_Padre VARCHAR(60), avisar_A VARCHAR(60), nombre_Conyugue VARCHAR(60), nombre_Hijos_1 VARCHAR(60), nombre_Hijos_2 VARCHAR(60), nombre_Hijos_3 VARCHAR(60), nombre_Hijos_4 VARCHAR(60), fecha_Nacimiento_1 DATETIME, fecha_Nacimiento_2 DATETIME, fecha_Nacimiento_3 DATETIME, fecha_Nacimiento_4 DATETIME, sueldo_Mensual NUMERIC(18,2), salario_Diario NUMERIC(18,2), salario_Diario_Integrado NUMERIC(18,2));
CREATE TABLE dbREQFINIQUITOS (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), NOMBRE VARCHAR(120), RFC VARCHAR(13), CLAVE_COMPANIA VARCHAR(10), CLAVE_SUCURSAL VARCHAR(10), CLAVE_CENTRO VARCHAR(10), CLAVE_DEPTO VARCHAR(10), CLAVE_PUESTO VARCHAR(10), TIPO_FACTOR VARCHAR(10), FACTOR_INTEGRACION NUMERIC(18,4), SALARIO_DIARIO NUMERIC(18,2), SALARIO_INTEGRADO NUMERIC(18,2), PERCEPCION_MES NUMERIC(18,2), ISPT_MES NUMERIC(18,2), FECHA_INGRESO DATETIME, FECHA_BAJA DATETIME, FECHA_APLICACION DATETIME, CLAVE_FINIQUITO VARCHAR(10), CLAVE_CAUSA VARCHAR(10), CHEQUE NUMERIC(18,2), CONSIDERA_NOMINA BIT, ACTIVO BIT, LIQUIDA_SALDOS VARCHAR(2), CALCULADO VARCHAR(2), HISTORIAL_VIG VARCHAR(2), OPERACION VARCHAR(20), MODO VARCHAR(20), SUELDO_VAR NUMERIC(18,2));
CREATE TABLE dbREQRESFINIQUITO (ID INTEGER PRIMARY KEY, ID_FINIQUITO INT, CLAVE_CONCEPTO VARCHAR(10), CAP1 NUMERIC(18,2), CAP2 NUMERIC(18,2), CAP3 NUMERIC(18,2), TOTAL NUMERIC(18,2), EXENTO NUMERIC(18,2), CAPTURADO BIT, ID_PRESTAMO INT);
CREATE TABLE CHECADAS_HC (ID INT, CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, fecha_origen DATETIME, hora VARCHAR(10), tipo INT, descripcion VARCHAR(100), CLAVE_RELOJ VARCHAR(10), CLAVE_TURNO VARCHAR(10), CLAVE_TURNO_ORIGEN VARCHAR(10), autoriza VARCHAR(20), secuencia INT, clave_empresa VARCHAR(10));
-- 010 CAPTURAS_INVERT.
-- The user log (bitácora): what each user did, when and from which program and machine.
CREATE TABLE BITACORA_USUARIOS (ID INTEGER PRIMARY KEY, FECHA DATETIME, HORA VARCHAR(8), USUARIO VARCHAR(20), EJECUTA VARCHAR(500), DESCRIPCION VARCHAR(2000), NOMBRE_PC VARCHAR(60));
-- The system's settings by name (ES_INVERT: SI lets the capture screens choose the operation).
CREATE TABLE dbSISTEMA (PARAMETRO VARCHAR(50) PRIMARY KEY, VALOR VARCHAR(200));
-- The payroll's general parameters (NC270010), one row, ID 1: amounts and percentages, counts of days, SI/NO flags.
CREATE TABLE dbPARAMS01 (ID INT PRIMARY KEY, ajuste_neto DECIMAL(18,2) DEFAULT 0, pago_vales INT DEFAULT 0, vales_efectivo BIT DEFAULT 0,
  vales_finiquito INT DEFAULT 0, vales_confianza DECIMAL(18,2) DEFAULT 0, pvales_confianza DECIMAL(18,2) DEFAULT 0,
  vales_sindicalizado DECIMAL(18,2) DEFAULT 0, pvales_sindicalizado DECIMAL(18,2) DEFAULT 0, descuenta_comendor BIT DEFAULT 0, n2pns BIT DEFAULT 0,
  pago_fondo INT DEFAULT 0, pfondo_confianza DECIMAL(18,2) DEFAULT 0, pfondo_sindicalizado DECIMAL(18,2) DEFAULT 0, fondo_finiquito BIT DEFAULT 0,
  cuota_sindical DECIMAL(18,2) DEFAULT 0, pcuota_sindical DECIMAL(18,2) DEFAULT 0, prima_dominical DECIMAL(18,2) DEFAULT 0,
  premio_puntualidad DECIMAL(18,2) DEFAULT 0, premio_asistencia DECIMAL(18,2) DEFAULT 0, faltas_premio INT DEFAULT 0, exento_festivo BIT DEFAULT 0,
  ajuste_mensual BIT DEFAULT 0, cas_finmes BIT DEFAULT 0, ajuste_anual BIT DEFAULT 0, ajuste_ispt_aguin BIT DEFAULT 0, dias_acum_ispt INT DEFAULT 0,
  tipo_faltas_ano INT DEFAULT 0, incapac_aguin BIT DEFAULT 0, desglosar_imss BIT DEFAULT 0, recorrer_faltas1 INT DEFAULT 0,
  recorrer_faltas2 INT DEFAULT 0, recorrer_faltas3 INT DEFAULT 0, recorrer_faltas4 INT DEFAULT 0, desc_7_conf BIT DEFAULT 0, desc_7_sind BIT DEFAULT 0,
  pago_confianza BIT DEFAULT 0, pago_vac BIT DEFAULT 0, vac_cheque BIT DEFAULT 0, pago_prima_vac BIT DEFAULT 0, pago_bajas BIT DEFAULT 0,
  pago_reingresos BIT DEFAULT 0, imp_renuncia BIT DEFAULT 0, imp_cartafondo BIT DEFAULT 0, ret_imss_minimos BIT DEFAULT 0,
  prom_comisiones BIT DEFAULT 0, aguinaldo_anual BIT DEFAULT 0, pago_vcac_periodo BIT DEFAULT 0, bisiesto BIT DEFAULT 0);
-- The help videos of the screens, by program, screen and sequence.
CREATE TABLE dbVIDEOS (APLICACION VARCHAR(60), PANTALLA VARCHAR(20), SECUENCIA INT, URL VARCHAR(300));
-- The workers being edited, by company, user and operation (released by ExitTrabajadorenLinea).
CREATE TABLE dbTRABENLINEA (CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), LOGIN VARCHAR(20), OPERACION VARCHAR(20));
-- The worker's notes (CTRL_NOTAS), alimony orders (CTRL_PENSIONES: TIPO 0 none, 1 percentage, 2 fixed
-- amount; TRATAMIENTO 0 before taxes, 1 after) and history of departments, positions and branches
-- (TIPO_HIST D, P or S; TIPO_CAMBIO holds an R when a rehire made the change).
CREATE TABLE dbNOTAS (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), FECHA DATETIME, NOTA VARCHAR(2000), NIVEL VARCHAR(20));
CREATE TABLE dbPENSIONES (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), OFICIO VARCHAR(30), F_OTORGAMIENTO DATETIME, F_INICIO DATETIME, TIPO INT, TRATAMIENTO INT,
  VALOR DECIMAL(18,4), BENEFICIARIO VARCHAR(120));
CREATE TABLE dbHISTORIAL_DPS (ID INTEGER PRIMARY KEY, TIPO_HIST VARCHAR(1), CLAVE_TRABAJADOR VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), FECHA_CAMBIO DATETIME,
  CLAVE VARCHAR(10), TIPO_CAMBIO VARCHAR(10), MOTIVO_CAMBIO VARCHAR(10), USUARIO VARCHAR(20));
-- The terminations (CTRL_BAJAS: reason and classification) and the properties of a user's profile (requisition workers).
CREATE TABLE dbBAJAS (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), FECHA_BAJA DATETIME, FECHA_IMSS DATETIME, MOTIVO VARCHAR(10), CLASIFICACION VARCHAR(10));
CREATE TABLE dbPERFILES_USUARIO (CLAVE_USUARIO VARCHAR(20), CLAVE_PERFIL VARCHAR(10), REQ_ACCESO VARCHAR(2), REQ_MODIFICAR VARCHAR(2));
-- The receipt layouts of a company's payroll type (NC520012), PREFERENCIA SI over the general ones (dbRECIBOS_CONFIG).
CREATE TABLE dbRECIBOS_TIPONOMINA (CLAVE_EMPRESA VARCHAR(10), TIPO_NOMINA VARCHAR(10), RECIBO_ORIGINAL VARCHAR(260), RECIBO_COPIA VARCHAR(260),
  RECIBOPEN_ORIGINAL VARCHAR(260), RECIBOPEN_COPIA VARCHAR(260), PREFERENCIA VARCHAR(2));
-- Groups of positions per company.
CREATE TABLE dbGRUPOSPUESTOS (id INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), CLAVE_GRUPO VARCHAR(10), DESCRIPCION VARCHAR(100));
CREATE TABLE dbGRUPOSPUESTOSDET (ID INTEGER PRIMARY KEY, ID_GRUPO INT, CLAVE_DEPTO VARCHAR(10), CLAVE_PUESTO VARCHAR(10));
-- The satellites (installations) of each product: R recibos, A auditoría, G resguardo.
CREATE TABLE dbCONFIG_SATELITES (ID INTEGER PRIMARY KEY, PRODUCTO VARCHAR(20), REFERENCIA VARCHAR(100), DB_SQLSERVER VARCHAR(100), USR_LOGIN VARCHAR(60),
  USR_PASSWORD VARCHAR(60), DB_SISTEMA VARCHAR(60), DB_ESTUDER VARCHAR(60), DB_PASSWORD VARCHAR(60));
-- The screens the company locks against capture (BLOQUEO SI).
CREATE TABLE dbBLOQUEOPANTALLA (CLAVE_EMPRESA VARCHAR(10), CLAVE_PANTALLA VARCHAR(20), BLOQUEO VARCHAR(2));
-- The IMSS causes of a leave.
CREATE TABLE dtCAUSAIMSS (CLAVE VARCHAR(10), DESCRIPCION VARCHAR(100));
-- The capture catalogs (CLS_GENERAL.GetCat…): documents of the two kinds (DF, DV), profiles, absence types, termination types
-- (with their IMSS cause) and their classifications, banks, materials on loan, federal entities with their payroll tax, schooling levels and grades,
-- trusts, UMA values by date, department categories.
CREATE TABLE dbDOCUMENTOSVARIOS (TIPO VARCHAR(2), clave VARCHAR(10), descripcion VARCHAR(100));
CREATE TABLE dbPERFILES (id INTEGER PRIMARY KEY, clave VARCHAR(10), descripcion VARCHAR(100));
CREATE TABLE dbTIPOSAUSENTISMO (CLAVE_COMPANIA VARCHAR(10), clave VARCHAR(10), descripcion VARCHAR(100), goce VARCHAR(2), modificasup VARCHAR(2),
  rubroest INT DEFAULT 0, APLICA_VARIABLE VARCHAR(2), APLICA_PTU VARCHAR(2));
CREATE TABLE dbENC10 (CLAVE_COMPANIA VARCHAR(10), clave VARCHAR(10), descripcion VARCHAR(100), CAUSA_IMSS VARCHAR(10),
  cve23 VARCHAR(10) AS (clave), cve_empresa VARCHAR(10) AS (CLAVE_COMPANIA));
CREATE TABLE dbENC84 (CLAVE_COMPANIA VARCHAR(10), CLAVE_TIPO VARCHAR(10), clave VARCHAR(10), descripcion VARCHAR(100),
  cve351 VARCHAR(10) AS (CLAVE_TIPO), cve133 VARCHAR(10) AS (clave), cve_empresa VARCHAR(10) AS (CLAVE_COMPANIA));
CREATE TABLE dbCAT_BANCOS (id INTEGER PRIMARY KEY, clave VARCHAR(10), nombre VARCHAR(100), clave_banco VARCHAR(10), clave_gestora VARCHAR(10),
  clave_prod_nomina VARCHAR(10), clave_prod_vales VARCHAR(10), clave_sucursal VARCHAR(10), cuenta_cargo VARCHAR(30), numero_cliente VARCHAR(30),
  numero_contrato VARCHAR(30), sucursal_kit VARCHAR(10), CLAVE_SAT VARCHAR(10));
CREATE TABLE dbMATERIALES (id INTEGER PRIMARY KEY, CLAVE_COMPANIA VARCHAR(10), clave VARCHAR(10), nombre VARCHAR(100), costo DECIMAL(18,2), clave_empresa VARCHAR(10) AS (CLAVE_COMPANIA));
CREATE TABLE dbENC194 (clave VARCHAR(10), descripcion VARCHAR(100), abreviacion VARCHAR(10), porcentaje DECIMAL(18,4), cve269 VARCHAR(10) AS (clave));
CREATE TABLE dbCATFIDEICOMISOS (CLAVE_COMPANIA VARCHAR(10), CLAVE VARCHAR(10), DESCRIPCION VARCHAR(100), CLAVE_EMPRESA VARCHAR(10) AS (CLAVE_COMPANIA));
CREATE TABLE dbCATUMA (ID INTEGER PRIMARY KEY, FECHA DATETIME, IMPORTE_DIARIO DECIMAL(18,2), IMPORTE_MENSUAL DECIMAL(18,2), IMPORTE_ANUAL DECIMAL(18,2));
CREATE TABLE dbCATCATEGORIADEP (CLAVE_CAT VARCHAR(10), DESCRIPCION VARCHAR(100));
-- The company's contract types; the SAT's contract types and the STPS occupations (fixed catalogs that 011 also creates).
CREATE TABLE dbTIPOSCONTRATOS (CLAVE_COMPANIA VARCHAR(10), CLAVE VARCHAR(10), DESCRIPCION VARCHAR(100), ruta VARCHAR(260), categoria INT, USUARIO VARCHAR(20),
  TESTIGO1 VARCHAR(100), DIRECCION1 VARCHAR(200), TESTIGO2 VARCHAR(100), DIRECCION2 VARCHAR(200), INFORMACION INT, CONTRATO_SAT VARCHAR(10),
  IMP_DEFAULT VARCHAR(100), IMP_RUTA VARCHAR(260), APLICA INT);
CREATE TABLE IF NOT EXISTS dbTIPOSCONTRATOSSAT (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
CREATE TABLE IF NOT EXISTS dbSTPSOcupaciones (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
-- Cost centers per company: cve1 key, txt1 name, cve2 account (NC600011).
-- (CVE_FIDEICOMISO: the cost center's trust, which NC790010 looks up before deleting one.)
CREATE TABLE dbENC1 (NUM_DOC INT PRIMARY KEY, cve1 VARCHAR(10), txt1 VARCHAR(100), CLAVE_EMPRESA VARCHAR(10), CVE_FIDEICOMISO VARCHAR(10), cve2 VARCHAR(30));
-- What an expiry procedure (sp_RH_GetDatosVence…) prepares for its report (NR30001x_R), by TIPO.
CREATE TABLE RH_VENCIMIENTOS (TIPO VARCHAR(20), CLAVE_TRABAJADOR VARCHAR(10), NOMBRE VARCHAR(160), DOCUMENTO VARCHAR(20), FECHA_INICIAL DATETIME, FECHA_VENCE DATETIME);
-- What the catalog review (CLS_CATALOGOS.ValidaIntegridadCatalogos) found wrong, by sheet row.
CREATE TABLE IMPORTAR_ERRORES (LINEA INT, ERROR VARCHAR(500));
-- InvertNomina (007): the staging books of a payroll import, filled by CLS_StructureBook_BAL, and the
-- imported tables (_INV) that usp_RPT_IMPORTNOMINAMAX / SP_PROCESSMIGRATE move them to. NUM_DOC is the book's key.
CREATE TABLE ReciboNomina (NUM_DOC INTEGER PRIMARY KEY, Version TEXT, Serie TEXT, Folio TEXT, Fecha TEXT, UUID TEXT, SATSello TEXT, NoCertificado TEXT, FechaTimbrado TEXT, Subtotal NUMERIC, Descuento NUMERIC, Total NUMERIC, Moneda TEXT, TipodeCambio NUMERIC, TipoComprobante TEXT, MetodoPago TEXT, LugarExpedicion TEXT, TipoRelacion TEXT, CfdiRelacionadoUUID TEXT, EmisorRFC TEXT, EmisorRazonSocial TEXT, RegimenFiscal TEXT, ReceptorRFC TEXT, Nombre TEXT, SNombre TEXT, ApellidoP TEXT, ApellidoM TEXT, UsoCFDI TEXT, ClaveProdServ TEXT, Cantidad NUMERIC, ClaveUnidad TEXT, Descripcion TEXT, ValorUnitario NUMERIC, Importe NUMERIC, Cancelado INTEGER, FechaCancelacion TEXT, ClaveEntFed TEXT);
CREATE TABLE ReciboNomina_INV (NUM_DOC INTEGER PRIMARY KEY, Version TEXT, Serie TEXT, Folio TEXT, Fecha TEXT, UUID TEXT, SATSello TEXT, NoCertificado TEXT, FechaTimbrado TEXT, Subtotal NUMERIC, Descuento NUMERIC, Total NUMERIC, Moneda TEXT, TipodeCambio NUMERIC, TipoComprobante TEXT, MetodoPago TEXT, LugarExpedicion TEXT, TipoRelacion TEXT, CfdiRelacionadoUUID TEXT, EmisorRFC TEXT, EmisorRazonSocial TEXT, RegimenFiscal TEXT, ReceptorRFC TEXT, Nombre TEXT, SNombre TEXT, ApellidoP TEXT, ApellidoM TEXT, UsoCFDI TEXT, ClaveProdServ TEXT, Cantidad NUMERIC, ClaveUnidad TEXT, Descripcion TEXT, ValorUnitario NUMERIC, Importe NUMERIC, Cancelado INTEGER, FechaCancelacion TEXT, ClaveEntFed TEXT);
CREATE TABLE ComplementoNomina (NUM_DOC INTEGER PRIMARY KEY, IdReciboNomina INTEGER, Version TEXT, TipoNomina TEXT, FechaPago TEXT, FechaInicialPago TEXT, FechaFinalPago TEXT, NumDiasPagados NUMERIC, TotalDeducciones NUMERIC, TotalPercepciones NUMERIC, TotalOtrosPagos NUMERIC, RegistroPatronal TEXT, Curp TEXT, NumSeguridadSocial TEXT, FechaInicioRelLaboral TEXT, Antiguedad TEXT, TipoContrato TEXT, Sindicalizado TEXT, TipoJornada TEXT, TipoRegimen TEXT, NumEmpleado TEXT, Departamento TEXT, Puesto TEXT, RiesgoPuesto TEXT, SalarioBaseCotApor NUMERIC, SalarioDiarioIntegrado NUMERIC, PeriodicidadPago TEXT, ClaveEntFed TEXT, Banco TEXT, CuentaBancaria TEXT);
CREATE TABLE ComplementoNomina_INV (NUM_DOC INTEGER PRIMARY KEY, IdReciboNomina INTEGER, Version TEXT, TipoNomina TEXT, FechaPago TEXT, FechaInicialPago TEXT, FechaFinalPago TEXT, NumDiasPagados NUMERIC, TotalDeducciones NUMERIC, TotalPercepciones NUMERIC, TotalOtrosPagos NUMERIC, RegistroPatronal TEXT, Curp TEXT, NumSeguridadSocial TEXT, FechaInicioRelLaboral TEXT, Antiguedad TEXT, TipoContrato TEXT, Sindicalizado TEXT, TipoJornada TEXT, TipoRegimen TEXT, NumEmpleado TEXT, Departamento TEXT, Puesto TEXT, RiesgoPuesto TEXT, SalarioBaseCotApor NUMERIC, SalarioDiarioIntegrado NUMERIC, PeriodicidadPago TEXT, ClaveEntFed TEXT, Banco TEXT, CuentaBancaria TEXT);
CREATE TABLE DeduccionesNomina (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TotalImpuestosRetenidos NUMERIC, TotalOtrasDeducciones NUMERIC, TipoDeduccion TEXT, Clave TEXT, Concepto TEXT, Importe NUMERIC);
CREATE TABLE DeduccionesNomina_INV (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TotalImpuestosRetenidos NUMERIC, TotalOtrasDeducciones NUMERIC, TipoDeduccion TEXT, Clave TEXT, Concepto TEXT, Importe NUMERIC);
CREATE TABLE PercepcionesNomina (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TotalSueldos NUMERIC, TotalGravado NUMERIC, TotalExento NUMERIC, TipoPercepcion TEXT, Clave TEXT, Concepto TEXT, ImporteGravado NUMERIC, ImporteExento NUMERIC);
CREATE TABLE PercepcionesNomina_INV (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TotalSueldos NUMERIC, TotalGravado NUMERIC, TotalExento NUMERIC, TipoPercepcion TEXT, Clave TEXT, Concepto TEXT, ImporteGravado NUMERIC, ImporteExento NUMERIC);
CREATE TABLE OtrosPagosNomina (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TipoOtroPago TEXT, Clave TEXT, Concepto TEXT, Importe NUMERIC, SubsidioCausado NUMERIC);
CREATE TABLE OtrosPagosNomina_INV (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TipoOtroPago TEXT, Clave TEXT, Concepto TEXT, Importe NUMERIC, SubsidioCausado NUMERIC);
CREATE TABLE IncapacidadesNomina (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TipoIncapacidad TEXT, DiasIncapacidad NUMERIC, ImporteMonetario NUMERIC);
CREATE TABLE IncapacidadesNomina_INV (NUM_DOC INTEGER PRIMARY KEY, IdComplementoNomina INTEGER, TipoIncapacidad TEXT, DiasIncapacidad NUMERIC, ImporteMonetario NUMERIC);
CREATE TABLE NominaXml (NUM_DOC INTEGER PRIMARY KEY, IdReciboNomina INTEGER, EmisorRFC TEXT, UUID TEXT, XmlSat TEXT, Cancelado INTEGER);
CREATE TABLE NominaXml_INV (NUM_DOC INTEGER PRIMARY KEY, IdReciboNomina INTEGER, EmisorRFC TEXT, UUID TEXT, XmlSat TEXT, Cancelado INTEGER);
CREATE TABLE dbLogsErrorNomina (NUM_DOC INTEGER PRIMARY KEY, Fecha TEXT, UsuarioError TEXT, NombreArchivo TEXT, Causa TEXT);
CREATE TABLE dbLogsErrorNomina_INV (NUM_DOC INTEGER PRIMARY KEY, Fecha TEXT, UsuarioError TEXT, NombreArchivo TEXT, Causa TEXT);

-- InvertNomina settings (CLS_InvertConfig_BAL), the import log, yearly totals and the SAT viewer concepts.
CREATE TABLE dbINVERTCONFIG (IdProject INTEGER, Origin TEXT, TypeImport TEXT, InputPath TEXT, OutputPath TEXT, MoveFile INTEGER, ProcessAutomatic INTEGER, ProcessYear INTEGER, ProcessMonth INTEGER, ClavesAT INTEGER);
CREATE TABLE BitacoraImportacion (NUM_DOC INTEGER PRIMARY KEY, OrigenDato TEXT, IdProyecto INTEGER, anio INTEGER, Meses INTEGER, TipoImportacion TEXT, TotalTrabajadores INTEGER, TotalComprobantes INTEGER, Estatus TEXT, Fecha TEXT,
  UsuarioLogin TEXT, Proceso TEXT, Progreso NUMERIC, DiasImportacion INTEGER);
CREATE TABLE TrabAcumuladosNomina (NUM_DOC INTEGER PRIMARY KEY, EMPRESA TEXT, ANIO INTEGER, CLAVE_TRABAJADOR TEXT, RFC_TRABAJADOR TEXT, CLAVE_CONCEPTO TEXT, CLAVE_SAT TEXT, TIPO TEXT, ENERO NUMERIC, FEBRERO NUMERIC, MARZO NUMERIC, ABRIL NUMERIC, MAYO NUMERIC, JUNIO NUMERIC, JULIO NUMERIC, AGOSTO NUMERIC, SEPTIEMBRE NUMERIC, OCTUBRE NUMERIC, NOVIEMBRE NUMERIC, DICIEMBRE NUMERIC);
CREATE TABLE AcumuladosNomina (NUM_DOC INTEGER PRIMARY KEY, EMPRESA TEXT, ANIO INTEGER, MES INTEGER, CLAVE_TRABAJADOR TEXT, RFC_TRABAJADOR TEXT, CLAVE_CONCEPTO TEXT, CLAVE_SAT TEXT, TIPO TEXT, IMPORTE NUMERIC);
CREATE TABLE ConceptosVisorSat (NUM_DOC INTEGER PRIMARY KEY, Clave TEXT, Descripcion TEXT, Tipo TEXT, RFC TEXT, Periodo INTEGER);
-- The SAT payroll viewer (CLS_VisorSatNomina_DAL): each concept's (Clave, under its Dependencia) total and monthly amounts of a
-- company (RFC) and year (Periodo), the payroll's and the SAT's, these by load (Bitacora; an earlier load's NUM_DOC is negative).
CREATE TABLE DetalleVisorNomina (NUM_DOC INTEGER PRIMARY KEY, RFC TEXT, Periodo INTEGER, Clave INTEGER, Dependencia TEXT, Concepto TEXT, Total NUMERIC, Enero NUMERIC, Febrero NUMERIC, Marzo NUMERIC, Abril NUMERIC, Mayo NUMERIC, Junio NUMERIC, Julio NUMERIC, Agosto NUMERIC, Septiembre NUMERIC, Octubre NUMERIC, Noviembre NUMERIC, Diciembre NUMERIC);
CREATE TABLE DetalleVisorSATNomina (NUM_DOC INTEGER PRIMARY KEY, Bitacora INTEGER, RFC TEXT, Periodo INTEGER, Clave INTEGER, Concepto TEXT, Total NUMERIC, Enero NUMERIC, Febrero NUMERIC, Marzo NUMERIC, Abril NUMERIC, Mayo NUMERIC, Junio NUMERIC, Julio NUMERIC, Agosto NUMERIC, Septiembre NUMERIC, Octubre NUMERIC, Noviembre NUMERIC, Diciembre NUMERIC);
-- The SAT viewer's rules (ReglasConceptosVisor_BAL: the SAT codes of each rule, CONDICION, by year) and the SAT
-- perception (P) and deduction (D) codes with their descriptions.
CREATE TABLE ReglasConceptosVisor (CLAVE INTEGER, CONDICION TEXT, Periodo INTEGER, TipoRegimen TEXT, PADRE INTEGER, Concepto TEXT);
CREATE TABLE dbPERCDEDUSAT (CLAVE TEXT, TIPO TEXT, DESCRIPCION TEXT);
-- The master ledgers of stamped receipts (the books gmaestraSAT, AUDITANET origin, and gmaestra, GUARDATA) and the payroll groups catalog (CLS_GrupoBAL).
CREATE TABLE GMAESTRASAT (NUM_DOC INTEGER PRIMARY KEY, UUIDSAT TEXT, XMLSAT TEXT, ORIGENSAT TEXT, FECHAPAGOSAT TEXT, VERSIONSAT TEXT, CANCELADOSAT INTEGER, FECHACANCELACIONSAT TEXT, CLAVEENTFEDSAT TEXT);
CREATE TABLE GMAESTRA (NUM_DOC INTEGER PRIMARY KEY, UUID TEXT, UUIDSAT TEXT, XML TEXT, ORIGEN TEXT, FECHAPAGO TEXT, VERSION TEXT, CANCELADO INTEGER, FECHACANCELACION TEXT, CLAVEENTFED TEXT);
CREATE TABLE dbCAT_GRUPOS (id INTEGER PRIMARY KEY, Clave TEXT, Nombre TEXT, Usuario TEXT, Fecha TEXT);

-- The menus and the questions of the saved reports (Framework: CLS_MENU, CLS_ReportBAL).
CREATE TABLE dbMENU (Id INTEGER PRIMARY KEY, Code TEXT, ParentId INTEGER, Name TEXT, Description TEXT, OptionType TEXT, Command TEXT, Arguments TEXT, BookId INTEGER, Image BLOB, Url TEXT, ProgramCode TEXT);
CREATE TABLE dbREPORTQUESTIONS (ReportId INTEGER, FilterName TEXT, FilterPrompt TEXT, FieldType TEXT, CompareOperator TEXT, Obligatorio INTEGER, HelpId INTEGER);

-- Part 003, the payroll reports: the receipts' signatures by company and format (NR720010), the SAT's banks.
CREATE TABLE dbFIRMAS (CLAVE_EMPRESA VARCHAR(10), OPERACION INT, TITULO1 TEXT, TITULO2 TEXT, TITULO3 TEXT, TITULO4 TEXT, RAYA1 TEXT, RAYA2 TEXT, RAYA3 TEXT, RAYA4 TEXT,
  SUBTITULO1A TEXT, SUBTITULO2A TEXT, SUBTITULO3A TEXT, SUBTITULO4A TEXT, SUBTITULO1B TEXT, SUBTITULO2B TEXT, SUBTITULO3B TEXT, SUBTITULO4B TEXT);
CREATE TABLE dbCAT_BANCOS_SAT (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
-- The receipt formats: cve40 key, txt29 name, txt30 the report file, INFORMACION what it shows (0 N, 1 P, 2 S).
-- (NC540010's delete names the company CLAVE_COMPANIA.)
CREATE TABLE dbENC23 (NUM_DOC INT PRIMARY KEY, cve40 VARCHAR(10), txt29 VARCHAR(100), txt30 VARCHAR(260), INFORMACION VARCHAR(2), CLAVE_EMPRESA VARCHAR(10), APLICA INT,
  CLAVE_COMPANIA VARCHAR(10) AS (CLAVE_EMPRESA));
-- The divisions of a company, and the ReciboNet project (Projects.sys) that stamps each branch's receipts.
CREATE TABLE dbDIVISIONES (CLAVE VARCHAR(10), DESCRIPCION VARCHAR(100), CUENTA VARCHAR(30), CLAVE_EMPRESA VARCHAR(10));
CREATE TABLE dbRECIBONET_SUCURSAL (CLAVE_EMPRESA VARCHAR(10), CLAVE_SUCURSAL VARCHAR(10), ID_RECIBONET INT);
-- The receipts being printed (sp_rpt_ReciboCreaDatosGeneralesP0_/P1_): the user's chosen workers, then their lines of the period.
-- The receipts' report files, for workers and pensioners (NR850017, NR850016).
CREATE TABLE dbRECIBOS_CONFIG (RECIBO_ORIGINAL VARCHAR(260), RECIBO_COPIA VARCHAR(260), RECIBOPEN_ORIGINAL VARCHAR(260), RECIBOPEN_COPIA VARCHAR(260));
-- The stamped receipts' UUIDs brought from ReciboNet (NR990015): loaded to the temporary relation, then applied.
CREATE TABLE tmpRELACIONUUID (TIPO VARCHAR(2), EMPRESA VARCHAR(10), SUCURSAL VARCHAR(10), TIPONOMINA VARCHAR(10), PERIODO VARCHAR(10), EMPLEADO VARCHAR(10),
  UUID VARCHAR(40), SUBTOTAL DECIMAL(18,2), FECHA DATETIME, FECHATIMBRADO DATETIME, FECHACANCELADO DATETIME);
CREATE TABLE dbRELACIONUUID (TIPO VARCHAR(2), EMPRESA VARCHAR(10), SUCURSAL VARCHAR(10), TIPONOMINA VARCHAR(10), PERIODO VARCHAR(10), EMPLEADO VARCHAR(10),
  UUID VARCHAR(40), SUBTOTAL DECIMAL(18,2), FECHA DATETIME, FECHATIMBRADO DATETIME, FECHACANCELADO DATETIME);
-- The workers' mail accounts, where their receipts are sent.
CREATE TABLE dbTRABCORREO (CLAVE_TRABAJADOR VARCHAR(10), CORREO_ELECTRONICO VARCHAR(100));
CREATE TABLE rptRECIBO_TRABAJADORES (USUARIO VARCHAR(20), CLAVE_TRABAJADOR VARCHAR(10));
CREATE TABLE rptRECIBO_DATOS (USUARIO VARCHAR(20), AGRUPACION VARCHAR(100), CLAVE_EMPRESA VARCHAR(10), CLAVE_PERIODO VARCHAR(10), FECHA_PAGO DATETIME, LEYENDA VARCHAR(60),
  CLAVE_TRABAJADOR VARCHAR(10), NOMBRE VARCHAR(160), TIPO VARCHAR(2), CLAVE_CONCEPTO VARCHAR(10), DESCRIPCION VARCHAR(100), TOTAL DECIMAL(18,2));
-- The proration of a worker's wage (company and branch of origin) to other companies and branches (NC800010).
CREATE TABLE dbCONFIG_PRORRATEO (ID INTEGER PRIMARY KEY, CLAVE_EMPRESA_ORI VARCHAR(10), CLAVE_SUCURSAL_ORI VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10),
  CLAVE_EMPRESA VARCHAR(10), CLAVE_SUCURSAL VARCHAR(10), PORC_PRORRATEO DECIMAL(18,4));
-- The settlements being edited (Id of the settlement), by worker, user and operation.
CREATE TABLE dbFINIENLINEA (ID INT, CLAVE_TRABAJADOR VARCHAR(10), LOGIN VARCHAR(20), OPERACION VARCHAR(20));
-- The documents of the worker's hiring requisites (NUM_CAMPO), the file and its path (NC770010).
CREATE TABLE dbTRABDOCREQUISITOS (CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), NUM_CAMPO INT, IMAGEN IMAGE, RUTA VARCHAR(260));
-- The postal codes with their federal entity (abreviacion of dbENC194) and municipality (NC810010).
CREATE TABLE dbCPMUNICIPIOS (codigo_postal VARCHAR(5), abreviacion VARCHAR(10), desmun VARCHAR(100));
-- Settlements (CLS_FINIQUITO): a worker's termination with the data it was calculated on; CALCULADO SI once calculated,
-- CERRADO SI once closed (its totals then accumulated). dbFINIQUITOSDET: its concept lines.
CREATE TABLE dbFINIQUITOS (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), NOMBRE VARCHAR(120), RFC VARCHAR(15), CLAVE_COMPANIA VARCHAR(10), CLAVE_SUCURSAL VARCHAR(10),
  CLAVE_CENTRO VARCHAR(10), CLAVE_DEPTO VARCHAR(10), CLAVE_PUESTO VARCHAR(10), TIPO_FACTOR VARCHAR(10), FACTOR_INTEGRACION DECIMAL(18,4), SALARIO_DIARIO DECIMAL(18,2),
  SALARIO_INTEGRADO DECIMAL(18,2), PERCEPCION_MES DECIMAL(18,2), ISPT_MES DECIMAL(18,2), FECHA_INGRESO DATETIME, FECHA_BAJA DATETIME, CLAVE_FINIQUITO VARCHAR(10),
  CLAVE_CAUSA VARCHAR(10), CONSIDERA_NOMINA BIT, FECHA_APLICACION DATETIME, USUARIO VARCHAR(20), LIQUIDA VARCHAR(2), HISTVIG VARCHAR(2), OPERACION VARCHAR(10), MODO VARCHAR(10),
  CHEQUE DECIMAL(18,2), CATEGORIA VARCHAR(10), CONFIJOS INT, CAT_PAGO INT, ESTADO_CALCULO VARCHAR(10), FECHA_PAGO DATETIME, APLICA_PAGO_SUBS VARCHAR(2), PAGAVAC VARCHAR(2),
  CALCULADO VARCHAR(2) DEFAULT 'NO', CERRADO VARCHAR(2) DEFAULT 'NO', FOLIOUUID VARCHAR(40), FECHA_TIMBRADO DATETIME);
CREATE TABLE dbFINIQUITOSDET (ID INTEGER PRIMARY KEY, ID_FINIQUITO INT, CLAVE_CONCEPTO VARCHAR(10), CAP1 DECIMAL(18,4), CAP2 DECIMAL(18,4), CAP3 DECIMAL(18,4),
  TOTAL DECIMAL(18,2), EXENTO DECIMAL(18,2), GRAVADO DECIMAL(18,2), CAPTURADO BIT, ID_PRESTAMO INT);
-- A settlement's lines as closing adds them to the worker's totals and reopening takes them out: by concept, in the month,
-- bimester and year of its application date.
CREATE VIEW vwFINIQUITOS_ACUMULA AS
SELECT F.ID, F.CLAVE_TRABAJADOR, D.CLAVE_CONCEPTO, F.CLAVE_COMPANIA AS CLAVE_EMPRESA, CAST(strftime('%Y', F.FECHA_APLICACION) AS INT) AS ANIO,
  CAST(strftime('%m', F.FECHA_APLICACION) AS INT) AS MES, (CAST(strftime('%m', F.FECHA_APLICACION) AS INT) + 1) / 2 AS BIMESTRE, SUM(D.TOTAL) AS TOTAL
FROM dbFINIQUITOS F INNER JOIN dbFINIQUITOSDET D ON D.ID_FINIQUITO = F.ID WHERE D.TOTAL <> 0 GROUP BY F.ID, D.CLAVE_CONCEPTO;
-- Settlement types (CLS_CATALOGOS.GetCatalogoLiquidaciones): the indemnity (fixed days, months, amount) and seniority (days,
-- months, amount a year) they pay, and the seniority premium; and the causes of separation.
CREATE TABLE dbLIQUIDACIONES (CLAVE_FINIQUITO VARCHAR(10), descripcion VARCHAR(100), dias_fijos DECIMAL(18,2), meses_fijos DECIMAL(18,2), importe_fijo DECIMAL(18,2),
  dias_var DECIMAL(18,2), meses_var DECIMAL(18,2), importe_var DECIMAL(18,2), prima_antiguedad DECIMAL(18,2));
CREATE TABLE dbCAUSASRENUNCIA (CLAVE_CAUSA VARCHAR(10), descripcion VARCHAR(100));
-- The workers' Infonavit credit movements (TIPO_MOV 0 start to 5; TIPO_CRED as CTRL_INFONAVIT lists them) and the materials in their custody.
CREATE TABLE dbMOVSINFONAVIT (ID INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), NUM_CREDITO VARCHAR(20), FECHA_OTOR DATETIME,
  FECHA_INICIO DATETIME, TIPO_CRED INT, FECHA_MOV DATETIME, TIPO_MOV INT, VALOR DECIMAL(18,4));
-- (NC710010's delete names the material clave_material and the company clave_empresa.)
CREATE TABLE dbTRABMATERIALES (id INTEGER PRIMARY KEY, CLAVE_COMPANIA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), clave VARCHAR(10), fecha DATETIME, unidades DECIMAL(18,2),
  clave_material VARCHAR(10) AS (clave), clave_empresa VARCHAR(10) AS (CLAVE_COMPANIA));
-- The staffing of a position (CLS_STAFFING): the workers it needs in a branch and department at each occupancy level (porc0 … porc100).
CREATE TABLE dbSTAFFING (ID INTEGER PRIMARY KEY, clave_empresa VARCHAR(10), CLAVE_SUCURSAL VARCHAR(10), CLAVE_DEPTO VARCHAR(10), CLAVE_PUESTO VARCHAR(10),
  porc0 INT, porc5 INT, porc10 INT, porc15 INT, porc20 INT, porc25 INT, porc30 INT, porc35 INT, porc40 INT, porc45 INT, porc50 INT, porc55 INT, porc60 INT,
  porc65 INT, porc70 INT, porc75 INT, porc80 INT, porc85 INT, porc90 INT, porc95 INT, porc100 INT);

-- 010 (NC510010, NC510011): the attributes of each concept that its capture keeps beside the catalog (dbENC49).
CREATE TABLE dbCONCEPTOS_CONFIG (CLAVE_CONCEPTO VARCHAR(10) PRIMARY KEY, orden INT, estado VARCHAR(30), finiquito VARCHAR(30), variabilidad VARCHAR(30), saldos VARCHAR(30), resta VARCHAR(30), cta_cargo VARCHAR(30), cta_abono VARCHAR(30), ex_pesos DECIMAL(18,2), ex_sm DECIMAL(18,2), impresion VARCHAR(30), totaliza VARCHAR(30), RENGLONDEM INT, RUBRODEM VARCHAR(30), EGPGrupo INT, GTOAUSE VARCHAR(30), APLICA_PSN VARCHAR(30), APLICA_IETU VARCHAR(30), REF_CRUZADA VARCHAR(30), CAPTURAS_CEROS VARCHAR(30), REFERENCIA_SAT VARCHAR(30), APLICA_POLIZA VARCHAR(30), APLICAR_NOMINA VARCHAR(30), APLICAR_PTU VARCHAR(30), APLICAR_AGUINALDO VARCHAR(30), APLICAR_FONDOAHORRO VARCHAR(30), APLICAR_ESPECIAL VARCHAR(30), APLICA_CONTINGENCIA VARCHAR(30), APLICA_ESPECIAL2 VARCHAR(30), CRITERIO_CALCULO VARCHAR(500), REC_NOM VARCHAR(30), REC_PA VARCHAR(30), REC_SIN VARCHAR(30), CATEGORIA VARCHAR(30), APLICA_DEPTO VARCHAR(30), AUXILIAR1 VARCHAR(30), AUXILIAR2 VARCHAR(30), DESGLOZAR VARCHAR(30), TopeCap1 DECIMAL(18,2), TopeCap2 DECIMAL(18,2), TopeCap3 DECIMAL(18,2), SEGMENTO_FINIQUITO INT, REF_NEG VARCHAR(30), EXENTO_UMA VARCHAR(30), AT_NOM VARCHAR(30), AT_FIN VARCHAR(30), frecuencia VARCHAR(2), reglamento INT, aplica_finiquito INT, CLASE VARCHAR(20), PS_FISCAL VARCHAR(2), APLICA_UMA VARCHAR(2));
-- 010 calendars (NC520010 payroll types, NC470010 periods, NC460011 generated calendars): a payroll type's ISR table
-- (TABLA_ISPT, '99' the monthly table), its calendar locks and absence notice; a period's sequence in its month, accounting
-- month, whether it takes terminations and hires, and the periods it refers to. The worker's extra data (NC120010, one
-- row a worker; each column a field, its default what a new worker shows) and the family's sex and birth date (NC480010).
ALTER TABLE dbENC46 ADD COLUMN TABLA_ISPT VARCHAR(10);
ALTER TABLE dbENC46 ADD COLUMN BLOQUEACAL VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbENC46 ADD COLUMN BLOQUEATIPO VARCHAR(2) DEFAULT 'P';
ALTER TABLE dbENC46 ADD COLUMN BLOQUEAAANT VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbENC46 ADD COLUMN APLICA_AVISO_AUSE VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbENC46 ADD COLUMN TOPE_AVISO_AUSE INT DEFAULT 0;
ALTER TABLE dbENC46 ADD COLUMN APLICA_SEPD VARCHAR(2) DEFAULT 'SI';
ALTER TABLE dbENC46 ADD COLUMN APLICA_SUBS VARCHAR(2) DEFAULT 'SI';
ALTER TABLE dbENC46 ADD COLUMN APLICA_MES_NAT VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbENC46 ADD COLUMN APLICA_SD_AIA VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbDET46 ADD COLUMN SECUENCIA INT DEFAULT 1;
ALTER TABLE dbDET46 ADD COLUMN SECUENCIAS_MES INT DEFAULT 1;
ALTER TABLE dbDET46 ADD COLUMN MES_CONTABLE VARCHAR(12) DEFAULT '';
ALTER TABLE dbDET46 ADD COLUMN INCLUYE_BAJAS VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbDET46 ADD COLUMN INCLUYE_INGRESOS VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbDET46 ADD COLUMN CERRADO_OMITIR VARCHAR(2) DEFAULT 'NO';
ALTER TABLE dbDET46 ADD COLUMN REF_PERIODO VARCHAR(10) DEFAULT '';
ALTER TABLE dbDET46 ADD COLUMN REF_INVERT VARCHAR(10) DEFAULT '';
ALTER TABLE dbDET46 ADD COLUMN USUARIO VARCHAR(20);
ALTER TABLE dbTRABFAMI ADD COLUMN CLAVE_EMPRESA VARCHAR(10);
ALTER TABLE dbTRABFAMI ADD COLUMN nombre_familiar VARCHAR(60);
ALTER TABLE dbTRABFAMI ADD COLUMN sexo VARCHAR(10);
ALTER TABLE dbTRABFAMI ADD COLUMN fecha_nacimiento DATETIME;
CREATE TABLE dbDATOSEXTRAS (ID INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), clave_empresa VARCHAR(10), TALLA VARCHAR(10) DEFAULT '', CALZADO DECIMAL(18,2) DEFAULT 0,
  LICENCIA_MANEJO BIT DEFAULT 0, FECHA_EXAMEN_MEDICO DATETIME DEFAULT CURRENT_TIMESTAMP);
-- A period's calendar as NC470010 lists it: its payroll type, dates, flags (dbENC45) and the month of accumulation by name.
CREATE VIEW vwCALENDARIOS AS
SELECT E.CLAVE_EMPRESA, E.cve63 AS CVE_TIPONOMINA, E.txt60 AS DESCRIPCION, D.cve64 AS NAPP, D.fha64 AS FI_PERIODONOMINA, D.fha65 AS FF_PERIODONOMINA, D.FECHA_PAGO,
  D.SECUENCIA AS PERIODOACTUAL, D.SECUENCIAS_MES AS PERIODOSXMES, D.num48 AS DIAS, D.txt388 AS CERRADO, P.cve67 AS AÑO_INICIO, P.cve68 AS AÑO_FINAL,
  P.cve69 AS BIMESTRE_INICIAL, P.cve70 AS BIMESTRE_FINAL, P.cve65 AS MES_INICIA, P.cve66 AS MES_FINAL,
  CASE P.cve71 || P.cve72 WHEN 'NONO' THEN 'NOMINA' WHEN 'SISI' THEN 'PTU' WHEN 'SINO' THEN 'AGUINALDO' WHEN 'NOSI' THEN 'FONDO AHORRO' WHEN 'CNCN' THEN 'CANCELADO'
    WHEN 'ESES' THEN 'ESPECIAL' WHEN 'RMRM' THEN 'REMANENTE' WHEN 'ININ' THEN 'INVERT' WHEN 'CTCT' THEN 'CONTINGENCIA' WHEN 'E2E2' THEN 'ESPECIAL 2' END AS TIPO_PERIODO,
  CASE CAST(P.cve73 AS INT) WHEN 1 THEN 'ENERO' WHEN 2 THEN 'FEBRERO' WHEN 3 THEN 'MARZO' WHEN 4 THEN 'ABRIL' WHEN 5 THEN 'MAYO' WHEN 6 THEN 'JUNIO' WHEN 7 THEN 'JULIO'
    WHEN 8 THEN 'AGOSTO' WHEN 9 THEN 'SEPTIEMBRE' WHEN 10 THEN 'OCTUBRE' WHEN 11 THEN 'NOVIEMBRE' WHEN 12 THEN 'DICIEMBRE' END AS MES_ACUMULACION,
  D.MES_CONTABLE, D.fha538 AS CORTE_INICIAL, D.fha539 AS CORTE_FINAL, D.rowid AS idDet, D.INCLUYE_BAJAS, D.INCLUYE_INGRESOS, D.CERRADO_OMITIR,
  D.REF_PERIODO, D.REF_INVERT, D.EJERCICIO, D.num49
FROM dbDET46 D INNER JOIN dbENC46 E ON E.NUM_DOC = D.NUM_DOC LEFT JOIN dbENC45 P ON P.NUM_DOC = D.num49;
-- The change reasons of a company (NC670010: cve154 key); a reason is in use while the worker's history of departments,
-- positions and branches names it (dbENC89/dbDET89, as NC670010 checks them); a termination type and its classification while a
-- worker's termination names them (cve145, cve352, as NC680010 and NC690010 check them).
CREATE TABLE dbENC105 (cve154 VARCHAR(10), cve_empresa VARCHAR(10), descripcion VARCHAR(100), USUARIO VARCHAR(20));
CREATE VIEW dbENC89 AS SELECT ID AS num_doc, CLAVE_EMPRESA AS clave_empresa FROM dbHISTORIAL_DPS
  UNION ALL SELECT -ID, CLAVE_EMPRESA FROM dbBAJAS;
CREATE VIEW dbDET89 AS SELECT ID AS num_doc, MOTIVO_CAMBIO AS cve355, NULL AS cve145, NULL AS cve352 FROM dbHISTORIAL_DPS
  UNION ALL SELECT -ID, NULL, MOTIVO, CLASIFICACION FROM dbBAJAS;
-- The institutions catalogue (NC750010; the worker's CVE_INSTITUTO): CVE_TIPO 0 public, 1 private.
CREATE TABLE dbINSTITUCIONES (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT, CVE_TIPO INT DEFAULT 0, USUARIO TEXT);
-- The integrated salaries a user calculated by a factor type (NC530014), until applied.
CREATE TABLE dbINTEGRADOS_CALC (USUARIO VARCHAR(20), CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), FECHA DATETIME, FACTOR DECIMAL(18,4),
  SDIARIO DECIMAL(18,2), SVARIABLE DECIMAL(18,2), SINTEGRADO_N DECIMAL(18,2));
-- The teachers' classes with their cost an hour, and the hours of each class captured a period (NC850010), the engine's teachers' hours.
CREATE TABLE dbCLASESMAESTROS (CLAVE_EMPRESA VARCHAR(10), CLAVE_MAESTRO VARCHAR(10), CLAVE_CLASE VARCHAR(10), NOMBRE_CLASE VARCHAR(100), COSTO DECIMAL(18,2));
CREATE TABLE dbCAPTURASMAESTROS (ID INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), CLAVE_MAESTRO VARCHAR(10), CLAVE_PERIODO VARCHAR(10), CLAVE_CLASE VARCHAR(10),
  NUM_HORAS DECIMAL(18,2), COSTO DECIMAL(18,2), TOTAL DECIMAL(18,2));
-- The calculation through procedures (CLS_NOMINA_BASE_SQL, part 009): the concepts of each calculation (TIPO_CALCULO 1 payroll,
-- 2 Christmas bonus, 3 savings fund, 4 special period, 5 settlement, 6 profit sharing) in ORDEN, the registered procedure
-- (usp_ and its NAME) that calculates each, and the values of the last calculation, which the next concepts' procedures read;
-- the worker being calculated, a row a worker (CLS_TrabajadoresCalculoBAL: a column a property of CLS_TrabajadoresCalculoInfo).
CREATE TABLE dbCONCEPTOSCALCULO (NUM_DOC INTEGER PRIMARY KEY, CLAVE VARCHAR(10), DESCRIPCION VARCHAR(100), AYUDA VARCHAR(255), TIPO_CALCULO INT, ORDEN INT,
  ID_PROCEDIMIENTO INT, CAP1 DECIMAL(18,4), CAP2 DECIMAL(18,4), CAP3 DECIMAL(18,4), TOTAL DECIMAL(18,2));
CREATE TABLE dbPROCEDURESDB (ID INTEGER PRIMARY KEY, NAME VARCHAR(128));
CREATE TABLE dbTRABAJADORESCALCULO (NUM_DOC INTEGER PRIMARY KEY, CLAVE_TRABAJADOR VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), CLAVESUCURSAL VARCHAR(10),
  FECHAULTIMOMOV DATETIME, CLAVETIPONOMINA VARCHAR(10), DIASTRABAJADOS INT, TIPOTRABAJADOR VARCHAR(10), SUELDOINTEGRADO DECIMAL(18,2), SUELDODIARIO DECIMAL(18,2),
  CATEGORIAFACTOR VARCHAR(10), DIASMOVIMIENTO INT, SALARIOANTERIOR DECIMAL(18,2), CLAVEDEPARTAMENTO VARCHAR(10), CLAVEPUESTO VARCHAR(10), DESCANSO1 VARCHAR(10),
  F_PVACA DECIMAL(18,4), FECHAINGRESO DATETIME, FECHAALTA DATETIME, F_VACA DECIMAL(18,4), APLICA_UMA VARCHAR(2), FECHAINICIACREDITO DATETIME,
  FECHAOTORGAMIENTO DATETIME, VALORCREDITO DECIMAL(18,4), TIPOFACTOR VARCHAR(10), MOVIMIENTOENPERIODOACTUAL INT, DIASF INT, DPXP INT, DINCAP INT, DIASM INT,
  DIAST INT, DIASO INT, DIASP INT, DIASR INT, DIASS INT, DIASC INT, DDESC INT, DIASX INT, DVAC INT);
-- A worker's incapacities (CLS_AUSENTISMO, NC290010): the IMSS certificate (numero_incapacidad), its dates, branch, risk and sequel;
-- anticipadas SI when paid ahead in the period named. Each day also stands in dbAUSENTISMOS as tipo I. The IMSS catalogs of
-- insurance branches (dbRAMASIMSS), work risks and sequels by branch.
CREATE TABLE dbINCAPACIDADES (ID INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), numero_incapacidad VARCHAR(20), fecha_inicial DATETIME,
  fecha_final DATETIME, duracion INT, tipo VARCHAR(2), clasificacion VARCHAR(30), nota VARCHAR(200), CLAVE_RAMA VARCHAR(5), CLAVE_RIESGO VARCHAR(5), CLAVE_SECUELA VARCHAR(5),
  anticipadas VARCHAR(2), periodo VARCHAR(10));
CREATE TABLE dbRAMASIMSS (CLAVE_RAMA VARCHAR(5), descripcion VARCHAR(60));
CREATE TABLE dbRIESGOSTRABAJO (CLAVE_RAMA VARCHAR(5), CLAVE_RIESGO VARCHAR(5), descripcion VARCHAR(60));
CREATE TABLE dbSECUELASINCAP (CLAVE_RAMA VARCHAR(5), CLAVE_SECUELA VARCHAR(5), descripcion VARCHAR(60));
-- A loan's date, state (ACTIVO, INACTIVO, SALDADO, LIQUIDADO), kind of interest, check and description; a payment's date, period, payroll
-- type, description and kind (NC390011).
ALTER TABLE dbTRABPRESTAMO ADD COLUMN FECHA DATETIME;
ALTER TABLE dbTRABPRESTAMO ADD COLUMN ESTADO VARCHAR(10) DEFAULT 'ACTIVO';
ALTER TABLE dbTRABPRESTAMO ADD COLUMN TIPO_INTERES VARCHAR(20);
ALTER TABLE dbTRABPRESTAMO ADD COLUMN NUMERO_CHEQUE VARCHAR(20);
ALTER TABLE dbTRABPRESTAMO ADD COLUMN DESCRIPCION VARCHAR(200);
ALTER TABLE dbTRABPRESTAMO_ABONO ADD COLUMN FECHA DATETIME;
ALTER TABLE dbTRABPRESTAMO_ABONO ADD COLUMN TIPO_NOMINA VARCHAR(10);
ALTER TABLE dbTRABPRESTAMO_ABONO ADD COLUMN DESCRIPCION VARCHAR(200);
ALTER TABLE dbTRABPRESTAMO_ABONO ADD COLUMN TIPO_MOVIMIENTO VARCHAR(10);
-- 010 (NC560011, NC100010): what the company capture keeps of a company beside dbENC102 (address, registrations, bank, the hours in which
-- workers' changes are taken (CC_*), how workers' keys are given); the SAT's tax regimes and the origins of the resources it offers.
CREATE TABLE dbEMPRESAS_CONFIG (CLAVE_COMPANIA VARCHAR(10) PRIMARY KEY, txt206 VARCHAR(100), txt207 VARCHAR(100), txt208 VARCHAR(100), txt209 VARCHAR(100),
  txt210 VARCHAR(100), txt211 VARCHAR(10), txt212 VARCHAR(30), txt213 VARCHAR(30), txt214 VARCHAR(30), REPRESENTANTE VARCHAR(100), OCUPACION VARCHAR(100),
  txt215 VARCHAR(30), txt216 VARCHAR(30), txt217 VARCHAR(30), txt218 VARCHAR(30), clave_perfil VARCHAR(10), USUARIO VARCHAR(20), banco VARCHAR(10),
  clave_banco VARCHAR(10), clave_sucursal VARCHAR(10), clave_gestora VARCHAR(10), clave_prod_vales VARCHAR(10), sucursal_kit VARCHAR(10),
  numero_contrato VARCHAR(30), numero_cliente VARCHAR(30), cuenta_cargo VARCHAR(30), clave_prod_nomina VARCHAR(10), preferencia VARCHAR(2),
  CUENTA_CONCENTRADORA VARCHAR(30), CUENTA_IVA VARCHAR(30), IVA DECIMAL(18,2), banco_fa VARCHAR(10), contrato_fa VARCHAR(30), subcontrato_fa VARCHAR(30),
  NOMBRE_CORTO VARCHAR(30), REPLICA_CAT VARCHAR(2), CC_APLICA INT, CC_APLICADIASIG INT, CC_APLICAFINSEM INT, CC_LUN INT, CC_MAR INT, CC_MIE INT, CC_JUE INT,
  CC_VIE INT, CC_SAB INT, CC_DOM INT, CC_HORAINI DATETIME, CC_HORAFIN DATETIME, CLAVE_AUTOMATICA INT, ACTIVIDAD VARCHAR(100), ORIGEN_RECURSO VARCHAR(10),
  REGIMEN_SAT VARCHAR(10), APLICA_CRP VARCHAR(2), PS_FISCAL VARCHAR(2), APLICA_UMA VARCHAR(2), APLICA_SEGMENTO VARCHAR(2), APLICA_EMPLEADOS VARCHAR(2),
  APLICA_DEV_ISR VARCHAR(2), APLICA_COBRO_SUBS VARCHAR(2), DIGITOS_CVETRAB INT, RESPETA_CVETRAB VARCHAR(2), CEROS_CVETRAB VARCHAR(2), COMMAN DECIMAL(18,2),
  BLQBAJA VARCHAR(2));
CREATE TABLE IF NOT EXISTS dbREGIMENFISCALSAT (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
CREATE TABLE IF NOT EXISTS dbORIGENRECURSOS (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
-- The contracts of a worker (CLS_CONTRATOS, NC330010 … NC330012): the document (CLAVE_CONTRATO, dbENC23's cve40), its type (CLAVE_TIPO of
-- dbTIPODOCUMENTO: 01 alta, 02 reingreso, 03 planta), duration, hours, and estatus 1 for the worker's contract in force; the workers' addresses,
-- as the employee capture keeps them (dbTRABAJADOR_CAPTURA), with the entity's name and the postal code's five digits.
ALTER TABLE dbTRAHISCO ADD COLUMN CLAVE_CONTRATO VARCHAR(10);
ALTER TABLE dbTRAHISCO ADD COLUMN CLAVE_TIPO VARCHAR(10);
ALTER TABLE dbTRAHISCO ADD COLUMN duracion INT;
ALTER TABLE dbTRAHISCO ADD COLUMN estatus BIT DEFAULT 0;
ALTER TABLE dbTRAHISCO ADD COLUMN HRATRAB VARCHAR(50);
ALTER TABLE dbTRAHISCO ADD COLUMN HRACOMI VARCHAR(50);
ALTER TABLE dbTRAHISCO ADD COLUMN DIACOMI VARCHAR(50);
ALTER TABLE dbTRAHISCO ADD COLUMN DIADESC VARCHAR(50);
CREATE TABLE dbTIPODOCUMENTO (CLAVE_TIPO VARCHAR(10), descripcion VARCHAR(60));
CREATE VIEW dbDOMICILIOS AS SELECT CLAVE_TRABAJADOR, MAX(CASE PROPIEDAD WHEN 'Calle' THEN VALOR END) AS CALLE, MAX(CASE PROPIEDAD WHEN 'Numero' THEN VALOR END) AS NUMERO,
  MAX(CASE PROPIEDAD WHEN 'Colonia' THEN VALOR END) AS COLONIA, MAX(CASE PROPIEDAD WHEN 'Poblacion' THEN VALOR END) AS POBLACION,
  (SELECT COALESCE(MAX(E.descripcion), C.VALOR) FROM dbTRABAJADOR_CAPTURA C LEFT JOIN dbENC194 E ON E.abreviacion = C.VALOR
    WHERE C.CLAVE_TRABAJADOR = T.CLAVE_TRABAJADOR AND C.PROPIEDAD = 'Estado') AS ESTADO,
  (SELECT printf('%05d', C.VALOR) FROM dbTRABAJADOR_CAPTURA C WHERE C.CLAVE_TRABAJADOR = T.CLAVE_TRABAJADOR AND C.PROPIEDAD = 'CP' AND CAST(C.VALOR AS INT) > 0) AS CP
FROM dbTRABAJADOR_CAPTURA T GROUP BY CLAVE_TRABAJADOR;
-- Part 009: a worker's net pay as the formularios leave it, one row a period (CLS_CONCEPTO.CreaSobreGiro); a negative one is
-- the overdraft his next period deducts (CLS_CONCEPTO.GetSobreGiro, concept 99).
CREATE TABLE dbSOBREGIROS (CLAVE_TRABAJADOR VARCHAR(10), CLAVE_PERIODO VARCHAR(10), SECUENCIA INT, IMPORTE DECIMAL(18,2));
-- The worker's vacations (CLS_TRABAJADOR.InsertVacaciones, NC310010): from fecha_inicial, duracion days but the rest days D1 and D2
-- (1 Sunday … 7 Saturday, 0 none), in the year of service anio since fecha_alta_ingreso, paid as Vacaciones or Prima (PAGODE); the
-- balance left (saldo_dias); anticipadas SI when paid ahead in the period aplicaEn. Each day also stands in dbAUSENTISMOS as tipo V.
CREATE TABLE dbVACACIONES (ID INTEGER PRIMARY KEY, CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), fecha_inicial DATETIME, fecha_final DATETIME, duracion INT,
  D1 INT, D2 INT, anio INT, fecha_alta_ingreso DATETIME, anticipadas VARCHAR(2), aplicaEn VARCHAR(10), saldo_dias DECIMAL(18,2), cancela_dias VARCHAR(2), PAGODE VARCHAR(20));
-- The contracts chosen to print (CLS_CONTRATOS.CargaTrabajadoresContrato): what a contract document (contratos/*.rpt) prints.
CREATE TABLE rptCONTRATOS (CLAVE_TRABAJADOR VARCHAR(10), ID_CONTRATO INT, CLAVE_CONTRATO VARCHAR(10));
-- Mass contracts (NC430010): the contracts in force that end between two dates, each with the contract proposed to follow it (generar SI
-- to make it); a contract made so has ORIGEN M.
ALTER TABLE dbTRAHISCO ADD COLUMN ORIGEN VARCHAR(2);
-- The worker's company (NC540010 looks a document up in the contracts of the company).
ALTER TABLE dbTRAHISCO ADD COLUMN CLAVE_COMPANIA VARCHAR(10);
CREATE TABLE dbVENCIMIENTOSCONTRATOS (ID INTEGER PRIMARY KEY, ID_CONTRATO INT, CLAVE_TRABAJADOR VARCHAR(10), fecha_inicio DATETIME, duracion INT, fecha_final DATETIME,
  generar VARCHAR(2), imprimir VARCHAR(2));
-- 010 (NC410012): the parameters of a company's fiscal-year projection and those the engine does not read, by branch (PARAMETRO / VALOR, as
-- dbPARAMS02), and the values the
-- parameters ISPTProyectaPeriodo (how a period's ISR is projected) and Modo_Operacion (its first letter the company's mode) take.
CREATE TABLE dbPARAMETROS_PROY (CLAVE_EMPRESA VARCHAR(10), EJERCICIO INT, PARAMETRO VARCHAR(50), VALOR VARCHAR(200));
CREATE TABLE dbPARAMETROS_CAPTURA (CLAVE_EMPRESA VARCHAR(10), CLAVE_SUCURSAL VARCHAR(10), PARAMETRO VARCHAR(50), VALOR VARCHAR(200));
CREATE TABLE dbCRITERIOSISR (CLAVE INT, DESCRIPCION VARCHAR(60));
CREATE TABLE dbMODOOPERACION (CLAVE VARCHAR(2), DESCRIPCION VARCHAR(60));
-- 010 (NC100010): what the employee capture keeps of a worker besides the worker tables, a value of the capture a row; the base
-- salary of a position, that a worker's daily salary may not exceed.
CREATE TABLE dbTRABAJADOR_CAPTURA (CLAVE_TRABAJADOR VARCHAR(10), PROPIEDAD VARCHAR(50), VALOR VARCHAR(500));
-- The SAT's kinds of working day and hiring regimes, the documents that prove a level of studies, the ways a worker is paid and the
-- companies' shifts that the capture offers; whether the worker must clock in (as the other clock settings of dbENC73).
CREATE TABLE dbTIPOSJORNADA (ID VARCHAR(2), DESCRIPCION VARCHAR(60));
CREATE TABLE dbREGIMENCONTRATACION (CLAVE VARCHAR(2), DESCRIPCION VARCHAR(60));
CREATE TABLE dbSTPSPROBATORIOS (clave VARCHAR(2), descripcion VARCHAR(60));
CREATE TABLE dbTIPOSPAGO (descripcion VARCHAR(20));
CREATE TABLE dbHORARIOS (CLAVE_HORARIO VARCHAR(10), CLAVE_EMPRESA VARCHAR(10), descripcion VARCHAR(60));
ALTER TABLE dbENC73 ADD COLUMN REQUIERE_CHECAR INT;
CREATE TABLE dbPUESTOS_SUELDO (CLAVE_EMPRESA VARCHAR(10), CLAVE_PUESTO VARCHAR(10), SUELDO_BASE DECIMAL(18,2));
-- 010 (NC580010, NC580011): a branch's address (txt318 street, txt389 number, txt317 district, txt316 town, txt315 municipality,
-- txt314 state, num148 postal code), phones (num149-num151), trade name, manager (txt13), legal representatives and their posts,
-- account (num146), company sub-key, invoicing series, the STPS key, its services' choices and its commission.
ALTER TABLE dbENC7 ADD COLUMN txt318 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN txt389 VARCHAR(20);
ALTER TABLE dbENC7 ADD COLUMN txt317 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN txt316 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN txt315 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN txt314 VARCHAR(60);
ALTER TABLE dbENC7 ADD COLUMN num148 VARCHAR(10);
ALTER TABLE dbENC7 ADD COLUMN num149 VARCHAR(20);
ALTER TABLE dbENC7 ADD COLUMN num150 VARCHAR(20);
ALTER TABLE dbENC7 ADD COLUMN num151 VARCHAR(20);
ALTER TABLE dbENC7 ADD COLUMN nomcomercial VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN txt13 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN representante1 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN ocupacion1 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN representante2 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN ocupacion2 VARCHAR(100);
ALTER TABLE dbENC7 ADD COLUMN num146 VARCHAR(30);
ALTER TABLE dbENC7 ADD COLUMN subclave VARCHAR(10);
ALTER TABLE dbENC7 ADD COLUMN SERIE_TIMBRADO VARCHAR(20);
ALTER TABLE dbENC7 ADD COLUMN ID_RECIBONET INT DEFAULT 0;
ALTER TABLE dbENC7 ADD COLUMN CLAVE_STPS VARCHAR(20);
ALTER TABLE dbENC7 ADD COLUMN RECIBONET INT DEFAULT 0;
ALTER TABLE dbENC7 ADD COLUMN AUDITANET INT DEFAULT 0;
ALTER TABLE dbENC7 ADD COLUMN GUARDATA INT DEFAULT 0;
ALTER TABLE dbENC7 ADD COLUMN COMMAN DECIMAL(18,2) DEFAULT 0;
-- 010 (NC890010, NC890011): a position's base salary (num9), account and activities (txt236-txt238), the position it reports to,
-- its STPS occupation, the projection's days, hours, Sunday premium and extras, its food vouchers, whether active and replicated.
ALTER TABLE dbENC5 ADD COLUMN num9 DECIMAL(18,2);
ALTER TABLE dbENC5 ADD COLUMN txt236 VARCHAR(30);
ALTER TABLE dbENC5 ADD COLUMN txt237 VARCHAR(200);
ALTER TABLE dbENC5 ADD COLUMN txt238 VARCHAR(200);
ALTER TABLE dbENC5 ADD COLUMN cve_puesto_jerarquica VARCHAR(10);
ALTER TABLE dbENC5 ADD COLUMN CVE_STPS_OCUPACION VARCHAR(10);
ALTER TABLE dbENC5 ADD COLUMN PROY_DIAS DECIMAL(18,2) DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN PROY_HORAS DECIMAL(18,2) DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN PROY_PDOM DECIMAL(18,2) DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN PROY_CEXTRA DECIMAL(18,2) DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN VALES_FRECUENCIA INT DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN VALES_MES INT DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN VALES_TIPO INT DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN VALES_VALOR DECIMAL(18,2) DEFAULT 0;
ALTER TABLE dbENC5 ADD COLUMN ACTIVO VARCHAR(2) DEFAULT 'SI';
ALTER TABLE dbENC5 ADD COLUMN REPLICADO VARCHAR(2) DEFAULT 'NO';
-- A company's and branch's logo (NC440010, NC440011).
CREATE TABLE dbLOGOS (CLAVE_COMPANIA VARCHAR(10), nombre_compania VARCHAR(100), CLAVE_SUCURSAL VARCHAR(10), nombre_sucursal VARCHAR(100), logo IMAGE);
-- 010 (NC490010): the message each company's payroll receipts print.
CREATE TABLE dbMENSAJE_RECIBO (CLAVE_COMPANIA VARCHAR(10), nombre_compania VARCHAR(100), mensaje VARCHAR(500));
-- 010 (NCESC0010): the schooling levels (the fixed catalog 011 creates, kept here too) and the careers of each.
CREATE TABLE IF NOT EXISTS dtENC_ESCOLARIDAD (CLAVE_ESCOLARIDAD TEXT PRIMARY KEY, DESCRIPCION TEXT);
-- The careers (grades) of each schooling level.
CREATE TABLE dtDET_ESCOLARIDAD (CLAVE_CARRERA VARCHAR(10), nombre_carrera VARCHAR(100), CLAVE_ESCOLARIDAD VARCHAR(10));
-- 010 (NC570011): an employer registration's description (txt8), activity (txt10), address (txt323 street, txt324 district, txt320 town,
-- txt321 municipality, txt322 state, num154 postal code), phones (txt330-txt332), representative (txt11) and his post (txt319), magnetic
-- guide (txt9) and risk class (txt329).
ALTER TABLE dbENC128 ADD COLUMN txt8 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt10 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt323 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt324 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt320 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt321 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt322 VARCHAR(60);
ALTER TABLE dbENC128 ADD COLUMN num154 VARCHAR(10);
ALTER TABLE dbENC128 ADD COLUMN txt330 VARCHAR(20);
ALTER TABLE dbENC128 ADD COLUMN txt331 VARCHAR(20);
ALTER TABLE dbENC128 ADD COLUMN txt332 VARCHAR(20);
ALTER TABLE dbENC128 ADD COLUMN txt11 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt319 VARCHAR(100);
ALTER TABLE dbENC128 ADD COLUMN txt9 VARCHAR(20);
ALTER TABLE dbENC128 ADD COLUMN txt329 VARCHAR(5);
-- p010procA: the profiles' permission of each menu option (sp_CAT_LlenaPerfiles_, sp_AfectaPerfiles_), the contract print's properties
CREATE TABLE dbPERFILES_DET (CLAVE_PERFIL VARCHAR(10), ID INT, permiso INT);
CREATE TABLE rptCONTRATOS_PROPIEDADES (HRATRAB VARCHAR(20), HRACOMI VARCHAR(20), DIACOMI VARCHAR(20), DIADESC VARCHAR(20), FECHABAJA DATETIME, FORZARBAJA VARCHAR(2));
-- 010 (NC650011, sp_GetTrabajadoresMovsMasivos_ / sp_ActualizaTrabajadoresMovsMasivos_): the workers a bulk termination or rehire
-- selected, with the operation's values; MARCA SI for those the user checked.
CREATE TABLE dbMOVSMASIVOS (USUARIO VARCHAR(20), CLAVE_EMPRESA VARCHAR(10), CLAVE_TRABAJADOR VARCHAR(10), NOMBRE VARCHAR(160), APLICA BIT, MARCA VARCHAR(2),
  OPERACION INT, ANTIGUEDAD VARCHAR(2), BAJ_FECHA DATETIME, REIN_FECHA DATETIME, REIN_SUCURSAL VARCHAR(10), REGPATDES VARCHAR(20));
-- p010procC: the department categories a single position is replicated into (NC890011: sp_CAT_ActualizaRelReplica_, sp_CAT_GetRelMarcaReplica_).
CREATE TABLE dbREL_PUESTO_CATEGORIA (CLAVE_EMPRESA VARCHAR(10), CLAVE_PUESTO VARCHAR(10), CLAVE_CATEGORIA VARCHAR(10));
