-- Segundo formulario del cálculo de nómina de CALCULO.exe (001 NC510011 clave 51 / NC520011 clave 52 -> 002
-- CLS_CALCULO): la clase de cliente CLS_DALVOBEX (CLAVE_FORMULARIO 'DALVOBEX'), sobre las tablas y procedimientos
-- de 030_espirit.sql y 080_calculo.sql, en una empresa aparte (003) para que la 001 de NOMINABASE quede igual.
-- Se agregan:
--   empresa 003 (dbENC102) con su sucursal SLT (dbENC7); tipo de nómina 3 quincenal de la 003 (dbENC46, tabla de
--   ISR 55) con su periodo abierto 202684 (dbDET46: 1 al 15 de diciembre de 2026, 15 días, parámetros del periodo
--   23 de dbENC45); el renglón de parámetros 84 de dbPARAMS02 (empresa 003, sucursal SLT, CLAVE_FORMULARIO
--   'DALVOBEX'); dos trabajadores de la 003 (dbENC77 3001 sueldo diario 400, 3002 sueldo diario 1,000) con su alta
--   afiliatoria (dbENC89/dbDET89); y la captura del concepto 25 (BENEFICIO 2009 de DALVOBEX: Cap1 = porcentaje
--   del sueldo) del 3002 en dbTRABNOMI_ACT.
--   Las claves de concepto que lee CLS_DALVOBEX y que el catálogo de 080 no tiene (dbENC49, CVE_ENC 84001..):
--   sin ellas CLS_COLLECTION_CONCEPTOS.Item regresa Nothing y la fórmula se detiene.
SET search_path = espirit, compat, public;

INSERT INTO dbENC102 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve153, txt204, txt205) VALUES
    (8401, 8401, '2026-01-01', 'ADMIN', '003', 'EMPRESA FORMULARIO DALVOBEX SA DE CV', 'EFD010101GH5')
ON CONFLICT DO NOTHING;

INSERT INTO dbENC7 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve16, txt12, clave_empresa, txt163) VALUES
    (8401, 8401, '2026-01-01', 'ADMIN', 'SLT', 'SALTILLO', '003', '')
ON CONFLICT DO NOTHING;

-- Tipo de nómina 3, quincenal, de la empresa 003; periodo actual 202684.
INSERT INTO dbENC46 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, txt60, txt61, cve63, CATEGORIA, clave_empresa, tabla_ispt) VALUES
    (8401, 8401, '2026-01-01', 'ADMIN', 'QUINCENAL DALVOBEX', '202684', '3', 'QUINCENAL', '003', '55')
ON CONFLICT DO NOTHING;

INSERT INTO dbDET46 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve64, fha64, fha65, num48, num49, txt388, num280, num281, fha538, fha539, Ejercicio, Fecha_Pago) VALUES
    (8401, 8401, 8401, '2026-01-01', 'ADMIN', '202684', '2026-12-01', '2026-12-15', 15, 23, 'ABIERTO', 1, 2, '2026-11-26', '2026-12-10', 2026, '2026-12-15')
ON CONFLICT DO NOTHING;

-- Parámetros del cálculo de la empresa 003 / sucursal SLT: formulario DALVOBEX (CLS_CALCULO elige CLS_DALVOBEX).
INSERT INTO dbPARAMS02 (ID, CLAVE_COMPANIA, CLAVE_SUCURSAL, CLAVE_FORMULARIO, minimo_df, dias_proyecta, Dias_Aplica,
                        UMA_DIARIO, UMA_MENSUAL, UMA_ANUAL)
OVERRIDING SYSTEM VALUE
SELECT 84, '003', 'SLT', 'DALVOBEX', 248.93, 30.4, '15', 108.57, 3300.53, 39606.36
 WHERE NOT EXISTS (SELECT 1 FROM dbPARAMS02 WHERE ID = 84);

-- Trabajadores de la 003: 3001 (sueldo diario 400) y 3002 (sueldo diario 1,000), ingresados en 2025.
INSERT INTO dbENC77 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha90, txt91, txt92, txt93, cve107, cve109, cve110, cve111,
                     num65, num66, num67, num273, num316, txt123, cve329, cve340, cve342, cve343, fha569, fha578,
                     ANTIGUEDAD, sueldo_mensual, REQUISICION, APLICA_DEV_ISR, Fecha_Antiguedad) VALUES
    (8401, 8401, '2025-02-01', 'ADMIN', '2025-02-01', 'RAMIREZ', 'SOTO', 'LUIS', '3001', 'ADM', 'AUX', 'SLT',
     400, 0, 418.19, 418.19, 1.0455, 'RASL880404GH6', 'CONFIANZA', '003', 'CC01', 'SI', '2025-02-01', NULL,
     1, 12160, 'NO', NULL, '2025-02-01'),
    (8402, 8402, '2025-02-01', 'ADMIN', '2025-02-01', 'TORRES', 'VEGA', 'ANA', '3002', 'ADM', 'GER', 'SLT',
     1000, 0, 1045.48, 1045.48, 1.0455, 'TOVA870505JK7', 'CONFIANZA', '003', 'CC01', 'SI', '2025-02-01', NULL,
     1, 30400, 'NO', NULL, '2025-02-01')
ON CONFLICT DO NOTHING;

INSERT INTO dbENC89 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve139, txt170, txt230, txt231, clave_empresa) VALUES
    (8401, 8401, '2025-02-01', 'ADMIN', '3001', 'LUIS', 'RAMIREZ', 'SOTO', '003'),
    (8402, 8402, '2025-02-01', 'ADMIN', '3002', 'ANA', 'TORRES', 'VEGA', '003')
ON CONFLICT DO NOTHING;

INSERT INTO dbDET89 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha188, fha189, cve144, num102, num103, num104, num272) VALUES
    (8401, 8401, 8401, '2025-02-01', 'ADMIN', '2025-02-01', '2025-02-01', 'A', 400, 0, 418.19, 418.19),
    (8402, 8402, 8402, '2025-02-01', 'ADMIN', '2025-02-01', '2025-02-01', 'A', 1000, 0, 1045.48, 1045.48)
ON CONFLICT DO NOTHING;

-- Conceptos que lee CLS_DALVOBEX y que no están en el catálogo (cve94: P percepción, D deducción, C de cálculo).
INSERT INTO dbENC49 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve93, txt79, cve94)
SELECT v.id, v.id, '2026-01-01', 'ADMIN', v.clave, v.descripcion, v.tipo
  FROM (VALUES
    (84001, '13', 'GRATIFICACIONES', 'P'),
    (84002, '14', 'RETROACTIVO', 'P'),
    (84003, '23', 'BONO CUMPLIMIENTO', 'P'),
    (84004, '24', 'BONO EXITO', 'P'),
    (84005, '25', 'BENEFICIO 2009', 'P'),
    (84006, '31B', 'GARANTIA PTU', 'P'),
    (84007, '32B', 'GRATIF RETIRO', 'P'),
    (84008, '44B', 'DEVOLUCION FONDO AHORRO TRABAJADOR', 'P'),
    (84009, '44C', 'DEVOLUCION FONDO AHORRO EMPRESA', 'P'),
    (84010, '54B', 'DEV FONDO AHORRO', 'P'),
    (84011, '54C', 'DEV FONDO AHORRO', 'P'),
    (84012, '54D', 'DEV FONDO AHORRO', 'P'),
    (84013, '65A', 'ANTICIPO DE SUELDO', 'D'),
    (84014, '65B', 'LLEGADAS TARDE', 'D'),
    (84015, '65C', 'AYUDA FUNERAL', 'D'),
    (84016, '65D', 'LLEGADA TARDE', 'D'),
    (84017, '69', 'CONSUMO RESTAURANT', 'D'),
    (84018, '70', 'DESCUENTO DESPENSA', 'D'),
    (84019, '79', 'TINTORERIA', 'D'),
    (84020, 'AJUS', 'AJUSTES', 'D'),
    (84021, 'DIAS', 'DIAS VACACIONES', 'C'),
    (84022, 'PROAG', 'PROVISION AGUINALDO', 'C'),
    (84023, 'PROVAC', 'PROVISION VACACIONES', 'C'),
    (84024, 'SUBN', 'SUBN', 'C')) AS v (id, clave, descripcion, tipo)
 WHERE NOT EXISTS (SELECT 1 FROM dbENC49 c WHERE c.cve93 = v.clave)
ON CONFLICT DO NOTHING;

-- Captura de prueba: al 3002 se le paga el 10 % de su sueldo como concepto 25 (BENEFICIO 2009).
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL)
SELECT '3002', '003', '3', '202684', '25', 10, 0, 0, 0
 WHERE NOT EXISTS (SELECT 1 FROM dbTRABNOMI_ACT n WHERE n.CLAVE_TRABAJADOR = '3002' AND n.CLAVE_CONCEPTO = '25');
