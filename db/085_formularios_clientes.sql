-- Una empresa por cada formulario de cliente de 002 (CLAVE_FORMULARIO de dbPARAMS02 -> la clase de
-- CLS_CALCULO .2-.7 / CLS_FINIQUITO): 851 LORVEZA, 852 PELDADOR, 853 SOLVER, 854 VALMEVEL, 855 WELMEDEX,
-- 856 CALDENOR, 857 VELNOTRO, 858 BAHIA, 859 BRISAVAN, 860 REEF, 861 SELTERA, 862 RSA, 863 CRYSTAL_LANRANIA, 864 CRYSTAL_NAR,
-- 865 CRYSTAL_SELMERO, 866 CRYSTAL_SHAM, 867 CRYSTAL_VTA, 868 CRYSTAL_SYMERIO, 869 DISENO, 870 DISENOS, 871 DRATEREL,
-- 872 CYVEVIK, 873 ELLAVO, 874 GALMETOR, 875 IXNOMEX. Cada una con su sucursal (dbENC7), su
-- tipo de nómina 3 quincenal (tabla de ISR 55) y su periodo abierto (1 al 15 de diciembre de 2026, 15 días, parámetros
-- del periodo 23 de dbENC45; clave 202685 a 202709, 202684 + número de empresa - 850), y un trabajador (85N1) con sueldo
-- diario, alta afiliatoria, dos faltas (3 y 4 de diciembre, tipo F) y un préstamo (concepto 63: 5,000 en abonos de 500, saldo 3,000). Sueldo por día: sueldo_mensual
-- en 0 (CALDENOR y VELNOTRO pagan el sueldo mensual como honorarios, concepto 01A).
-- Libros nuevos (book de GarreVel): dbENC97 / dbDET97 ausentismos del trabajador (CLS_AusentismoTrabajadorDAL: cve146
-- trabajador; fha194 fecha, cve147 tipo, num106 días, fha326 fecha final, anticipadas, periodo) y dbENC197 saldos
-- (CLS_SaldosDAL: cve314 trabajador, cve315 concepto, num305 descuento por periodo, cve316 periodo inicial,
-- num306 monto total, num307 saldo, num308 periodos, cve317 hacer deducción, num309 pendiente).
-- Conceptos que leen estas clases y que el catálogo de 080/084 no tiene (dbENC49, CVE_ENC 85001..).
SET search_path = espirit, compat, public;

-- ---------------------------------------------------------------------------------------------------------
-- Libros de ausentismos y saldos
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbENC97 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve146        citext NULL,
    txt191        citext NULL,
    txt192        citext NULL,
    txt193        citext NULL,
    clave_empresa citext NULL
);

CREATE TABLE IF NOT EXISTS dbDET97 (
    idDet       int NOT NULL PRIMARY KEY,
    CVE_BLOQ    int NULL,
    CVE_ENC     int NULL,
    NUM_DOC     int NULL,
    FHA_ALTA    timestamp NULL,
    FHA_CAMBIO  timestamp NULL,
    USUARIO     citext NULL,
    fha194      timestamp NULL,
    cve147      citext NULL,
    txt195      citext NULL,
    cve148      citext NULL,
    num106      float NULL,
    txt196      citext NULL,
    fha326      timestamp NULL,
    cve356      citext NULL,
    anticipadas citext NULL,
    periodo     citext NULL,
    idinca      int NULL
);

CREATE TABLE IF NOT EXISTS dbENC197 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve314        citext NULL,
    cve315        citext NULL,
    num305        float NULL,
    cve316        citext NULL,
    num306        float NULL,
    num307        float NULL,
    num308        float NULL,
    cve317        citext NULL,
    num309        float NULL,
    clave_empresa citext NULL
);

-- ---------------------------------------------------------------------------------------------------------
-- Empresas, tipos de nómina, periodos y parámetros (formulario)
-- ---------------------------------------------------------------------------------------------------------
CREATE TEMP TABLE calc_clientes_t (n int, empresa text, formulario text, nombre text, rfc text, trabajador text,
                                   paterno text, materno text, nombre_t text, rfc_t text, sd float, sdi float);
INSERT INTO calc_clientes_t VALUES
    (1, '851', 'LORVEZA',  'EMPRESA FORMULARIO LORVEZA SA DE CV',  'EFL010101AB1', '8511', 'LOPEZ',   'RUIZ',   'MARIO',   'LORM800101AB1', 500, 522.75),
    (2, '852', 'PELDADOR', 'EMPRESA FORMULARIO PELDADOR SA DE CV', 'EFP010101AB2', '8521', 'PEREZ',   'DIAZ',   'LAURA',   'PEDL810202AB2', 450, 470.48),
    (3, '853', 'SOLVER',   'EMPRESA FORMULARIO SOLVER SA DE CV',   'EFS010101AB3', '8531', 'SOLIS',   'VARGAS', 'JORGE',   'SOVJ820303AB3', 600, 627.30),
    (4, '854', 'VALMEVEL', 'EMPRESA FORMULARIO VALMEVEL SA DE CV', 'EFV010101AB4', '8541', 'VALDEZ',  'MENA',   'SOFIA',   'VAMS830404AB4', 380, 397.29),
    (5, '855', 'WELMEDEX', 'EMPRESA FORMULARIO WELMEDEX SA DE CV', 'EFW010101AB5', '8551', 'WONG',    'MEDINA', 'PEDRO',   'WOMP840505AB5', 700, 731.85),
    (6, '856', 'CALDENOR', 'EMPRESA FORMULARIO CALDENOR SA DE CV', 'EFC010101AB6', '8561', 'CALDERA', 'NORIEGA','ELENA',   'CANE850606AB6', 520, 543.66),
    (7, '857', 'VELNOTRO', 'EMPRESA FORMULARIO VELNOTRO SA DE CV', 'EFN010101AB7', '8571', 'VELEZ',   'NOTARIO','RAUL',    'VENR860707AB7', 410, 428.66),
    (8, '858', 'BAHIA',    'EMPRESA FORMULARIO BAHIA SA DE CV',    'EFB010101AB8', '8581', 'BAEZ',    'HIDALGO','ANA',     'BAHA870808AB8', 480, 501.84),
    (9, '859', 'BRISAVAN', 'EMPRESA FORMULARIO BRISAVAN SA DE CV', 'EFR010101AB9', '8591', 'BRISENO', 'VANEGAS','LUIS',    'BRVL880909AB9', 560, 585.48),
    (10, '860', 'REEF',    'EMPRESA FORMULARIO REEF SA DE CV',     'EFE010101AC0', '8601', 'RIOS',    'ESPINOSA','FERNANDO','RIEF890101AC0', 300, 313.65),
    (11, '861', 'SELTERA', 'EMPRESA FORMULARIO SELTERA SA DE CV',  'EFS010101AC1', '8611', 'SERRANO', 'TERAN',  'ALMA',    'SETA900202AC1', 350, 365.93),
    (12, '862', 'RSA',     'EMPRESA FORMULARIO RSA SA DE CV',      'EFR010101AC2', '8621', 'RAMOS',   'SALAZAR','ANDRES',  'RASA910303AC2', 400, 418.20),
    (13, '863', 'CRYSTAL_LANRANIA', 'EMPRESA FORMULARIO LANRANIA SA DE CV', 'EFL010101AC3', '8631', 'LANDA', 'RANGEL', 'IRMA', 'LARI920404AC3', 420, 439.11),
    (14, '864', 'CRYSTAL_NAR', 'EMPRESA FORMULARIO NAR SA DE CV', 'EFN010101AC4', '8641', 'NAVA', 'ARIAS', 'OMAR', 'NAAO930505AC4', 440, 460.02),
    (15, '865', 'CRYSTAL_SELMERO', 'EMPRESA FORMULARIO SELMERO SA DE CV', 'EFS010101AC5', '8651', 'SELIS', 'MORENO', 'RUTH', 'SEMR940606AC5', 460, 480.93),
    (16, '866', 'CRYSTAL_SHAM', 'EMPRESA FORMULARIO SHAM SA DE CV', 'EFS010101AC6', '8661', 'SHAW', 'MENDEZ', 'IVAN', 'SHMI950707AC6', 480, 501.84),
    (17, '867', 'CRYSTAL_VTA', 'EMPRESA FORMULARIO VTA SA DE CV', 'EFV010101AC7', '8671', 'VITAL', 'ACOSTA', 'NORA', 'VIAN960808AC7', 520, 543.66),
    (18, '868', 'CRYSTAL_SYMERIO', 'EMPRESA FORMULARIO SYMERIO SA DE CV', 'EFS010101AC8', '8681', 'SIMON', 'MERINO', 'ELSA', 'SIME970909AC8', 500, 522.75),
    (19, '869', 'DISENO', 'EMPRESA FORMULARIO DISENO SA DE CV', 'EFD010101AC9', '8691', 'DIAZ', 'SENA', 'OLGA', 'DISO980101AC9', 540, 564.57),
    (20, '870', 'DISENOS', 'EMPRESA FORMULARIO DISENOS SA DE CV', 'EFD010101AD0', '8701', 'DIEZ', 'SOTO', 'HUGO', 'DISH990202AD0', 560, 585.48),
    (21, '871', 'DRATEREL', 'EMPRESA FORMULARIO DRATEREL SA DE CV', 'EFD010101AD1', '8711', 'DURAN', 'TELLO', 'EVA', 'DUTE000303AD1', 580, 606.39),
    (22, '872', 'CYVEVIK', 'EMPRESA FORMULARIO CYVEVIK SA DE CV', 'EFC010101AD2', '8721', 'CUEVAS', 'VIKEZ', 'ABEL', 'CUVA010404AD2', 600, 627.30),
    (23, '873', 'ELLAVO', 'EMPRESA FORMULARIO ELLAVO SA DE CV', 'EFE010101AD3', '8731', 'ELIAS', 'LAVIN', 'ROSA', 'ELLR020505AD3', 620, 648.21),
    (24, '874', 'GALMETOR', 'EMPRESA FORMULARIO GALMETOR SA DE CV', 'EFG010101AD4', '8741', 'GALVAN', 'METOR', 'JUAN', 'GAMJ030606AD4', 640, 669.12),
    (25, '875', 'IXNOMEX', 'EMPRESA FORMULARIO IXNOMEX SA DE CV', 'EFI010101AD5', '8751', 'IXTA', 'NOLASCO', 'MARTA', 'IXNM040707AD5', 500, 522.75);

INSERT INTO dbENC102 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve153, txt204, txt205)
SELECT 8500 + n, 8500 + n, '2026-01-01', 'ADMIN', empresa, nombre, rfc FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbENC7 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve16, txt12, clave_empresa, txt163)
SELECT 8500 + n, 8500 + n, '2026-01-01', 'ADMIN', 'CLI', 'CLIENTES', empresa, '' FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbENC46 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, txt60, txt61, cve63, CATEGORIA, clave_empresa, tabla_ispt)
SELECT 8500 + n, 8500 + n, '2026-01-01', 'ADMIN', 'QUINCENAL ' || formulario, (202684 + n)::text, '3', 'QUINCENAL', empresa, '55'
  FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbDET46 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve64, fha64, fha65, num48, num49, txt388, num280, num281, fha538, fha539, Ejercicio, Fecha_Pago)
SELECT 8500 + n, 8500 + n, 8500 + n, '2026-01-01', 'ADMIN', (202684 + n)::text, '2026-12-01', '2026-12-15', 15, 23, 'ABIERTO', 1, 2,
       '2026-12-01', '2026-12-15', 2026, '2026-12-15'
  FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbPARAMS02 (ID, CLAVE_COMPANIA, CLAVE_SUCURSAL, CLAVE_FORMULARIO, minimo_df, dias_proyecta, Dias_Aplica,
                        UMA_DIARIO, UMA_MENSUAL, UMA_ANUAL)
OVERRIDING SYSTEM VALUE
SELECT 84 + n, empresa, 'CLI', formulario, 248.93, 30.4, '15', 108.57, 3300.53, 39606.36
  FROM calc_clientes_t c
 WHERE NOT EXISTS (SELECT 1 FROM dbPARAMS02 p WHERE p.ID = 84 + c.n);
-- VELNOTRO cobra el comedor por comida (d_59_COMEDOREMPLEADOS_: Cap2 comidas x alimentos).
UPDATE dbPARAMS02 SET alimentos = 35 WHERE ID = 91;
-- CALDENOR: el ISR del finiquito es el de la proyección mensual (CLS_CALDENOR_fin, ISPTProyectaPeriodo 1).
UPDATE dbPARAMS02 SET ispt_proyecta = 1 WHERE ID = 90;

-- ---------------------------------------------------------------------------------------------------------
-- Un trabajador por empresa, ingresado en 2025, con su alta afiliatoria, dos faltas y un préstamo
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbENC77 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha90, txt91, txt92, txt93, cve107, cve109, cve110, cve111,
                     num65, num66, num67, num273, num316, txt123, cve329, cve340, cve342, cve343, fha569, fha578,
                     ANTIGUEDAD, sueldo_mensual, REQUISICION, APLICA_DEV_ISR, Fecha_Antiguedad, num75, TIPO_FACTOR)
SELECT 8500 + n, 8500 + n, '2025-02-01', 'ADMIN', '2025-02-01', paterno, materno, nombre_t, trabajador, 'ADM', 'AUX', 'CLI',
       sd, 0, sdi, sdi, 1.0455, rfc_t, 'CONFIANZA', empresa, 'CC01', 'SI', '2025-02-01', NULL,
       1, 0, 'NO', NULL, '2025-02-01', 8500 + n, 'CONFIANZA'
  FROM calc_clientes_t
ON CONFLICT DO NOTHING;
-- Los de 864 a 875 ingresan el 11 de diciembre de 2026: quedan fuera del reparto de propinas del 1 al 10 que prueba
-- PROGRAMAS_A_Tests, cuyo redondeo por trabajador cambia con cada trabajador más.
UPDATE dbENC77 SET fha90 = '2026-12-11', fha569 = '2026-12-11', Fecha_Antiguedad = '2026-12-11' WHERE cve107 IN ('8641', '8651', '8661', '8671', '8681', '8691', '8701', '8711', '8721', '8731', '8741', '8751');

-- Su tipo de integración CONFIANZA en la empresa (el finiquito, NC620010_01, lee de él los días de aguinaldo,
-- vacaciones y prima por años de antigüedad): las mismas prestaciones que el de la 001 (dbDET4 NUM_DOC 1, de 032).
INSERT INTO dbENC4 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve6, txt4, clave_empresa)
SELECT 8500 + n, 8500 + n, '2026-01-01', 'ADMIN', 'CONFIANZA', 'PERSONAL DE CONFIANZA', empresa FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbDET4 (idDet, NUM_DOC, cve9, num2, num3, num4, num7)
SELECT (8500 + c.n) * 100 + d.cve9, 8500 + c.n, d.cve9, d.num2, d.num3, d.num4, d.num7
  FROM calc_clientes_t c CROSS JOIN dbDET4 d
 WHERE d.NUM_DOC = 1
ON CONFLICT DO NOTHING;

-- Datos de nómina del trabajador (book dbENC73 por dbENC77.num75): su tipo de nómina, 3 (lo lee el finiquito).
INSERT INTO dbENC73 (NUM_DOC, cve116, cve117, txt123)
SELECT 8500 + n, '3', '', rfc_t FROM calc_clientes_t c
 WHERE NOT EXISTS (SELECT 1 FROM dbENC73 x WHERE x.NUM_DOC = 8500 + c.n);

INSERT INTO dbENC89 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve139, txt170, txt230, txt231, clave_empresa)
SELECT 8500 + n, 8500 + n, '2025-02-01', 'ADMIN', trabajador, nombre_t, paterno, materno, empresa FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbDET89 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha188, fha189, cve144, num102, num103, num104, num272)
SELECT 8500 + n, 8500 + n, 8500 + n, '2025-02-01', 'ADMIN', '2025-02-01', '2025-02-01', 'A', sd, 0, sdi, sdi FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbENC97 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve146, txt191, txt192, txt193, clave_empresa)
SELECT 8500 + n, 8500 + n, '2026-12-05', 'ADMIN', trabajador, paterno, materno, nombre_t, empresa FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbDET97 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha194, cve147, txt195, cve148, num106, txt196, fha326, anticipadas)
SELECT 8500 + n, 8500 + n, 8500 + n, '2026-12-05', 'ADMIN', '2026-12-03', 'F', 'FALTA INJUSTIFICADA', '01', 2, 'SIN AVISO',
       '2026-12-04', 'NO'
  FROM calc_clientes_t
ON CONFLICT DO NOTHING;

INSERT INTO dbENC197 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve314, cve315, num305, cve316, num306, num307, num308, cve317, num309, clave_empresa)
SELECT 8500 + n, 8500 + n, '2026-09-01', 'ADMIN', trabajador, '63', 500, '202618', 5000, 3000, 10, 'SI', 6, empresa
  FROM calc_clientes_t
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Conceptos que leen las nueve clases y que no están en el catálogo (cve94: P percepción, D deducción, C de cálculo;
-- descripción: el nombre de la fórmula que lo calcula). Sin ellos CLS_COLLECTION_CONCEPTOS.Item regresa Nothing y la
-- fórmula se detiene.
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbENC49 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve93, txt79, cve94)
SELECT v.id, v.id, '2026-01-01', 'ADMIN', v.clave, v.descripcion, v.tipo
  FROM (VALUES
    (85001, '01A', 'DIVISAS EXTRANJERAS', 'P'),
    (85002, '01B', 'HONORARIOSASIMILABLES', 'P'),
    (85003, '02J', 'DESCANSOXVAC', 'P'),
    (85004, '02Q', 'PERMISOMATRIMONIO', 'P'),
    (85005, '02S', 'PERMISODEFUNSION', 'P'),
    (85006, '02T', 'PERMISO POR HORAS', 'P'),
    (85007, '05A', 'DESC FESTIVO VAC', 'P'),
    (85008, '06A', 'PERMISOSINGOCE', 'P'),
    (85009, '06B', 'PERMISOCONGOCE', 'P'),
    (85010, '07', 'NIVELACIONPUESTO', 'P'),
    (85011, '08', 'DESCDESPENSA', 'P'),
    (85012, '10A', 'HORASDOBLES', 'P'),
    (85013, '12', 'COMPENSACION SALARIO', 'P'),
    (85014, '13A', 'COMPENSACION EJECUTIVA', 'P'),
    (85015, '16', 'DEVOLUCION FONACOT', 'P'),
    (85016, '16A', 'COMPENSACION GRATIFICACION', 'P'),
    (85017, '16B', 'COMPENSACION TEMPORAL', 'P'),
    (85018, '21A', 'P VACACION EJER ANT', 'P'),
    (85019, '24A', 'LIDER DE CALIDAD', 'P'),
    (85020, '27', 'AYUDA RENTA', 'P'),
    (85021, '27B', 'AYUDA GASOLINA', 'P'),
    (85022, '27D', 'AYUDA TRANSPORTE', 'P'),
    (85023, '27E', 'UTILES ESCOLARES', 'P'),
    (85024, '29A', 'DIF DE SALARIO', 'P'),
    (85025, '29B', 'BONO PRODUCTIVIDAD', 'P'),
    (85026, '40B', 'PREMIO PUNTUALIDAD A FIN', 'P'),
    (85027, '41A', 'PREMIO ASISTENCIA A FIN', 'P'),
    (85028, '41B', 'ASISTENCIA PERFECTA', 'P'),
    (85029, '41C', 'PREMIO ASISTENCIA CC FIN', 'P'),
    (85030, '41D', 'PREMIO PRODUCTIVIDAD', 'P'),
    (85031, '41E', 'PRODUCTIVIDAD VENTAS', 'P'),
    (85032, '42A', 'INTERESESFONDOAHORRO', 'P'),
    (85033, '43', 'VALESGASOLINA', 'P'),
    (85034, '43A', 'LIQUIDACIONFONDOAHORROEMPRESA', 'P'),
    (85035, '45A', 'COMPLEMENTOVALES', 'P'),
    (85036, '49Y', 'LIQUIDACIONCAJAAHORRO', 'C'),
    (85037, '49Z', 'LIQUIDACIONINTERESESCAJA', 'C'),
    (85038, '51E', 'COMPLEMENTOSUBSIDIOEMPLEO', 'D'),
    (85039, '51F', 'IVA RETENIDO', 'D'),
    (85040, '51G', 'ISR HONORARIOS', 'D'),
    (85041, '51H', 'ISR RET HON ASIMILABL', 'D'),
    (85042, '51I', 'AJUSTE MENSUAL SUBSIDIO E', 'D'),
    (85043, '51J', 'IVA CAUSADO HONORARIOS', 'D'),
    (85044, '51S', '51S', 'D'),
    (85045, '52D', 'DEVOLUCION IMSS', 'D'),
    (85046, '53B', 'CUOTA SINDICAL DEFUNCION', 'D'),
    (85047, '53C', 'SEGURO DEFUNCION', 'D'),
    (85048, '53D', 'VALES DESPENSA', 'D'),
    (85049, '53E', '53E', 'D'),
    (85050, '56B', 'REMBOLSOINFONAVIT', 'D'),
    (85051, '56C', 'COMPLEMENTOINFONAVIT', 'D'),
    (85052, '57', 'FONACOT', 'D'),
    (85053, '58A', 'SEGURO VIDA CROC', 'D'),
    (85054, '58B', 'OTROS DESCUENTOS SINDICAL', 'D'),
    (85055, '590Z', 'AJUSTE', 'D'),
    (85056, '60', 'COSTO SOCIAL', 'D'),
    (85057, '61A', 'DIAS PAGADOS DE MAS', 'D'),
    (85058, '61B', 'AGUINALDOS PAGADOS DE MAS', 'D'),
    (85059, '62', 'DESCUENTO PRESTAMO FONDO AHORRO', 'D'),
    (85060, '64', 'CAJA DE AHORRO', 'D'),
    (85061, '64A', 'CAJA DE AHORRO DIC', 'D'),
    (85062, '65E', 'OTRAS DEDUCCIONES', 'D'),
    (85063, '65F', 'REPOSICIONTARJETA', 'D'),
    (85064, '65G', 'UNIFORMES', 'D'),
    (85065, '65H', 'POBLADO APOYO', 'D'),
    (85066, '65I', 'CXC HERRAMIENTAS TRAB', 'D'),
    (85067, '65J', 'CXC TURIBONOS', 'D'),
    (85068, '66A', 'CURSO INGLES', 'D'),
    (85069, '66B', 'CURSO FRANCES', 'D'),
    (85070, '66C', 'DESC CALZADO', 'D'),
    (85071, '67', 'HABITACION', 'D'),
    (85072, '67A', 'DEUDORES DIVERSOS', 'D'),
    (85073, '68A', 'DESCUENTO DENTISTA', 'D'),
    (85074, '71', 'DEVOLUCION FONDO AHORRO', 'D'),
    (85075, '71D', 'DESCUENTO CALZADO', 'D'),
    (85076, '72', 'FUNCIONARIOS EMPLEADOS', 'D'),
    (85077, '73', 'CUOTA REPOSICION EQ', 'D'),
    (85078, '74', 'UNIFORMES', 'D'),
    (85079, '75', 'DESCUENTOS COMEDOR', 'D'),
    (85080, '77', 'CUOTA SINDICAL MUSICOS', 'D'),
    (85081, '78', 'ESTACIONAMIENTO', 'D'),
    (85082, '78A', 'PAGO BOLETOS AVION', 'D'),
    (85083, '80', 'AYUDA PRO FAMILIAR', 'D'),
    (85084, '800', '800', 'P'),
    (85085, '81', 'DESCUENTO GAFFETE', 'D'),
    (85086, '81A', 'TARJETA SALUD', 'D'),
    (85087, '81B', 'ANTICIPONOMINA', 'D'),
    (85088, '82', 'RESPONSABILIDAD', 'D'),
    (85089, '82A', 'UNIFORMES', 'D'),
    (85090, '82B', 'GORROS', 'D'),
    (85091, '82C', 'EPO TRAB', 'D'),
    (85092, '82D', 'CUCHILLO', 'D'),
    (85093, '82E', 'TERMOMETR0S', 'D'),
    (85094, '82F', 'VASOS', 'D'),
    (85095, '82G', 'JALADOR', 'D'),
    (85096, '82H', 'MISCELANEO', 'D'),
    (85097, '82I', 'GAFETE', 'D'),
    (85098, '82J', 'CANDADO', 'D'),
    (85099, '82K', 'ALCOHOLIMETRO', 'D'),
    (85100, '83', 'GASTOS MEDICOS MAYORES', 'D'),
    (85101, '83B', 'DTO OFTALMOLOGO', 'D'),
    (85102, '83C', 'DTO DENTISTA', 'D'),
    (85103, '83D', 'TARJETA SALUD', 'D'),
    (85104, '83E', 'LLAMADA TEL', 'D'),
    (85105, '84A', 'LITE SUPPORT', 'D'),
    (85106, '87', 'FONDO FIJO', 'D'),
    (85107, '890Z', 'AJUSTE', 'P'),
    (85108, '90', 'DESC ANTICIPO NOMINA', 'D'),
    (85109, '91', 'DESC ANTICIPO NOMINA', 'D'),
    (85110, '99', 'SOBREGIROFIN', 'D'),
    (85111, 'AYDE', 'DEPORTES', 'C'),
    (85112, 'BIMS', 'BIMS', 'C'),
    (85113, 'CHEQ1', 'MONEDA EXTRANJERA', 'C'),
    (85114, 'DDEF', 'DIASDEFUNSION', 'C'),
    (85115, 'DICG', 'DIASPERMISOCONGOCE', 'C'),
    (85116, 'DINC', 'DIAS INCAPACIDAD', 'C'),
    (85117, 'DIPE', 'DIASPERMISOSINGOCE', 'C'),
    (85118, 'DMAT', 'DIASMATRIMONIO', 'C'),
    (85119, 'DNETO', 'DIASNETOS', 'C'),
    (85120, 'EX33', 'EX33', 'C'),
    (85121, 'EX44', 'EX44', 'C'),
    (85122, 'FINI', 'FINI', 'C'),
    (85123, 'PSGR', 'PREVISIONSOCIALGRAVABLE', 'C'),
    (85124, 'REDO', 'REDONDEO', 'C'),
    (85125, 'SUPE', 'SUPE', 'C'),
    (85126, '17B', 'FESTIVO SINDICAL', 'P'),
    (85127, '76', 'SEGURO VIDA ZURICH', 'D'),
    (85128, '02R', 'AJUSTE FALTAS', 'P'),
    (85129, '28I', 'INTERESES FONDO AHORRO', 'P'),
    (85130, '48', 'INDEM POR RIESGO ENFERMEDAD', 'P'),
    (85131, '60B', 'SEGURO AUTO', 'D'),
    (85132, 'EX40', 'EX40', 'C'),
    (85133, 'EX41', 'EX41', 'C'),
    (85134, 'PSEX', 'PREVISIONSOCIALEXENTA', 'C'),
    (85135, 'PSIN', 'PREVISIONSOCIALINGRESO', 'C')) AS v (id, clave, descripcion, tipo)
 WHERE NOT EXISTS (SELECT 1 FROM dbENC49 c WHERE c.cve93 = v.clave)
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Capturas del periodo que usan deducciones de esas clases: LORVEZA anticipo de sueldo de 1 día (61), SOLVER 1 día
-- pagado de más (65C), VALMEVEL ajuste anual a favor de 150 (51D), WELMEDEX vales de 400 (53), VELNOTRO 10 comidas
-- del comedor (59, Cap2).
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL)
SELECT v.trabajador, v.empresa, '3', v.periodo, v.concepto, v.cap1, v.cap2, 0, 0
  FROM (VALUES ('8511', '851', '202685', '61', 1, 0),
               ('8531', '853', '202687', '65C', 1, 0),
               ('8541', '854', '202688', '51D', -150, 0),
               ('8551', '855', '202689', '53', 400, 0),
               ('8571', '857', '202691', '59', 0, 10)) AS v (trabajador, empresa, periodo, concepto, cap1, cap2)
 WHERE NOT EXISTS (SELECT 1 FROM dbTRABNOMI_ACT n WHERE n.CLAVE_TRABAJADOR = v.trabajador AND n.CLAVE_CONCEPTO = v.concepto
                      AND n.CLAVE_PERIODO = v.periodo);
