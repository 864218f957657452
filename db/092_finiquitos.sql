-- Lo que FINIQUITOS (026) pide a la base del sistema (esquema espirit) y no estaba en db/:
--   dbFINIQUITOS   encabezado del finiquito (columnas que lee CLS_FINIQUITO.LoadFiniquito y las que GarreVel
--                  agrega: FECHA_PAGO, UUID, TOTAL_PAGO, ESTADO_CALCULO, ...); ACTIVO 0 = cerrado (así lo consulta
--                  NC630010: F.ACTIVO = 0), FECHA_TIMBRADO el timbrado del recibo.
--   dbENC199       tipos de finiquito (cve331 = clave, NC600010 borra por ella).
--   dbENC200       causas de separación (cve332 clave, txt547 descripción; NC610010 / NC610010_01, folio por
--                  dbCONF_BLOQ bloque 200).
--   sp_CLS_FINIQUITO_ValidaCierreFiniquito_(@ID_FINIQUITO)                       -> CERRADO ('SI'/'NO')
--   sp_CLS_FINIQUITO_ValidaTimbradoFiniquito_(@ID_FINIQUITO)                     -> TIMBRADO ('SI'/'NO')
--   sp_CLS_FINIQUITO_ValidaConceptosFiniquitos_(@ID_FINIQUITO)                   -> EXISTE ('SI' si hay conceptos de saldo)
--   sp_CLS_FINIQUITO_GetFiniquitosActivosEmpresa_(@CVEEMPRESA, @CALCULADOS)      listado de NC620010 (abiertos;
--                              CALCULADOS 'NO' deja solo los que aún no se calculan)
--   sp_CLS_FINIQUITO_GetFiniquitosDefinitivosPorEmpresa_(@CVEEMPRESA, @FILTRO)   listado de NC640010 (abiertos con
--                              estado de cálculo "Definitivo", listos para cerrar)
--   sp_CLS_FINIQUITO_GetSaldosByTrabajador_(@CVEEMPRESA, @CLAVE_TRABAJADOR)      pestaña de saldos de NC620010_01
--   sp_MOD_FUNCIONES_GetTipoFiniquitos_(@FILTRO)                                 catálogo de NC600010
--   sp_CLS_CATALOGOS_GetCatalogoLiquidaciones_()        tipos de finiquito para los combos (CLAVE_FINIQUITO / NOMBRE) y las
--                              reglas que lee CLS_FINIQUITO.GetConfiguracionFiniquito
--   sp_CLS_CATALOGOS_GetCatalogoCausasRenuncia_()       causas de separación (CLAVE_CAUSA / NOMBRE)
--   sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcel_Pfl_(@USUARIO, @CVEEMPRESA, @TIPONOMINA)   tipos de nómina de
--                              la empresa (NC650010); 'T' = todos
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

CREATE TABLE IF NOT EXISTS dbFINIQUITOS (
    ID                 serial PRIMARY KEY,
    CLAVE_TRABAJADOR   citext NOT NULL DEFAULT '',
    nombre             citext NOT NULL DEFAULT '',
    rfc                citext NOT NULL DEFAULT '',
    CLAVE_COMPANIA     citext NOT NULL DEFAULT '',
    CLAVE_SUCURSAL     citext NOT NULL DEFAULT '',
    CLAVE_CENTRO       citext NOT NULL DEFAULT '',
    CLAVE_DEPTO        citext NOT NULL DEFAULT '',
    CLAVE_PUESTO       citext NOT NULL DEFAULT '',
    fecha_ingreso      timestamp NULL,
    fecha_baja         timestamp NULL,
    fecha_aplicacion   timestamp NULL,
    FECHA_PAGO         timestamp NULL,
    tipo_factor        citext NOT NULL DEFAULT '',
    factor_integracion float NOT NULL DEFAULT 0,
    salario_diario     float NOT NULL DEFAULT 0,
    salario_integrado  float NOT NULL DEFAULT 0,
    percepcion_mes     float NOT NULL DEFAULT 0,
    ispt_mes           float NOT NULL DEFAULT 0,
    cheque             float NOT NULL DEFAULT 0,
    CLAVE_FINIQUITO    citext NOT NULL DEFAULT '',
    CLAVE_CAUSA        citext NOT NULL DEFAULT '',
    considera_nomina   boolean NOT NULL DEFAULT false,
    liquida_Saldos     citext NOT NULL DEFAULT 'NO',
    calculado          citext NOT NULL DEFAULT '',
    historial_vig      citext NOT NULL DEFAULT 'NO',
    categoria_con      citext NOT NULL DEFAULT 'NORMAL',
    CON_FIJOS          int NOT NULL DEFAULT 0,
    MODO               citext NOT NULL DEFAULT 'MANUAL',
    TOTAL_PAGO         numeric(18,2) NOT NULL DEFAULT 0,
    UUID               citext NOT NULL DEFAULT '',
    FECHA_TIMBRADO     timestamp NULL,
    ESTADO_CALCULO     citext NOT NULL DEFAULT '',
    CAT_PAGO           int NOT NULL DEFAULT 0,
    ACTIVO             int NOT NULL DEFAULT 1
);

CREATE TABLE IF NOT EXISTS dbENC199 (
    CVE_ENC          serial PRIMARY KEY,
    NUM_DOC          int NULL,
    cve331           citext NOT NULL,
    descripcion      citext NOT NULL DEFAULT '',
    dias_fijos       float NOT NULL DEFAULT 0,
    meses_fijos      float NOT NULL DEFAULT 0,
    importe_fijo     float NOT NULL DEFAULT 0,
    prima_antiguedad float NOT NULL DEFAULT 0,
    dias_var         float NOT NULL DEFAULT 0,
    meses_var        float NOT NULL DEFAULT 0,
    importe_var      float NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS dbENC200 (
    CVE_ENC          int NOT NULL PRIMARY KEY,
    NUM_DOC          int NULL,
    cve332           citext NOT NULL DEFAULT '',
    txt547           citext NOT NULL DEFAULT ''
);

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_ValidaCierreFiniquito_(id_finiquito int)
RETURNS TABLE (CERRADO citext)
LANGUAGE sql STABLE AS $f$
    SELECT COALESCE((SELECT CASE WHEN f.ACTIVO = 0 THEN 'SI' ELSE 'NO' END FROM dbFINIQUITOS f WHERE f.ID = $1), 'NO')::citext
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_ValidaTimbradoFiniquito_(id_finiquito int)
RETURNS TABLE (TIMBRADO citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM dbFINIQUITOS f WHERE f.ID = $1 AND f.UUID <> '') THEN 'SI' ELSE 'NO' END)::citext
$f$;

-- Sin tabla de detalle de finiquito en db/ todavía: ningún finiquito tiene conceptos de saldo.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_ValidaConceptosFiniquitos_(id_finiquito int)
RETURNS TABLE (EXISTE citext)
LANGUAGE sql STABLE AS $f$ SELECT 'NO'::citext $f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitosDefinitivosPorEmpresa_(cveempresa citext, filtro citext)
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, nombre citext, rfc citext, fecha_baja timestamp, fecha_pago timestamp,
               TOTAL_PAGO numeric, MODO citext)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID, f.CLAVE_TRABAJADOR, f.nombre, f.rfc, f.fecha_baja, f.FECHA_PAGO, f.TOTAL_PAGO, f.MODO
      FROM dbFINIQUITOS f
     WHERE f.CLAVE_COMPANIA = $1 AND f.ACTIVO <> 0 AND f.ESTADO_CALCULO = 'Definitivo'
       AND f.CLAVE_TRABAJADOR LIKE $2 || '%'
     ORDER BY f.CLAVE_TRABAJADOR
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitosActivosEmpresa_(cveempresa citext, calculados citext)
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, nombre citext, rfc citext, fecha_baja timestamp, fecha_Aplicacion timestamp,
               fecha_pago timestamp, TOTAL_PAGO numeric, MODO citext, CATEGORIA citext, ESTADO_CALCULO citext)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID, f.CLAVE_TRABAJADOR, f.nombre, f.rfc, f.fecha_baja, f.fecha_aplicacion, f.FECHA_PAGO, f.TOTAL_PAGO,
           f.MODO, f.categoria_con, f.ESTADO_CALCULO
      FROM dbFINIQUITOS f
     WHERE f.CLAVE_COMPANIA = $1 AND f.ACTIVO <> 0 AND ($2 <> 'NO' OR f.calculado <> 'SI')
     ORDER BY f.CLAVE_TRABAJADOR
$f$;

-- Sin tabla de saldos de préstamos en db/ todavía: la pestaña queda vacía.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetSaldosByTrabajador_(cveempresa citext, clave_trabajador citext)
RETURNS TABLE (FECHA timestamp, CLAVE_CONCEPTO citext, txt79 citext, IMPORTE float, DESCUENTO float, SALDO float,
               DESCRIPCION citext)
LANGUAGE sql STABLE AS $f$
    SELECT NULL::timestamp, NULL::citext, NULL::citext, 0::float, 0::float, 0::float, NULL::citext WHERE false
$f$;

CREATE OR REPLACE FUNCTION sp_MOD_FUNCIONES_GetTipoFiniquitos_(filtro citext)
RETURNS TABLE (NUM_DOC int, CLAVE_FINIQUITO citext, descripcion citext, dias_fijos float, meses_fijos float,
               importe_fijo float, prima_antiguedad float, dias_var float, meses_var float, importe_var float)
LANGUAGE sql STABLE AS $f$
    SELECT t.NUM_DOC, t.cve331, t.descripcion, t.dias_fijos, t.meses_fijos, t.importe_fijo, t.prima_antiguedad,
           t.dias_var, t.meses_var, t.importe_var
      FROM dbENC199 t
     WHERE t.cve331 LIKE $1 || '%'
     ORDER BY t.cve331
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoLiquidaciones_()
RETURNS TABLE (CLAVE_FINIQUITO citext, NOMBRE citext, dias_fijos float, meses_fijos float, importe_fijo float,
               prima_antiguedad float, dias_var float, meses_var float, importe_var float)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve331, t.descripcion, t.dias_fijos, t.meses_fijos, t.importe_fijo, t.prima_antiguedad,
           t.dias_var, t.meses_var, t.importe_var
      FROM dbENC199 t ORDER BY t.cve331
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoCausasRenuncia_()
RETURNS TABLE (CLAVE_CAUSA citext, NOMBRE citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve332, c.txt547 FROM dbENC200 c WHERE COALESCE(c.NUM_DOC, 1) > 0 ORDER BY c.cve332
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcel_Pfl_(usuario citext, cveempresa citext, tiponomina citext)
RETURNS TABLE (CLAVE_NOMINA citext, descripcion citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve63, e.txt60, e.cve63 || ' - ' || e.txt60 FROM dbENC46 e
     WHERE e.NUM_DOC > 0 AND e.clave_empresa = $2 AND ($3 = 'T' OR e.cve63 = $3) ORDER BY e.cve63
$f$;
