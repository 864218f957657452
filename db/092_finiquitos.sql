-- Lo que FINIQUITOS (026) pide a la base del sistema (esquema espirit):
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
--   dbFINIQUITOS_DET  conceptos del finiquito (CLS_FINIQUITO.UpdateFiniquitoDetalle / GetFiniquitoDetalle)
--   dbFINIQUITOS_ENLINEA  finiquito abierto en pantalla por un usuario (CLS_TRABAJADOR.Get/ExitFiniquitoenLinea)
--   dbREQFINIQUITOS / dbREQRESFINIQUITO  finiquitos de requisiciones de personal y sus conceptos (038)
-- Ciclo de un finiquito: Insert (calculado 'NO', pendiente de cálculo) -> cálculo (002 CLS_FINIQUITO.CalculoFiniquito:
-- conceptos capturados fijos de la nómina, detalle, MarcaFiniquito '') -> estado "Definitivo" (NC640010 lo lista) ->
-- cierre (ACTIVO 0, TOTAL_PAGO = PERC - DEDU, el detalle se suma a los acumulados dbTrabAcum_M/_B/_A del mes y bimestre de
-- la fecha de aplicación y a la columna Finiquito del anual, y el trabajador queda de baja) -> desacumular
-- (sp_FIN_Desacumula_Finiquito_byID_: resta lo mismo, reabre el finiquito y reactiva al trabajador).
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
    ESTADO_CALCULO     citext NOT NULL DEFAULT 'Previo',
    CAT_PAGO           int NOT NULL DEFAULT 0,
    ACTIVO             int NOT NULL DEFAULT 1,
    NETO_EN_CERO       int NOT NULL DEFAULT 0,
    USUARIO            citext NULL,
    FECHA_CIERRE       timestamp NULL
);

CREATE TABLE IF NOT EXISTS dbFINIQUITOS_DET (
    ID               serial PRIMARY KEY,
    ID_FINIQUITO     int NOT NULL,
    CLAVE_CONCEPTO   citext NOT NULL,
    cap1             float NOT NULL DEFAULT 0,
    cap2             float NOT NULL DEFAULT 0,
    cap3             float NOT NULL DEFAULT 0,
    total            float NOT NULL DEFAULT 0,
    exento           float NOT NULL DEFAULT 0,
    saldo            float NOT NULL DEFAULT 0,
    capturado        boolean NOT NULL DEFAULT false,
    ID_PRESTAMO      int NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS dbFINIQUITOS_ENLINEA (
    ID               int NOT NULL PRIMARY KEY,
    CLAVE_TRABAJADOR citext NOT NULL,
    USUARIO          citext NOT NULL,
    OPCION           citext NOT NULL DEFAULT '',
    FECHA            timestamp NOT NULL DEFAULT now()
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
    CVE_ENC          serial PRIMARY KEY,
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

-- Conceptos de tipo saldo (préstamos) en el detalle: los que llevan ID_PRESTAMO.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_ValidaConceptosFiniquitos_(id_finiquito int)
RETURNS TABLE (EXISTE citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM dbFINIQUITOS_DET d WHERE d.ID_FINIQUITO = $1 AND d.ID_PRESTAMO <> 0)
                 THEN 'SI' ELSE 'NO' END)::citext
$f$;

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

-- @CALCULADOS '' (NC620010 "Calculados"): los ya calculados; 'NO' ("Pendientes de Calculo"): los que esperan cálculo.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitosActivosEmpresa_(cveempresa citext, calculados citext)
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, nombre citext, rfc citext, fecha_baja timestamp, fecha_Aplicacion timestamp,
               fecha_pago timestamp, TOTAL_PAGO numeric, MODO citext, CATEGORIA citext, ESTADO_CALCULO citext)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID, f.CLAVE_TRABAJADOR, f.nombre, f.rfc, f.fecha_baja, f.fecha_aplicacion, f.FECHA_PAGO, f.TOTAL_PAGO,
           f.MODO, f.categoria_con, f.ESTADO_CALCULO
      FROM dbFINIQUITOS f
     WHERE f.CLAVE_COMPANIA = $1 AND f.ACTIVO <> 0 AND (CASE WHEN $2 = 'NO' THEN f.calculado = 'NO' ELSE f.calculado <> 'NO' END)
     ORDER BY f.CLAVE_TRABAJADOR
$f$;

-- La base no guarda saldos de préstamos: la pestaña de saldos queda vacía.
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

-- NC650010 muestra NOMBRE; NC620010_01 busca y muestra descripcion.
DROP FUNCTION IF EXISTS sp_CLS_CATALOGOS_GetCatalogoLiquidaciones_();
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoLiquidaciones_()
RETURNS TABLE (CLAVE_FINIQUITO citext, NOMBRE citext, descripcion citext, dias_fijos float, meses_fijos float, importe_fijo float,
               prima_antiguedad float, dias_var float, meses_var float, importe_var float)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve331, t.descripcion, t.descripcion, t.dias_fijos, t.meses_fijos, t.importe_fijo, t.prima_antiguedad,
           t.dias_var, t.meses_var, t.importe_var
      FROM dbENC199 t ORDER BY t.cve331
$f$;

DROP FUNCTION IF EXISTS sp_CLS_CATALOGOS_GetCatalogoCausasRenuncia_();
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoCausasRenuncia_()
RETURNS TABLE (CLAVE_CAUSA citext, NOMBRE citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve332, c.txt547, c.txt547 FROM dbENC200 c WHERE COALESCE(c.NUM_DOC, 1) > 0 ORDER BY c.cve332
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcel_Pfl_(usuario citext, cveempresa citext, tiponomina citext)
RETURNS TABLE (CLAVE_NOMINA citext, descripcion citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve63, e.txt60, e.cve63 || ' - ' || e.txt60 FROM dbENC46 e
     WHERE e.NUM_DOC > 0 AND e.clave_empresa = $2 AND ($3 = 'T' OR e.cve63 = $3) ORDER BY e.cve63
$f$;

-- Requisición de personal (NC660010 / NC660010_01 por 038 CLS_RequisicionFiniquitoDAL / CLS_RequisicionResFiniquitoDAL):
-- el finiquito que se prevé para el trabajador de una requisición y sus conceptos capturados.
CREATE TABLE IF NOT EXISTS dbREQFINIQUITOS (
    ID                 serial PRIMARY KEY,
    CLAVE_TRABAJADOR   citext NOT NULL DEFAULT '',
    nombre             citext NULL,
    rfc                citext NULL,
    CLAVE_COMPANIA     citext NULL,
    CLAVE_SUCURSAL     citext NULL,
    CLAVE_CENTRO       citext NULL,
    CLAVE_DEPTO        citext NULL,
    CLAVE_PUESTO       citext NULL,
    tipo_factor        citext NULL,
    factor_integracion float NULL,
    salario_diario     float NULL,
    salario_integrado  float NULL,
    percepcion_mes     float NULL,
    ispt_mes           float NULL,
    fecha_ingreso      timestamp NULL,
    fecha_baja         timestamp NULL,
    fecha_aplicacion   timestamp NULL,
    CLAVE_FINIQUITO    citext NULL,
    CLAVE_CAUSA        citext NULL,
    cheque             float NULL,
    considera_nomina   boolean NULL,
    activo             boolean NOT NULL DEFAULT true,
    LIQUIDA_SALDOS     citext NULL,
    CALCULADO          citext NULL,
    historial_vig      citext NULL,
    operacion          citext NULL,
    MODO               citext NULL,
    sueldo_var         float NULL
);

CREATE TABLE IF NOT EXISTS dbREQRESFINIQUITO (
    ID               serial PRIMARY KEY,
    ID_FINIQUITO     int NOT NULL,
    CLAVE_CONCEPTO   citext NOT NULL,
    CAP1             float NOT NULL DEFAULT 0,
    CAP2             float NOT NULL DEFAULT 0,
    CAP3             float NOT NULL DEFAULT 0,
    TOTAL            float NOT NULL DEFAULT 0,
    EXENTO           float NOT NULL DEFAULT 0,
    CAPTURADO        boolean NOT NULL DEFAULT false,
    ID_PRESTAMO      int NOT NULL DEFAULT 0
);

-- ---------------------------------------------------------------------------------------------------------
-- Alta, cambio, detalle, marca, cierre y borrado (CLS_FINIQUITO de 002)
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_InsertFiniquito_(clave_trabajador citext, nombre citext DEFAULT '',
    rfc citext DEFAULT '', clave_compania citext DEFAULT '', clave_sucursal citext DEFAULT '', clave_centro citext DEFAULT '',
    clave_depto citext DEFAULT '', clave_puesto citext DEFAULT '', tipo_factor citext DEFAULT '', factor_integracion float DEFAULT 0,
    salario_diario float DEFAULT 0, salario_integrado float DEFAULT 0, percepcion_mes float DEFAULT 0, ispt_mes float DEFAULT 0,
    fecha_ingreso timestamp DEFAULT NULL, fecha_baja timestamp DEFAULT NULL, clave_finiquito citext DEFAULT '',
    clave_causa citext DEFAULT '', considera_nomina boolean DEFAULT false, fecha_aplicacion timestamp DEFAULT NULL,
    usuario citext DEFAULT '', liquida citext DEFAULT 'NO', histvig citext DEFAULT 'NO', operacion citext DEFAULT '',
    modo citext DEFAULT 'MANUAL', cheque float DEFAULT 0, categoria citext DEFAULT 'NORMAL', confijos int DEFAULT 0,
    fecha_pago timestamp DEFAULT NULL, estado_calculo citext DEFAULT 'Previo', cat_pago int DEFAULT 0)
RETURNS TABLE (ID int)
LANGUAGE sql AS $f$
    INSERT INTO dbFINIQUITOS (CLAVE_TRABAJADOR, nombre, rfc, CLAVE_COMPANIA, CLAVE_SUCURSAL, CLAVE_CENTRO, CLAVE_DEPTO,
           CLAVE_PUESTO, tipo_factor, factor_integracion, salario_diario, salario_integrado, percepcion_mes, ispt_mes,
           fecha_ingreso, fecha_baja, CLAVE_FINIQUITO, CLAVE_CAUSA, considera_nomina, fecha_aplicacion, USUARIO,
           liquida_Saldos, historial_vig, MODO, cheque, categoria_con, CON_FIJOS, FECHA_PAGO, ESTADO_CALCULO, CAT_PAGO,
           calculado)
    VALUES (trim($1), coalesce(trim($2), ''), coalesce(trim($3), ''), coalesce(trim($4), ''), coalesce(trim($5), ''),
            coalesce(trim($6), ''), coalesce(trim($7), ''), coalesce(trim($8), ''), coalesce(trim($9), ''),
            coalesce($10, 0), coalesce($11, 0), coalesce($12, 0), coalesce($13, 0), coalesce($14, 0), $15, $16,
            coalesce(trim($17), ''), coalesce(trim($18), ''), coalesce($19, false), $20, $21, coalesce($22, 'NO'),
            coalesce($23, 'NO'), coalesce(nullif($25, ''), 'MANUAL'), coalesce($26, 0), coalesce(nullif($27, ''), 'NORMAL'),
            coalesce($28, 0), $29, coalesce(nullif($30, ''), 'Previo'), coalesce($31, 0), 'NO')
    RETURNING dbFINIQUITOS.ID
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_UpdateFiniquito_(id_finiquito int, tipo_factor citext DEFAULT '',
    factor_integracion float DEFAULT 0, salario_diario float DEFAULT 0, salario_integrado float DEFAULT 0,
    percepcion_mes float DEFAULT 0, ispt_mes float DEFAULT 0, fecha_ingreso timestamp DEFAULT NULL,
    fecha_baja timestamp DEFAULT NULL, clave_finiquito citext DEFAULT '', clave_causa citext DEFAULT '',
    considera_nomina boolean DEFAULT false, fecha_aplicacion timestamp DEFAULT NULL, usuario citext DEFAULT '',
    liquida citext DEFAULT 'NO', histvig citext DEFAULT 'NO', operacion citext DEFAULT '', modo citext DEFAULT 'MANUAL',
    cheque float DEFAULT 0, categoria citext DEFAULT 'NORMAL', confijos int DEFAULT 0, fecha_pago timestamp DEFAULT NULL,
    estado_calculo citext DEFAULT 'Previo', cat_pago int DEFAULT 0)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbFINIQUITOS SET tipo_factor = coalesce(trim($2), ''), factor_integracion = coalesce($3, 0),
           salario_diario = coalesce($4, 0), salario_integrado = coalesce($5, 0), percepcion_mes = coalesce($6, 0),
           ispt_mes = coalesce($7, 0), fecha_ingreso = $8, fecha_baja = $9, CLAVE_FINIQUITO = coalesce(trim($10), ''),
           CLAVE_CAUSA = coalesce(trim($11), ''), considera_nomina = coalesce($12, false), fecha_aplicacion = $13,
           USUARIO = $14, liquida_Saldos = coalesce($15, 'NO'), historial_vig = coalesce($16, 'NO'),
           MODO = coalesce(nullif($18, ''), MODO), cheque = coalesce($19, 0),
           categoria_con = coalesce(nullif($20, ''), 'NORMAL'), CON_FIJOS = coalesce($21, 0),
           FECHA_PAGO = coalesce($22, FECHA_PAGO), ESTADO_CALCULO = coalesce(nullif($23, ''), 'Previo'),
           CAT_PAGO = coalesce($24, 0)
     WHERE dbFINIQUITOS.ID = $1 AND ACTIVO <> 0
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquito_(id_finiquito int)
RETURNS SETOF dbFINIQUITOS
LANGUAGE sql STABLE AS $f$ SELECT * FROM dbFINIQUITOS f WHERE f.ID = $1 $f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitoDetalle_(id_finiquito int)
RETURNS TABLE (ID int, CLAVE_CONCEPTO citext, cap1 float, cap2 float, cap3 float, total float, exento float,
               capturado boolean, ID_PRESTAMO int)
LANGUAGE sql STABLE AS $f$
    SELECT d.ID, d.CLAVE_CONCEPTO, d.cap1, d.cap2, d.cap3, d.total, d.exento, d.capturado, d.ID_PRESTAMO
      FROM dbFINIQUITOS_DET d WHERE d.ID_FINIQUITO = $1 ORDER BY d.ID
$f$;

-- Antes de calcular sólo cuenta lo capturado: los totales parten de cero (las fórmulas acumulan PGR1, EXEN, ...).
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitoDetalleByCalculo_(id_finiquito int)
RETURNS TABLE (ID int, CLAVE_CONCEPTO citext, cap1 float, cap2 float, cap3 float, total float, exento float,
               capturado boolean, ID_PRESTAMO int)
LANGUAGE sql STABLE AS $f$
    SELECT d.ID, d.CLAVE_CONCEPTO, d.cap1, d.cap2, d.cap3, 0::float, 0::float, d.capturado, d.ID_PRESTAMO
      FROM dbFINIQUITOS_DET d
     WHERE d.ID_FINIQUITO = $1 AND (d.capturado OR d.cap1 <> 0 OR d.cap2 <> 0 OR d.cap3 <> 0)
     ORDER BY d.ID
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_DeleteFiniquitoDetalle_(id_finiquito int)
RETURNS void
LANGUAGE sql AS $f$ DELETE FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = $1 $f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_UpdateFiniquitoDetalle_(id_finiquito int, clave_concepto citext, cap1 float,
    cap2 float, cap3 float, total float, exento float, saldo float DEFAULT 0, capturado boolean DEFAULT false,
    id_prestamo int DEFAULT 0)
RETURNS void
LANGUAGE sql AS $f$
    INSERT INTO dbFINIQUITOS_DET (ID_FINIQUITO, CLAVE_CONCEPTO, cap1, cap2, cap3, total, exento, saldo, capturado, ID_PRESTAMO)
    VALUES ($1, trim($2), coalesce($3, 0), coalesce($4, 0), coalesce($5, 0), round(coalesce($6, 0)::numeric, 2),
            round(coalesce($7, 0)::numeric, 2), coalesce($8, 0), coalesce($9, false), coalesce($10, 0))
$f$;

-- Un finiquito cerrado no se borra.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_DeleteFiniquito_(id_finiquito int)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbFINIQUITOS_DET d USING dbFINIQUITOS f WHERE d.ID_FINIQUITO = f.ID AND f.ID = $1 AND f.ACTIVO <> 0;
    DELETE FROM dbFINIQUITOS_ENLINEA WHERE ID = $1;
    DELETE FROM dbFINIQUITOS WHERE ID = $1 AND ACTIVO <> 0;
$f$;

-- @VALOR 'NO': hay cambios sin calcular (no se imprime ni se cierra); '' recién calculado.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_MarcaFiniquito_(id_finiquito int, valor citext)
RETURNS void
LANGUAGE sql AS $f$ UPDATE dbFINIQUITOS SET calculado = coalesce(trim($2), '') WHERE ID = $1 $f$;

-- PERC - DEDU del detalle en cero: NETO_EN_CERO = 1.
CREATE OR REPLACE FUNCTION sp_CLS_CONCEPTOS_FiniquitosNetosCeros_(id int)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbFINIQUITOS f SET NETO_EN_CERO =
           (CASE WHEN round(coalesce((SELECT sum(CASE d.CLAVE_CONCEPTO WHEN 'PERC' THEN d.total WHEN 'DEDU' THEN -d.total ELSE 0 END)
                                       FROM dbFINIQUITOS_DET d WHERE d.ID_FINIQUITO = f.ID), 0)::numeric, 2) = 0 THEN 1 ELSE 0 END)
     WHERE f.ID = $1
$f$;

-- Suma (@signo 1) o resta (-1) el detalle del finiquito a los acumulados del trabajador: mes y bimestre de la fecha de
-- aplicación, Anual y Finiquito del año.
CREATE OR REPLACE FUNCTION fin_acumula_(id_finiquito int, signo int, mensual boolean, bimestral boolean, anual boolean)
RETURNS int
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    f dbFINIQUITOS%ROWTYPE;
    d record; t record;
    v_anio int; v_mes int;
    col_m text; col_b text;
    n int := 0;
    k int;
BEGIN
    SELECT * INTO f FROM dbFINIQUITOS WHERE dbFINIQUITOS.ID = id_finiquito;
    IF NOT FOUND THEN RETURN 0; END IF;
    v_anio := extract(year FROM coalesce(f.fecha_aplicacion, f.fecha_baja))::int;
    v_mes := extract(month FROM coalesce(f.fecha_aplicacion, f.fecha_baja))::int;
    col_m := (ARRAY['enero','febrero','marzo','abril','mayo','junio','julio','agosto','septiembre','octubre',
                    'noviembre','diciembre'])[v_mes];
    col_b := 'bimestre_' || ((v_mes + 1) / 2);
    FOR d IN SELECT x.CLAVE_CONCEPTO, sum(x.total) AS total FROM dbFINIQUITOS_DET x
              WHERE x.ID_FINIQUITO = id_finiquito AND x.total <> 0 GROUP BY x.CLAVE_CONCEPTO LOOP
        -- Mes y bimestre: la columna del periodo en dbTrabAcum_M / dbTrabAcum_B (el renglón se crea si no está).
        FOR t IN SELECT * FROM (VALUES ('dbtrabacum_m', col_m, mensual), ('dbtrabacum_b', col_b, bimestral)) v(tabla, col, aplica) LOOP
            CONTINUE WHEN NOT t.aplica;
            EXECUTE format('UPDATE %I SET %I = %I + $1 WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $3 AND anio = $4 AND CLAVE_CONCEPTO = $5',
                           t.tabla, t.col, t.col)
              USING signo * d.total, f.CLAVE_TRABAJADOR, f.CLAVE_COMPANIA, v_anio, d.CLAVE_CONCEPTO;
            GET DIAGNOSTICS k = ROW_COUNT;
            IF k = 0 THEN
                EXECUTE format('INSERT INTO %I (CLAVE_TRABAJADOR, clave_empresa, anio, CLAVE_CONCEPTO, %I) VALUES ($1, $2, $3, $4, $5)', t.tabla, t.col)
                  USING f.CLAVE_TRABAJADOR, f.CLAVE_COMPANIA, v_anio, d.CLAVE_CONCEPTO, signo * d.total;
            END IF;
        END LOOP;
        IF anual THEN
            UPDATE dbTrabAcum_A a SET Anual = a.Anual + signo * d.total, Finiquito = a.Finiquito + signo * d.total
             WHERE a.CLAVE_TRABAJADOR = f.CLAVE_TRABAJADOR AND a.clave_empresa = f.CLAVE_COMPANIA AND a.ANIO = v_anio
               AND a.CLAVE_CONCEPTO = d.CLAVE_CONCEPTO;
            IF NOT FOUND THEN
                INSERT INTO dbTrabAcum_A (CLAVE_TRABAJADOR, clave_empresa, ANIO, CLAVE_CONCEPTO, Anual, Finiquito)
                VALUES (f.CLAVE_TRABAJADOR, f.CLAVE_COMPANIA, v_anio, d.CLAVE_CONCEPTO, signo * d.total, signo * d.total);
            END IF;
        END IF;
        n := n + 1;
    END LOOP;
    RETURN n;
END
$f$;

-- Cierre: acumula, guarda el total a pagar (PERC - DEDU) y da de baja al trabajador en su fecha de baja.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_CloseFiniquito_(id_finiquito int, fecha_aplicacion timestamp)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
BEGIN
    IF NOT EXISTS (SELECT 1 FROM dbFINIQUITOS f WHERE f.ID = id_finiquito AND f.ACTIVO <> 0) THEN RETURN; END IF;
    UPDATE dbFINIQUITOS f SET fecha_aplicacion = coalesce($2, f.fecha_aplicacion), ESTADO_CALCULO = 'Definitivo',
           TOTAL_PAGO = coalesce((SELECT round(sum(CASE d.CLAVE_CONCEPTO WHEN 'PERC' THEN d.total ELSE -d.total END)::numeric, 2)
                                   FROM dbFINIQUITOS_DET d WHERE d.ID_FINIQUITO = f.ID AND d.CLAVE_CONCEPTO IN ('PERC', 'DEDU')), 0)
     WHERE f.ID = id_finiquito;
    PERFORM fin_acumula_(id_finiquito, 1, true, true, true);
    UPDATE dbFINIQUITOS SET ACTIVO = 0, FECHA_CIERRE = now() WHERE dbFINIQUITOS.ID = id_finiquito;
    UPDATE dbENC77 t SET cve343 = 'NO', fha578 = f.fecha_baja
      FROM dbFINIQUITOS f WHERE f.ID = id_finiquito AND t.cve107 = f.CLAVE_TRABAJADOR AND t.cve340 = f.CLAVE_COMPANIA;
    DELETE FROM dbFINIQUITOS_ENLINEA WHERE dbFINIQUITOS_ENLINEA.ID = id_finiquito;
END
$f$;

-- Igual que el cierre; la base no guarda saldos de préstamos que saldar.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_CloseFiniquito_SALDAR_(id_finiquito int, fecha_aplicacion timestamp)
RETURNS void
LANGUAGE sql AS $f$ SELECT sp_CLS_FINIQUITO_CloseFiniquito_($1, $2) $f$;

-- Desacumular (NC630010): resta lo acumulado, reabre el finiquito y reactiva al trabajador.
CREATE OR REPLACE FUNCTION sp_FIN_Desacumula_Finiquito_byID_(id_finiquito int)
RETURNS TABLE (ID int, CONCEPTOS int)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE n int := 0;
BEGIN
    IF EXISTS (SELECT 1 FROM dbFINIQUITOS f WHERE f.ID = id_finiquito AND f.ACTIVO = 0) THEN
        n := fin_acumula_(id_finiquito, -1, true, true, true);
        UPDATE dbFINIQUITOS SET ACTIVO = 1, FECHA_CIERRE = NULL WHERE dbFINIQUITOS.ID = id_finiquito;
        UPDATE dbENC77 t SET cve343 = 'SI', fha578 = NULL
          FROM dbFINIQUITOS f WHERE f.ID = id_finiquito AND t.cve107 = f.CLAVE_TRABAJADOR AND t.cve340 = f.CLAVE_COMPANIA;
    END IF;
    RETURN QUERY SELECT id_finiquito, n;
END
$f$;

-- DESACUMULACIÓN (001 NC570010/NC570020, opción Finiquitos): el detalle del finiquito cerrado del trabajador con esa
-- fecha de aplicación, y la resta de los acumulados elegidos ('Y'); con los tres se reabre el finiquito.
CREATE OR REPLACE FUNCTION sp_CAL_CalculaDesacumFiniquitos_(p_clave_trabajador citext, p_fecha_aplicacion timestamp)
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, fecha_aplicacion timestamp, id_finiquito int,
               Total float)
LANGUAGE sql STABLE AS $f$
    SELECT d.ID, f.CLAVE_TRABAJADOR, d.CLAVE_CONCEPTO, f.fecha_aplicacion, f.ID, d.total
      FROM dbFINIQUITOS f JOIN dbFINIQUITOS_DET d ON d.ID_FINIQUITO = f.ID
     WHERE f.CLAVE_TRABAJADOR = trim($1) AND f.ACTIVO = 0 AND f.fecha_aplicacion::date = $2::date AND d.total <> 0
     ORDER BY f.ID, d.CLAVE_CONCEPTO
$f$;

CREATE OR REPLACE FUNCTION sp_CAL_DesacumulaFiniquitos_(p_des_mensual citext, p_des_bimestral citext, p_des_anual citext,
    p_clave_trabajador citext, p_fechaaplicacion timestamp)
RETURNS TABLE (ID int, CONCEPTOS int)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE r record; n int;
BEGIN
    FOR r IN SELECT f.ID FROM dbFINIQUITOS f WHERE f.CLAVE_TRABAJADOR = trim(p_clave_trabajador) AND f.ACTIVO = 0
                AND f.fecha_aplicacion::date = p_fechaaplicacion::date LOOP
        n := fin_acumula_(r.ID, -1, p_des_mensual = 'Y', p_des_bimestral = 'Y', p_des_anual = 'Y');
        IF p_des_mensual = 'Y' AND p_des_bimestral = 'Y' AND p_des_anual = 'Y' THEN
            UPDATE dbFINIQUITOS SET ACTIVO = 1, FECHA_CIERRE = NULL WHERE dbFINIQUITOS.ID = r.ID;
            UPDATE dbENC77 t SET cve343 = 'SI', fha578 = NULL
              FROM dbFINIQUITOS f WHERE f.ID = r.ID AND t.cve107 = f.CLAVE_TRABAJADOR AND t.cve340 = f.CLAVE_COMPANIA;
        END IF;
        ID := r.ID; CONCEPTOS := n; RETURN NEXT;
    END LOOP;
END
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Validaciones y consultas de las pantallas
-- ---------------------------------------------------------------------------------------------------------
-- Hay total a pagar: percepciones (PERC) menos deducciones (DEDU) mayor que cero, sea cual sea la forma de pago
-- (CHEQ, TARJ o TOTA).
CREATE OR REPLACE FUNCTION sp_FIN_ValidanetoPagar_(id_finiquito int)
RETURNS TABLE (EXISTE citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN coalesce((SELECT sum(CASE d.CLAVE_CONCEPTO WHEN 'PERC' THEN d.total ELSE -d.total END)
                                  FROM dbFINIQUITOS_DET d WHERE d.ID_FINIQUITO = $1 AND d.CLAVE_CONCEPTO IN ('PERC', 'DEDU')), 0) > 0
                 THEN 'SI' ELSE 'NO' END)::citext
$f$;

-- Hay percepciones (PERC) en el detalle.
CREATE OR REPLACE FUNCTION sp_FIN_ValidanetoPercDedu_(id_finiquito int)
RETURNS TABLE (EXISTE citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM dbFINIQUITOS_DET d WHERE d.ID_FINIQUITO = $1 AND d.CLAVE_CONCEPTO = 'PERC')
                 THEN 'SI' ELSE 'NO' END)::citext
$f$;

-- Integridad: el total de percepciones (PERC) debe ser la suma de las percepciones del detalle (NC560012 "RI").
CREATE OR REPLACE FUNCTION sp_FIN_ValidaIntegridad_(idfin int)
RETURNS TABLE (CLAVE_TRABAJADOR citext, NOMBRE citext, DESCRIPCION citext, TOTAL_PERC float, SUMA_PERC float, DIF_PERC float)
LANGUAGE sql STABLE AS $f$
    SELECT x.CLAVE_TRABAJADOR, x.nombre, 'PERC DISTINTO DE LA SUMA DE PERCEPCIONES'::citext, x.perc, x.suma,
           round((x.perc - x.suma)::numeric, 2)::float
      FROM (SELECT f.CLAVE_TRABAJADOR, f.nombre,
                   coalesce(sum(d.total) FILTER (WHERE d.CLAVE_CONCEPTO = 'PERC'), 0) AS perc,
                   coalesce(sum(d.total) FILTER (WHERE c.cve94 = 'P'), 0) AS suma
              FROM dbFINIQUITOS f JOIN dbFINIQUITOS_DET d ON d.ID_FINIQUITO = f.ID
              LEFT JOIN dbENC49 c ON c.cve93 = d.CLAVE_CONCEPTO
             WHERE f.ID = $1 GROUP BY f.CLAVE_TRABAJADOR, f.nombre) x
     WHERE abs(x.perc - x.suma) > 0.05
$f$;

-- ¿Tiene el trabajador calculada la nómina del periodo actual? (un escalar)
CREATE OR REPLACE FUNCTION sp_FIN_FiniquitoValidaCalculoNomina_(clave_trabajador citext)
RETURNS TABLE (CALCULADO boolean)
LANGUAGE sql STABLE AS $f$
    SELECT EXISTS (SELECT 1 FROM dbTRABNOMI_ACT n JOIN dbENC77 t ON t.cve107 = n.CLAVE_TRABAJADOR
                     JOIN dbENC46 e ON e.clave_empresa = t.cve340 AND e.cve63 = n.CLAVE_NOMINA AND e.txt61 = n.CLAVE_PERIODO
                    WHERE n.CLAVE_TRABAJADOR = trim($1) AND n.TOTAL <> 0)
$f$;

-- Borra el cálculo de la nómina actual del trabajador: quita los importes calculados y deja lo capturado.
CREATE OR REPLACE FUNCTION sp_FIN_FiniquitoBorraCalculoNomina_(clave_trabajador citext)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbTRABNOMI_ACT n USING dbENC77 t, dbENC46 e
     WHERE t.cve107 = n.CLAVE_TRABAJADOR AND e.clave_empresa = t.cve340 AND e.cve63 = n.CLAVE_NOMINA
       AND e.txt61 = n.CLAVE_PERIODO AND n.CLAVE_TRABAJADOR = trim($1) AND n.CAP1 = 0 AND n.CAP2 = 0 AND n.CAP3 = 0;
    UPDATE dbTRABNOMI_ACT n SET TOTAL = 0 FROM dbENC77 t, dbENC46 e
     WHERE t.cve107 = n.CLAVE_TRABAJADOR AND e.clave_empresa = t.cve340 AND e.cve63 = n.CLAVE_NOMINA
       AND e.txt61 = n.CLAVE_PERIODO AND n.CLAVE_TRABAJADOR = trim($1);
$f$;

-- Conceptos fijos (CON_FIJOS 1 todos, 2 percepciones, 3 deducciones) capturados en la nómina actual del trabajador:
-- pasan al detalle del finiquito como capturados.
CREATE OR REPLACE FUNCTION sp_CargaCapturasFiniquitos_(id_finiquito int)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbFINIQUITOS_DET d USING dbFINIQUITOS f, dbTRABNOMI_ACT n, dbENC46 e
     WHERE f.ID = $1 AND d.ID_FINIQUITO = f.ID AND f.CON_FIJOS > 0 AND n.CLAVE_TRABAJADOR = f.CLAVE_TRABAJADOR
       AND n.clave_empresa = f.CLAVE_COMPANIA AND e.clave_empresa = n.clave_empresa AND e.cve63 = n.CLAVE_NOMINA
       AND e.txt61 = n.CLAVE_PERIODO AND d.CLAVE_CONCEPTO = n.CLAVE_CONCEPTO;
    INSERT INTO dbFINIQUITOS_DET (ID_FINIQUITO, CLAVE_CONCEPTO, cap1, cap2, cap3, capturado)
    SELECT f.ID, n.CLAVE_CONCEPTO, n.CAP1, n.CAP2, n.CAP3, true
      FROM dbFINIQUITOS f
      JOIN dbTRABNOMI_ACT n ON n.CLAVE_TRABAJADOR = f.CLAVE_TRABAJADOR AND n.clave_empresa = f.CLAVE_COMPANIA
      JOIN dbENC46 e ON e.clave_empresa = n.clave_empresa AND e.cve63 = n.CLAVE_NOMINA AND e.txt61 = n.CLAVE_PERIODO
      JOIN dbENC49 c ON c.cve93 = n.CLAVE_CONCEPTO
     WHERE f.ID = $1 AND (n.CAP1 <> 0 OR n.CAP2 <> 0 OR n.CAP3 <> 0)
       AND (f.CON_FIJOS = 1 OR (f.CON_FIJOS = 2 AND c.cve94 = 'P') OR (f.CON_FIJOS = 3 AND c.cve94 = 'D'));
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitosActivos_()
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, nombre citext, CLAVE_COMPANIA citext, fecha_baja timestamp,
               fecha_aplicacion timestamp, TOTAL_PAGO numeric)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID, f.CLAVE_TRABAJADOR, f.nombre, f.CLAVE_COMPANIA, f.fecha_baja, f.fecha_aplicacion, f.TOTAL_PAGO
      FROM dbFINIQUITOS f WHERE f.ACTIVO <> 0 ORDER BY f.ID
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitosCerrados_()
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, nombre citext, CLAVE_COMPANIA citext, fecha_baja timestamp,
               fecha_aplicacion timestamp, TOTAL_PAGO numeric)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID, f.CLAVE_TRABAJADOR, f.nombre, f.CLAVE_COMPANIA, f.fecha_baja, f.fecha_aplicacion, f.TOTAL_PAGO
      FROM dbFINIQUITOS f WHERE f.ACTIVO = 0 ORDER BY f.ID
$f$;

-- Consulta de finiquitos cerrados del trabajador (NC630010; columnas 2 y 3 fecha de baja y de aplicación).
CREATE OR REPLACE FUNCTION sp_FIN_GetCatalogoFiniquitosCerradosByTrabajador_(clave_trabajador citext)
RETURNS TABLE (ID int, fecha_ingreso timestamp, fecha_baja timestamp, fecha_aplicacion timestamp, fecha_pago timestamp,
               TOTAL_PAGO numeric, fecha_timbrado timestamp, folio_uuid citext, SUBTOTAL float, nombre citext, rfc citext)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID, f.fecha_ingreso, f.fecha_baja, f.fecha_aplicacion, f.FECHA_PAGO, f.TOTAL_PAGO, f.FECHA_TIMBRADO, f.UUID,
           coalesce((SELECT sum(d.total) FROM dbFINIQUITOS_DET d WHERE d.ID_FINIQUITO = f.ID AND d.CLAVE_CONCEPTO = 'PERC'), 0),
           f.nombre, f.rfc
      FROM dbFINIQUITOS f WHERE f.CLAVE_TRABAJADOR = trim($1) AND f.ACTIVO = 0 ORDER BY f.ID
$f$;

-- Finiquitos abiertos del trabajador (NC620010_01 no deja abrir otro).
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_ValidaExisteFiniquito_(clave_trabajador citext)
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, fecha_baja timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID, f.CLAVE_TRABAJADOR, f.fecha_baja FROM dbFINIQUITOS f WHERE f.CLAVE_TRABAJADOR = trim($1) AND f.ACTIVO <> 0
$f$;

-- Finiquito abierto en pantalla: ENLINEA verdadero si otro usuario lo tiene; si no, queda registrado para éste.
CREATE OR REPLACE FUNCTION sp_GetFiniquitoenLinea_(id int, cvetra citext, usuario citext, opcion citext)
RETURNS TABLE ("CLAVE_TRABAJADOR" citext, "USUARIO" citext, "OPCION" citext, "ENLINEA" boolean)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE r dbFINIQUITOS_ENLINEA%ROWTYPE;
BEGIN
    SELECT * INTO r FROM dbFINIQUITOS_ENLINEA e WHERE e.ID = $1;
    IF FOUND AND r.USUARIO <> $3 THEN
        RETURN QUERY SELECT r.CLAVE_TRABAJADOR, r.USUARIO, r.OPCION, true;
        RETURN;
    END IF;
    INSERT INTO dbFINIQUITOS_ENLINEA (ID, CLAVE_TRABAJADOR, USUARIO, OPCION) VALUES ($1, trim($2), $3, coalesce($4, ''))
    ON CONFLICT ON CONSTRAINT dbfiniquitos_enlinea_pkey DO UPDATE SET OPCION = EXCLUDED.OPCION, FECHA = now();
    RETURN QUERY SELECT trim($2)::citext, $3, coalesce($4, '')::citext, false;
END
$f$;

CREATE OR REPLACE FUNCTION sp_ExitFiniquitoenLinea_(id int, cvetra citext, usuario citext, opcion citext)
RETURNS TABLE ("ID" int)
LANGUAGE sql AS $f$
    DELETE FROM dbFINIQUITOS_ENLINEA e WHERE e.ID = $1 AND e.USUARIO = $3 RETURNING e.ID
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Finiquitos masivos (NC650010) y por área de nómina (NC510012)
-- ---------------------------------------------------------------------------------------------------------
-- El finiquito abierto del trabajador con esa fecha de baja (escalar; sin él, nada).
CREATE OR REPLACE FUNCTION sp_GRL_GetExisteFiniquitoMasivo_(cveempresa citext, cvetrabajador citext, fechabaja timestamp)
RETURNS TABLE (ID int)
LANGUAGE sql STABLE AS $f$
    SELECT f.ID FROM dbFINIQUITOS f
     WHERE f.CLAVE_COMPANIA = trim($1) AND f.CLAVE_TRABAJADOR = trim($2) AND f.fecha_baja::date = $3::date AND f.ACTIVO <> 0
     ORDER BY f.ID DESC LIMIT 1
$f$;

-- Trabajadores de las sucursales (@filtroSucursal "t.cve111 in ('MTY',...)") y tipo de nómina (@tiponom
-- "AND (N.cve116 = '1')", vacío = todos) de la empresa. @OPERACION 0 calcular: los que no tienen finiquito cerrado;
-- 1 borrar y 2 cerrar: los que tienen finiquito abierto con esa fecha de baja. @PERSONAL 0 activos, 1 inactivos, 2 todos.
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresFiniquitosMasivos_(cveempresa citext, tiponom citext, filtrosucursal citext,
    operacion int, f_baja timestamp, f_aplica timestamp, personal int)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, ''))::citext
      FROM dbENC77 t
     WHERE t.NUM_DOC > 0 AND t.cve340 = trim($1)
       AND t.cve111 = ANY (calc_claves_filtro($3))
       AND (cardinality(calc_claves_filtro($2)) = 0
            OR EXISTS (SELECT 1 FROM dbENC46 e WHERE e.clave_empresa = t.cve340 AND e.cve63 = ANY (calc_claves_filtro($2))))
       AND (coalesce($7, 0) = 2 OR (coalesce($7, 0) = 0) = (upper(coalesce(t.cve343, 'NO')) = 'SI'))
       AND (CASE WHEN coalesce($4, 0) = 0
                 THEN NOT EXISTS (SELECT 1 FROM dbFINIQUITOS f WHERE f.CLAVE_TRABAJADOR = t.cve107 AND f.ACTIVO = 0)
                 ELSE EXISTS (SELECT 1 FROM dbFINIQUITOS f WHERE f.CLAVE_TRABAJADOR = t.cve107 AND f.CLAVE_COMPANIA = t.cve340
                                 AND f.ACTIVO <> 0 AND f.fecha_baja::date = $5::date) END)
     ORDER BY t.cve107
$f$;

-- Trabajadores vigentes de la empresa y tipo de nómina (NC510012, CLS_FINIQUITO.CalculoFiniquitoGeneral).
CREATE OR REPLACE FUNCTION sp_FIN_GetTrabajadoresFiniGral_(clave_empresa citext, clave_nomina citext)
RETURNS TABLE (clave_trabajador citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107 FROM dbENC77 t
     WHERE t.NUM_DOC > 0 AND t.cve340 = trim($1) AND upper(coalesce(t.cve343, 'NO')) = 'SI'
       AND (coalesce($2, '') = '' OR EXISTS (SELECT 1 FROM dbENC46 e WHERE e.clave_empresa = t.cve340 AND e.cve63 = trim($2)))
     ORDER BY t.cve107
$f$;

-- F09: días de vacaciones y aguinaldo de más entre dos tipos de integración (dbENC4/dbDET4) en un año de antigüedad.
CREATE OR REPLACE FUNCTION sp_CLS_FINIQUITO_GetFiniquitosDiferenciaPrestaciones_(cveempresa citext, cvefactor_ant citext,
    cvefactor_new citext, antiguedad int)
RETURNS TABLE (VACACIONES_DIF float, AGUINALDO_DIF float)
LANGUAGE sql STABLE AS $f$
    SELECT coalesce(n.num3, 0) - coalesce(a.num3, 0), coalesce(n.num2, 0) - coalesce(a.num2, 0)
      FROM (SELECT d.num2, d.num3 FROM dbENC4 e JOIN dbDET4 d ON d.NUM_DOC = e.NUM_DOC
             WHERE e.clave_empresa = $1 AND e.cve6 = $3 AND d.cve9 = $4) n
      FULL JOIN (SELECT d.num2, d.num3 FROM dbENC4 e JOIN dbDET4 d ON d.NUM_DOC = e.NUM_DOC
                  WHERE e.clave_empresa = $1 AND e.cve6 = $2 AND d.cve9 = $4) a ON true
$f$;

-- Días de vacaciones pendientes del trabajador: la base no lleva saldo de vacaciones (cero).
DROP FUNCTION IF EXISTS sp_CLS_FINIQUITO_GetSaldoDiasVacaciones_(citext);
CREATE FUNCTION sp_CLS_FINIQUITO_GetSaldoDiasVacaciones_(clave_trabajador citext)
RETURNS TABLE (SALDO_DIAS float)
LANGUAGE sql STABLE AS $f$ SELECT 0::float $f$;

-- ---------------------------------------------------------------------------------------------------------
-- Periodo de una fecha (CLS_PERIODO.GetPeriodoByFechaEmpresa / GetPeriodoByFecha) y acumulados del mes
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoByFechaEmpresa_(clave_nomina citext, fecha timestamp, cveempresa citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_t
LANGUAGE sql STABLE AS $f$
    SELECT p.* FROM vw_CLS_PERIODO_ v, sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_((v.periodo).clave_periodo, v.clave_empresa) p
     WHERE v.enc_doc > 0 AND (v.periodo).clave_nomina = trim($1) AND v.clave_empresa = trim($3)
       AND $2::date BETWEEN (v.periodo).fecha_inicial::date AND (v.periodo).fecha_final::date
     ORDER BY (v.periodo).clave_periodo LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoByFecha_(clave_nomina citext, fecha timestamp)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_t
LANGUAGE sql STABLE AS $f$
    SELECT p.* FROM vw_CLS_PERIODO_ v, sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_((v.periodo).clave_periodo, v.clave_empresa) p
     WHERE v.enc_doc > 0 AND (v.periodo).clave_nomina = trim($1)
       AND $2::date BETWEEN (v.periodo).fecha_inicial::date AND (v.periodo).fecha_final::date
     ORDER BY v.clave_empresa, (v.periodo).clave_periodo LIMIT 1
$f$;

-- Acumulado del mes del trabajador por concepto (dbTrabAcum_M).
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorAcumuladoByMes_(clave_trabajador citext, anio int, mes int)
RETURNS TABLE (CLAVE_CONCEPTO citext, acumulado float)
LANGUAGE sql STABLE AS $f$
    SELECT m.CLAVE_CONCEPTO,
           sum((ARRAY[m.Enero, m.Febrero, m.Marzo, m.Abril, m.Mayo, m.Junio, m.Julio, m.Agosto, m.Septiembre, m.Octubre,
                      m.Noviembre, m.Diciembre])[$3])
      FROM dbTrabAcum_M m WHERE m.CLAVE_TRABAJADOR = trim($1) AND m.anio = $2 AND $3 BETWEEN 1 AND 12
     GROUP BY m.CLAVE_CONCEPTO
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Datos iniciales (entrada de prueba): dos tipos de finiquito y dos causas de separación (folios de los books 199 y
-- 200 en dbCONF_BLOQ). F01 renuncia voluntaria: sólo partes proporcionales. F03 despido (liquidación): 90 días de
-- indemnización, 20 días por año y prima de antigüedad de 12 días por año (las reglas que lee CLS_FINIQUITO).
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, MODULO, FOL_INIT, FOL_ACT) VALUES
    (199, 'TIPOS DE FINIQUITO', 'TIPOS DE FINIQUITO', 'FINIQUITOS', 1, 3),
    (200, 'CAUSAS DE SEPARACION', 'CAUSAS DE SEPARACION', 'FINIQUITOS', 1, 3)
ON CONFLICT DO NOTHING;

INSERT INTO dbENC199 (CVE_ENC, NUM_DOC, cve331, descripcion, dias_fijos, dias_var, prima_antiguedad) VALUES
    (1, 1, 'F01', 'RENUNCIA VOLUNTARIA', 0, 0, 0),
    (2, 2, 'F03', 'DESPIDO INJUSTIFICADO (LIQUIDACION)', 90, 20, 12)
ON CONFLICT DO NOTHING;
SELECT setval(pg_get_serial_sequence('dbenc199', 'cve_enc'), GREATEST((SELECT max(CVE_ENC) FROM dbENC199), 1));

INSERT INTO dbENC200 (CVE_ENC, NUM_DOC, cve332, txt547) VALUES
    (1, 1, 'RV', 'RENUNCIA VOLUNTARIA'),
    (2, 2, 'DI', 'DESPIDO')
ON CONFLICT DO NOTHING;
SELECT setval(pg_get_serial_sequence('dbenc200', 'cve_enc'), GREATEST((SELECT max(CVE_ENC) FROM dbENC200), 1));

-- Tipo de integración de los trabajadores de confianza de la 001 (NC620010_01 busca sus días de aguinaldo y vacaciones).
UPDATE dbENC77 SET TIPO_FACTOR = 'CONFIANZA' WHERE cve340 = '001' AND cve329 = 'CONFIANZA' AND coalesce(TIPO_FACTOR, '') = '';

-- Conceptos que leen las fórmulas de finiquito de NOMINABASE (002 CLS_NOMINA_BASE_fin) y que el catálogo de 080 no trae.
INSERT INTO dbENC49 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve93, txt79, cve94) VALUES
    (9201, 9201, '2026-01-01', 'ADMIN', '40B', 'PREMIO PUNTUALIDAD A', 'P'),
    (9202, 9202, '2026-01-01', 'ADMIN', '41A', 'PREMIO ASISTENCIA A', 'P'),
    (9203, 9203, '2026-01-01', 'ADMIN', '41C', 'PREMIO ASISTENCIA CC', 'P'),
    (9204, 9204, '2026-01-01', 'ADMIN', '45A', 'COMPLEMENTO VALES', 'P'),
    (9205, 9205, '2026-01-01', 'ADMIN', '49Y', 'LIQUIDACION CAJA AHORRO', 'P'),
    (9206, 9206, '2026-01-01', 'ADMIN', '49Z', 'INTERESES CAJA AHORRO', 'P'),
    (9207, 9207, '2026-01-01', 'ADMIN', '53E', 'VALES PREMIO ASISTENCIA', 'D'),
    (9208, 9208, '2026-01-01', 'ADMIN', '58A', 'SEGURO VIDA CROC', 'D'),
    (9209, 9209, '2026-01-01', 'ADMIN', '58B', 'OTROS DESCUENTOS SINDICAL', 'D'),
    (9210, 9210, '2026-01-01', 'ADMIN', 'EX44', 'EX44', 'C'),
    (9211, 9211, '2026-01-01', 'ADMIN', 'REDO', 'REDONDEO', 'C')
ON CONFLICT DO NOTHING;

-- ISR del finiquito: la nómina de la 001 usa su tabla (55) y no lee este parámetro; el finiquito de NOMINABASE retiene
-- con la tarifa mensual (ISPTProyectaPeriodo 1 -> d_51_ISPT_ProyectaSUBSMen_FIN).
UPDATE dbPARAMS02 SET ispt_proyecta = 1 WHERE CLAVE_COMPANIA = '001' AND CLAVE_FORMULARIO = 'NOMINABASE' AND ispt_proyecta = 0;

-- Tabla del art. 114 (subsidio) que consulta el ISR del finiquito (CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114): el
-- renglón de la tabla mensual de subsidio (66, tipo 'S') que corresponde a la base, como la 115 de 080.
CREATE OR REPLACE FUNCTION sp_CLS_IMPUESTOS_GetTablaImpuestos114_(base_gravable float)
RETURNS TABLE (limite_inferior float, limite_superior float, cuota_fija float, excedente float)
LANGUAGE sql STABLE AS $f$ SELECT * FROM calc_renglon_tabla('S', $1) $f$;
