-- Lo que pide a la base del sistema (esquema espirit) CAPTURAS (007) para la consulta de acumulados NC300010
-- (clave 30), a través de 014 (CLS_CATALOGOS, CLS_TRABAJADOR, CLS_PARAMETROS) y de su propio CLS_GENERAL.
-- Tablas de 030/068 que se usan tal cual: dbENC102 empresas, dbENC7 sucursales, dbENC2 departamentos, dbENC5
-- puestos, dbENC77 trabajadores (cve107 clave, txt91/txt92/txt93 paterno/materno/nombre, cve340 empresa).
-- Tablas nuevas, con las columnas que nombran los FieldNames de GarreVel (054 CLS_ConceptosInfo,
-- CLS_Acumulados{Anual,Mensual}Info, CLS_AcomuladosBimestralInfo) y el SQL en línea que las lee:
--   dbENC49        conceptos (book): cve93 clave, txt79 descripción, cve94 tipo
--   dbTrabAcum_A   acumulados anuales por trabajador, empresa, año y concepto
--   dbTrabAcum_B   acumulados bimestrales (bimestre_1 .. bimestre_6)
--   dbTrabAcum_M   acumulados mensuales (enero .. diciembre)
-- dbENC77.foto (image) es la fotografía que leen CLS_TRABAJADOR.GetFotografia y 023 CTRL_BAJAS.
-- Los catálogos "Pfl" (por perfil del usuario) regresan todo el catálogo: no hay perfiles en la base.
-- Procedimientos:
--   sp_GetEsNorberia_()                                              (CLS_PARAMETROS.GetEsNorberia)
--   sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_(@USUARIO)             (CLS_CATALOGOS.GetCatalogoCompaniasPfl)
--   sp_CLS_CATALOGOS_GetCatalogoSucursales_Pfl_(@USUARIO, @CVEEMPRESA)
--   sp_CLS_CATALOGOS_GetCatalogoDepartamentos_Pfl_(@USUARIO, @CVEEMPRESA)
--   sp_CLS_CATALOGOS_GetCatalogoPuestos_Pfl_(@USUARIO, @CVEEMPRESA)
--   sp_CLS_CATALOGOS_GetCatalogoConceptos_()                         (CLS_CATALOGOS.GetCatalogoConceptos)
--   sp_GRL_GetTrabajadoresTodosEmpresa_Pfl_(@USUARIO, @CVEEMPRESA)   (CLS_TRABAJADOR.GetTrabajadoresTodosPorEmpresa)
--   sp_GRL_GetTrabajadorFotografia_(@CLAVE_TRABAJADOR)               (CLS_TRABAJADOR.GetFotografia)
--   sp_CLS_CATALOGOS_GetCatalogoSucursalesOpcionalByGrupo_Pfl_(@USUARIO, @CVEEMPRESA, @OPCIONAL)
--   sp_GRL_GetTrabajadoresTodosEmpresaSucursalByGrupoEstado_PflABC_(@USUARIO, @CVEEMPRESA, @CVESUCURSAL, @ESTADO)
--       (los dos, de CLS_CATALOGOS, para el borrado físico NP200011, clave P20: @OPCIONAL 'S' antepone el renglón
--        "todas" con clave vacía, que en @CVESUCURSAL toma todas; @ESTADO 'TODOS' toma todos, otro valor se
--        compara con vigente, cve343)
--   sp_GRL_GetTrabajadorAcumulados{Anuales,Bimestrales,Mensuales}Empresa_(@CLAVE_TRABAJADOR, @anio, @CVEEMPRESA, @OPERACION)
--   sp_CAP_{Insert,Update,Delete}Acumulado{Anual,Bimestral,Mensual}TrabajadorEmpresa_  (007 CLS_GENERAL)
--   sp_GetPropiedadesCatalogoCompanias_(@CLAVE_EMPRESA)              (CLS_CATALOGOS, ABC NC100010)
--   sp_CLS_TRABAJADOR_GetTrabajadorNextClaveByEmpresa_(@CLAVE_EMPRESA) (CLS_TRABAJADOR, ABC NC100010)
-- existe_dif (mensual) = 'SI' cuando la suma de los meses de algún concepto no es su acumulado anual (Label38
-- "Error de Acumulado Mensual y Anual").
-- @OPERACION (NC300010 cmbOperacion: 0 Descontar, 1 Acumular) separa los renglones por Tipo sólo en NORBERIA;
-- fuera de ella (sp_GetEsNorberia_ = 0) se consulta con 1 y se muestran todos.
-- Este archivo carga antes que 030_espirit.sql (orden de nombre): los cuerpos de las funciones no se revisan al
-- crearlas, y la columna foto se agrega a dbENC77 sólo si la tabla ya existe (en una base nueva, al volver a correr).
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

-- ---------------------------------------------------------------------------------------------------------
-- Tablas
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbENC49 (
    CVE_ENC    int NOT NULL PRIMARY KEY,
    CVE_BLOQ   int NULL,
    NUM_DOC    int NULL,
    FHA_ALTA   timestamp NULL,
    FHA_CAMBIO timestamp NULL,
    USUARIO    citext NULL,
    cve93      citext NULL,
    txt79      citext NULL,
    cve94      citext NULL,
    -- Lo demás que captura el catálogo de conceptos (CAPTURAS clave 51, NC510011; db/033_capturas_pantallas.sql), con
    -- los FieldNames de GarreVel CLS_ConceptosInfo; cve95 vigente, ref_cruzada y TopeCap1..3 los agrega 061:
    txt80 citext NOT NULL DEFAULT '', txt81 citext NOT NULL DEFAULT '', txt82 citext NOT NULL DEFAULT '',
    cve97 citext NOT NULL DEFAULT 'A', cve98 citext NOT NULL DEFAULT 'SI', cve99 int NOT NULL DEFAULT 0,
    cve100 citext NOT NULL DEFAULT '', cve101 citext NOT NULL DEFAULT '', num62 float NOT NULL DEFAULT 0,
    num63 float NOT NULL DEFAULT 0, num64 int NOT NULL DEFAULT 0, txt509 citext NOT NULL DEFAULT 'SI',
    cve338 citext NOT NULL DEFAULT 'SI', cve344 citext NOT NULL DEFAULT 'NO', cve345 citext NOT NULL DEFAULT 'SI',
    cve350 citext NOT NULL DEFAULT 'SI', APLICA_FINIQUITO int NOT NULL DEFAULT 0, RENGLONDEM int NOT NULL DEFAULT 0,
    RUBRODEM citext NOT NULL DEFAULT 'G', EGPGrupo int NOT NULL DEFAULT 0, GTOAUSE citext NOT NULL DEFAULT 'NO',
    APLICA_PSN citext NOT NULL DEFAULT 'NO', CAPTURAS_CEROS citext NOT NULL DEFAULT 'NO', APLICA_IETU citext NOT NULL DEFAULT 'NO',
    REFERENCIA_SAT citext NOT NULL DEFAULT '', APLICA_POLIZA citext NOT NULL DEFAULT 'NO', aplicar_nomina citext NOT NULL DEFAULT 'SI',
    aplicar_ptu citext NOT NULL DEFAULT 'SI', aplicar_aguinaldo citext NOT NULL DEFAULT 'SI',
    aplicar_fondoahorro citext NOT NULL DEFAULT 'SI', aplicar_especial citext NOT NULL DEFAULT 'SI',
    criterio_calculo citext NOT NULL DEFAULT '', REC_NOM citext NOT NULL DEFAULT 'SI', REC_PA citext NOT NULL DEFAULT 'NO',
    REC_SIN citext NOT NULL DEFAULT 'NO', CATEGORIA citext NOT NULL DEFAULT 'NORMAL', APLICA_DEPTO citext NOT NULL DEFAULT 'NO',
    AUXILIAR1 citext NOT NULL DEFAULT '', AUXILIAR2 citext NOT NULL DEFAULT '', DESGLOZAR citext NOT NULL DEFAULT 'NO',
    CLASE citext NOT NULL DEFAULT 'NORMAL', PS_FISCAL citext NOT NULL DEFAULT 'NO', APLICA_UMA citext NOT NULL DEFAULT 'NO',
    EXENTO_UMA citext NOT NULL DEFAULT 'NO', SEGMENTO_FINIQUITO int NOT NULL DEFAULT 0, REF_NEG citext NOT NULL DEFAULT '',
    APLICA_CONTINGENCIA citext NOT NULL DEFAULT 'NO', APLICA_ESPECIAL2 citext NOT NULL DEFAULT 'NO',
    AT_NOM citext NOT NULL DEFAULT 'SI', AT_FIN citext NOT NULL DEFAULT 'SI'
);
ALTER TABLE dbENC49 ADD COLUMN IF NOT EXISTS cve93 citext, ADD COLUMN IF NOT EXISTS txt79 citext,
                    ADD COLUMN IF NOT EXISTS cve94 citext;

CREATE TABLE IF NOT EXISTS dbTrabAcum_A (
    Num_Doc          int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_TRABAJADOR citext NOT NULL,
    clave_empresa    citext NOT NULL,
    ANIO             int NOT NULL,
    CLAVE_CONCEPTO   citext NOT NULL,
    Anual            float NOT NULL DEFAULT 0,
    Aguinaldo        float NOT NULL DEFAULT 0,
    Ptu              float NOT NULL DEFAULT 0,
    Finiquito        float NOT NULL DEFAULT 0,
    ESPECIAL         float NOT NULL DEFAULT 0,
    FondoAhorro      float NOT NULL DEFAULT 0,
    Tipo             citext NULL,
    clave_sat        citext NULL
);

CREATE TABLE IF NOT EXISTS dbTrabAcum_B (
    Num_Doc          int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_TRABAJADOR citext NOT NULL,
    clave_empresa    citext NOT NULL,
    ANIO             int NOT NULL,
    CLAVE_CONCEPTO   citext NOT NULL,
    Bimestre_1       float NOT NULL DEFAULT 0,
    Bimestre_2       float NOT NULL DEFAULT 0,
    Bimestre_3       float NOT NULL DEFAULT 0,
    Bimestre_4       float NOT NULL DEFAULT 0,
    Bimestre_5       float NOT NULL DEFAULT 0,
    Bimestre_6       float NOT NULL DEFAULT 0,
    Tipo             citext NULL,
    clave_sat        citext NULL
);

CREATE TABLE IF NOT EXISTS dbTrabAcum_M (
    Num_Doc          int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_TRABAJADOR citext NOT NULL,
    clave_empresa    citext NOT NULL,
    anio             int NOT NULL,
    CLAVE_CONCEPTO   citext NOT NULL,
    Enero            float NOT NULL DEFAULT 0,
    Febrero          float NOT NULL DEFAULT 0,
    Marzo            float NOT NULL DEFAULT 0,
    Abril            float NOT NULL DEFAULT 0,
    Mayo             float NOT NULL DEFAULT 0,
    Junio            float NOT NULL DEFAULT 0,
    Julio            float NOT NULL DEFAULT 0,
    Agosto           float NOT NULL DEFAULT 0,
    Septiembre       float NOT NULL DEFAULT 0,
    Octubre          float NOT NULL DEFAULT 0,
    Noviembre        float NOT NULL DEFAULT 0,
    Diciembre        float NOT NULL DEFAULT 0,
    Tipo             citext NULL,
    clave_sat        citext NULL
);

DO $d$ BEGIN
    IF to_regclass('dbenc77') IS NOT NULL THEN
        ALTER TABLE dbENC77 ADD COLUMN IF NOT EXISTS foto bytea;
    END IF;
END $d$;

-- ---------------------------------------------------------------------------------------------------------
-- Parámetros y catálogos
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_GetEsNorberia_()
RETURNS TABLE (valor int)
LANGUAGE sql STABLE AS $f$
    SELECT 0
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_(usuario citext)
RETURNS TABLE (clave_compania citext, nombre_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve153, e.txt204, e.cve153 || ' - ' || e.txt204 FROM dbENC102 e WHERE e.cve153 IS NOT NULL ORDER BY e.cve153
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoSucursales_Pfl_(usuario citext, cveempresa citext)
RETURNS TABLE (clave_sucursal citext, nombre_sucursal citext, clave_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT s.cve16, s.txt12, s.clave_empresa, s.cve16 || ' - ' || s.txt12 FROM dbENC7 s
     WHERE s.clave_empresa = $2 ORDER BY s.cve16
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoDepartamentos_Pfl_(usuario citext, cveempresa citext)
RETURNS TABLE (clave_depto citext, nombre_depto citext, clave_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve3, d.txt2, d.clave_empresa, d.cve3 || ' - ' || d.txt2 FROM dbENC2 d
     WHERE d.clave_empresa = $2 ORDER BY d.cve3
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoPuestos_Pfl_(usuario citext, cveempresa citext)
RETURNS TABLE (clave_puesto citext, nombre_puesto citext, clave_depto citext, clave_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT p.cve10, p.txt6, p.clave_depto, p.clave_empresa, p.cve10 || ' - ' || p.txt6 FROM dbENC5 p
     WHERE p.clave_empresa = $2 ORDER BY p.cve10
$f$;

-- clave_nombre: la lista de movimientos de REPNOM NR9Z0010 lo muestra.
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoConceptos_()
RETURNS TABLE (clave_concepto citext, descripcion citext, tipo citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve93, c.txt79, c.cve94, (c.cve93 || ' - ' || coalesce(c.txt79, ''))::citext FROM dbENC49 c
     WHERE c.cve93 IS NOT NULL ORDER BY c.cve93
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Trabajadores
-- ---------------------------------------------------------------------------------------------------------
-- tipo_nomina y CLAVE_COMPANIA los lee FINIQUITOS (NC620010_01.CalculaPercepcionesMes_): el primer tipo de nómina de la empresa.
DROP FUNCTION IF EXISTS sp_GRL_GetTrabajadoresTodosEmpresa_Pfl_(citext, citext);
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresTodosEmpresa_Pfl_(usuario citext, cveempresa citext)
RETURNS TABLE (clave_trabajador citext, nombre citext, paterno citext, materno citext, nombre_completo citext,
               vigente citext, tipo_nomina citext, clave_compania citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, t.txt93, t.txt91, t.txt92,
           trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, ''))::citext, t.cve343,
           (SELECT min(e.cve63) FROM dbENC46 e WHERE e.clave_empresa = t.cve340)::citext, t.cve340
      FROM dbENC77 t
     WHERE t.NUM_DOC > 0 AND t.cve340 = $2
     ORDER BY t.cve107
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoSucursalesOpcionalByGrupo_Pfl_(usuario citext, cveempresa citext,
                                                                                   opcional citext)
RETURNS TABLE (clave_sucursal citext, nombre_sucursal citext, cvedes citext)
LANGUAGE sql STABLE AS $f$
    SELECT ''::citext, 'TODAS'::citext, 'TODAS'::citext WHERE $3 = 'S'
    UNION ALL
    SELECT x.clave_sucursal, x.nombre_sucursal, x.cvedes FROM (
        SELECT s.cve16 AS clave_sucursal, s.txt12 AS nombre_sucursal, (s.cve16 || ' - ' || s.txt12)::citext AS cvedes
          FROM dbENC7 s WHERE s.clave_empresa = $2 ORDER BY s.cve16) x
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresTodosEmpresaSucursalByGrupoEstado_PflABC_(usuario citext, cveempresa citext,
                                                                                           cvesucursal citext, estado citext)
RETURNS TABLE (clave_trabajador citext, nombre_completo citext, nombre citext, paterno citext, materno citext,
               clave_sucursal citext, vigente citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, ''))::citext,
           t.txt93, t.txt91, t.txt92, t.cve111, t.cve343
      FROM dbENC77 t
     WHERE t.NUM_DOC > 0 AND t.cve340 = $2 AND ($3 = '' OR t.cve111 = $3) AND ($4 = 'TODOS' OR t.cve343 = $4)
     ORDER BY t.cve107
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorFotografia_(clave_trabajador citext)
RETURNS TABLE (foto bytea)
LANGUAGE sql STABLE AS $f$
    SELECT t.foto FROM dbENC77 t WHERE t.NUM_DOC > 0 AND t.cve107 = $1 ORDER BY t.NUM_DOC LIMIT 1
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Acumulados (NC300010)
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorAcumuladosAnualesEmpresa_(clave_trabajador citext, anio int,
                                                                          cveempresa citext, operacion int)
RETURNS TABLE (clave_concepto citext, descripcion citext, anual float, aguinaldo float, ptu float, finiquito float,
               fondoahorro float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_CONCEPTO, c.txt79, a.Anual, a.Aguinaldo, a.Ptu, a.Finiquito, a.FondoAhorro
      FROM dbTrabAcum_A a LEFT JOIN dbENC49 c ON c.cve93 = a.CLAVE_CONCEPTO
     WHERE a.CLAVE_TRABAJADOR = $1 AND a.ANIO = $2 AND a.clave_empresa = $3
       AND ($4 = 1 OR (a.Tipo = 'D') = ($4 = 0))
     ORDER BY a.CLAVE_CONCEPTO
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorAcumuladosBimestralesEmpresa_(clave_trabajador citext, anio int,
                                                                              cveempresa citext, operacion int)
RETURNS TABLE (clave_concepto citext, descripcion citext, bimestre_1 float, bimestre_2 float, bimestre_3 float,
               bimestre_4 float, bimestre_5 float, bimestre_6 float)
LANGUAGE sql STABLE AS $f$
    SELECT b.CLAVE_CONCEPTO, c.txt79, b.Bimestre_1, b.Bimestre_2, b.Bimestre_3, b.Bimestre_4, b.Bimestre_5, b.Bimestre_6
      FROM dbTrabAcum_B b LEFT JOIN dbENC49 c ON c.cve93 = b.CLAVE_CONCEPTO
     WHERE b.CLAVE_TRABAJADOR = $1 AND b.ANIO = $2 AND b.clave_empresa = $3
       AND ($4 = 1 OR (b.Tipo = 'D') = ($4 = 0))
     ORDER BY b.CLAVE_CONCEPTO
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorAcumuladosMensualesEmpresa_(clave_trabajador citext, anio int,
                                                                            cveempresa citext, operacion int)
RETURNS TABLE (clave_concepto citext, descripcion citext, enero float, febrero float, marzo float, abril float,
               mayo float, junio float, julio float, agosto float, septiembre float, octubre float,
               noviembre float, diciembre float, existe_dif citext)
LANGUAGE sql STABLE AS $f$
    SELECT m.CLAVE_CONCEPTO, c.txt79, m.Enero, m.Febrero, m.Marzo, m.Abril, m.Mayo, m.Junio, m.Julio, m.Agosto,
           m.Septiembre, m.Octubre, m.Noviembre, m.Diciembre,
           (CASE WHEN EXISTS (
                SELECT 1
                  FROM (SELECT x.CLAVE_CONCEPTO, x.Enero + x.Febrero + x.Marzo + x.Abril + x.Mayo + x.Junio + x.Julio
                               + x.Agosto + x.Septiembre + x.Octubre + x.Noviembre + x.Diciembre AS total
                          FROM dbTrabAcum_M x WHERE x.CLAVE_TRABAJADOR = $1 AND x.anio = $2 AND x.clave_empresa = $3) sm
                  FULL JOIN (SELECT y.CLAVE_CONCEPTO, y.Anual AS total
                               FROM dbTrabAcum_A y WHERE y.CLAVE_TRABAJADOR = $1 AND y.ANIO = $2 AND y.clave_empresa = $3) sa
                    ON sa.CLAVE_CONCEPTO = sm.CLAVE_CONCEPTO
                 WHERE abs(coalesce(sm.total, 0) - coalesce(sa.total, 0)) >= 0.005)
                 THEN 'SI' ELSE 'NO' END)::citext
      FROM dbTrabAcum_M m LEFT JOIN dbENC49 c ON c.cve93 = m.CLAVE_CONCEPTO
     WHERE m.CLAVE_TRABAJADOR = $1 AND m.anio = $2 AND m.clave_empresa = $3
       AND ($4 = 1 OR (m.Tipo = 'D') = ($4 = 0))
     ORDER BY m.CLAVE_CONCEPTO
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertAcumuladoMensualTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, enero float, febrero float, marzo float, abril float, mayo float, junio float,
    julio float, agosto float, septiembre float, octubre float, noviembre float, diciembre float, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    INSERT INTO dbTrabAcum_M (CLAVE_TRABAJADOR, clave_empresa, anio, CLAVE_CONCEPTO, Enero, Febrero, Marzo, Abril,
                              Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre, Tipo)
    SELECT $2, $16, $1, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15,
           (SELECT c.cve94 FROM dbENC49 c WHERE c.cve93 = $3 LIMIT 1)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateAcumuladoMensualTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, enero float, febrero float, marzo float, abril float, mayo float, junio float,
    julio float, agosto float, septiembre float, octubre float, noviembre float, diciembre float, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbTrabAcum_M SET Enero = $4, Febrero = $5, Marzo = $6, Abril = $7, Mayo = $8, Junio = $9, Julio = $10,
                            Agosto = $11, Septiembre = $12, Octubre = $13, Noviembre = $14, Diciembre = $15
     WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $16 AND dbTrabAcum_M.anio = $1 AND CLAVE_CONCEPTO = $3
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_DeleteAcumuladoMensualTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbTrabAcum_M
     WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $4 AND dbTrabAcum_M.anio = $1 AND CLAVE_CONCEPTO = $3
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertAcumuladoAnualTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, anual float, aguinaldo float, ptu float, finiquito float, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    INSERT INTO dbTrabAcum_A (CLAVE_TRABAJADOR, clave_empresa, ANIO, CLAVE_CONCEPTO, Anual, Aguinaldo, Ptu, Finiquito, Tipo)
    SELECT $2, $8, $1, $3, $4, $5, $6, $7, (SELECT c.cve94 FROM dbENC49 c WHERE c.cve93 = $3 LIMIT 1)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateAcumuladoAnualTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, anual float, aguinaldo float, ptu float, finiquito float, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbTrabAcum_A SET Anual = $4, Aguinaldo = $5, Ptu = $6, Finiquito = $7
     WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $8 AND ANIO = $1 AND CLAVE_CONCEPTO = $3
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_DeleteAcumuladoAnualTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbTrabAcum_A WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $4 AND ANIO = $1 AND CLAVE_CONCEPTO = $3
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertAcumuladoBimestralTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, bimestre1 float, bimestre2 float, bimestre3 float, bimestre4 float, bimestre5 float,
    bimestre6 float, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    INSERT INTO dbTrabAcum_B (CLAVE_TRABAJADOR, clave_empresa, ANIO, CLAVE_CONCEPTO, Bimestre_1, Bimestre_2, Bimestre_3,
                              Bimestre_4, Bimestre_5, Bimestre_6, Tipo)
    SELECT $2, $10, $1, $3, $4, $5, $6, $7, $8, $9, (SELECT c.cve94 FROM dbENC49 c WHERE c.cve93 = $3 LIMIT 1)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateAcumuladoBimestralTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, bimestre1 float, bimestre2 float, bimestre3 float, bimestre4 float, bimestre5 float,
    bimestre6 float, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbTrabAcum_B SET Bimestre_1 = $4, Bimestre_2 = $5, Bimestre_3 = $6, Bimestre_4 = $7, Bimestre_5 = $8, Bimestre_6 = $9
     WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $10 AND ANIO = $1 AND CLAVE_CONCEPTO = $3
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_DeleteAcumuladoBimestralTrabajadorEmpresa_(anio int, clave_trabajador citext,
    clave_concepto citext, cveempresa citext)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbTrabAcum_B WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $4 AND ANIO = $1 AND CLAVE_CONCEPTO = $3
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- ABC de trabajadores (NC100010, sin clave)
-- ---------------------------------------------------------------------------------------------------------
-- Reglas de captura de la empresa (CLS_CATALOGOS.GetPropiedadesCatalogoCompanias): la base no guarda reglas por
-- empresa, así que cada empresa vuelve sin reglas (CC_APLICA 0), con clave de trabajador automática de 4 dígitos
-- con ceros a la izquierda, que el usuario puede cambiar (RESPETA_CVETRAB 'NO').
CREATE OR REPLACE FUNCTION sp_GetPropiedadesCatalogoCompanias_(clave_empresa citext)
RETURNS TABLE (cc_aplica int, cc_aplicadiasig int, cc_aplicafinsem int, cc_lun int, cc_mar int, cc_mie int, cc_jue int,
               cc_vie int, cc_sab int, cc_dom int, cc_horaini citext, cc_horafin citext, clave_automatica int,
               respeta_cvetrab citext, ceros_cvetrab citext, digitos_cvetrab int, comman int, blqbaja citext)
LANGUAGE sql STABLE AS $f$
    SELECT 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, '12:00', '12:00', 1, 'NO', 'SI', 4, 0, 'NO'
      FROM dbENC102 e WHERE e.cve153 = $1 LIMIT 1
$f$;

-- Siguiente clave de trabajador (CLS_TRABAJADOR.GetNextClaveTrabajadorByEmpresa, un escalar): la mayor clave
-- numérica de dbENC77 más uno, con ceros a la izquierda a 4 dígitos. La clave es única en todas las empresas
-- (cve107 identifica al trabajador), así que se toma la mayor de todas.
CREATE OR REPLACE FUNCTION sp_CLS_TRABAJADOR_GetTrabajadorNextClaveByEmpresa_(clave_empresa citext)
RETURNS TABLE (clave citext)
LANGUAGE sql STABLE AS $f$
    SELECT lpad((coalesce(max(t.cve107::text::bigint), 0) + 1)::text, 4, '0')::citext
      FROM dbENC77 t WHERE t.cve107 ~ '^[0-9]+$'
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Datos iniciales (entrada de prueba): dos conceptos y los acumulados de 2026 del trabajador 0001 (empresa 001).
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbENC49 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve93, txt79, cve94) VALUES
    (1, 1, '2026-01-01', 'ADMIN', '001', 'SUELDO', 'P'),
    (2, 2, '2026-01-01', 'ADMIN', '501', 'ISR', 'D')
ON CONFLICT DO NOTHING;

INSERT INTO dbTrabAcum_A (Num_Doc, CLAVE_TRABAJADOR, clave_empresa, ANIO, CLAVE_CONCEPTO, Anual, Aguinaldo, Tipo)
OVERRIDING SYSTEM VALUE VALUES
    (1, '0001', '001', 2026, '001', 182400, 7500, 'P'),
    (2, '0001', '001', 2026, '501', 21850.40, 0, 'D')
ON CONFLICT DO NOTHING;

INSERT INTO dbTrabAcum_B (Num_Doc, CLAVE_TRABAJADOR, clave_empresa, ANIO, CLAVE_CONCEPTO, Bimestre_1, Bimestre_2,
                          Bimestre_3, Bimestre_4, Bimestre_5, Bimestre_6, Tipo)
OVERRIDING SYSTEM VALUE VALUES
    (1, '0001', '001', 2026, '001', 30400, 30400, 30400, 30400, 30400, 30400, 'P')
ON CONFLICT DO NOTHING;

INSERT INTO dbTrabAcum_M (Num_Doc, CLAVE_TRABAJADOR, clave_empresa, anio, CLAVE_CONCEPTO, Enero, Febrero, Marzo, Abril,
                          Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre, Tipo)
OVERRIDING SYSTEM VALUE VALUES
    (1, '0001', '001', 2026, '001', 15200, 15200, 15200, 15200, 15200, 15200, 15200, 15200, 15200, 15200, 15200, 15200, 'P'),
    (2, '0001', '001', 2026, '501', 1820.87, 1820.87, 1820.87, 1820.87, 1820.87, 1820.87, 1820.87, 1820.87, 1820.87,
     1820.87, 1820.87, 1820.83, 'D')
ON CONFLICT DO NOTHING;
DO $d$ BEGIN
    PERFORM setval(pg_get_serial_sequence('dbtrabacum_a', 'num_doc'), greatest((SELECT max(Num_Doc) FROM dbTrabAcum_A), 1));
    PERFORM setval(pg_get_serial_sequence('dbtrabacum_b', 'num_doc'), greatest((SELECT max(Num_Doc) FROM dbTrabAcum_B), 1));
    PERFORM setval(pg_get_serial_sequence('dbtrabacum_m', 'num_doc'), greatest((SELECT max(Num_Doc) FROM dbTrabAcum_M), 1));
END $d$;
