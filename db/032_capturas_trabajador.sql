-- ABC de trabajadores de CAPTURAS (007 NC100010, sin clave) en la base del sistema (esquema espirit): lo que leen y
-- escriben las clases de trabajador de 014 (CLS_TRABAJADOR: carga, alta, modificación, documentos, fotografía,
-- historiales) y los catálogos que llenan las listas de la pantalla.
-- El trabajador es el book dbENC77 (030) con sus books de datos, ligados por número de documento (FieldNames de
-- GarreVel: CLS_DatosRecHumanosInfo, CLS_ImssEInfonavitInfo, CLS_DatosNominaInfo, CLS_DatosExtrasInfo):
--   dbENC77.num76 -> dbENC76 RH: txt134 calle, txt135 número, txt136 colonia, txt137 municipio, txt138 estado,
--                   txt139..txt141 teléfonos, txt143 sexo, txt144 estado civil, txt145 escolaridad, fha146 nacimiento,
--                   txt147 lugar de nacimiento, txt148/txt149 padre/madre, num81 CP, txt488 nacionalidad, txt586 carrera,
--                   localidad, cve_instituto, estadonivel
--   dbENC77.num74 -> dbENC70 IMSS/Infonavit: txt106 afiliación, txt107 CURP, txt108 afore, txt109 unidad médica,
--                   txt110 tipo de contratación, txt111 semana reducida, txt113 crédito, fha114 inicio, fha115
--                   otorgamiento, txt116 tipo de crédito, num71 aportación, num72 valor crédito, num73 valor bimestre,
--                   tipo_mov_inf, JORNADA
--   dbENC77.num75 -> dbENC73 nómina: txt123 RFC (también en dbENC77.txt123, que leen el cálculo y los reportes),
--                   txt124 comisiones, txt125 cuenta, txt126 control interno, txt130/txt131 descansos, cve116 tipo de
--                   nómina, cve117 turno, cve118 tipo de pago, cve119 PTU, cve120 cuota sindical, banco,
--                   numero_tarjeta, CLABE, REGIMEN_CONT, TURNO_ACTUAL
--   dbENC77.num77 -> dbENC78 extras: cve121 calcular nómina, fha153 tarjeta de salud, txt155 inducción, txt156 locker,
--                   txt157 referencia, fha535 FM3, txt536/txt537 llamar en caso de accidente, omite_calculo y los
--                   demás con el nombre del parámetro (tipo_sangre, beneficiario1..4, ...)
--   dbENC77 pensión: num336 oficio, fha572 inicio, num337 valor, fha573 otorgamiento, num338 tipo, num339 tratamiento
-- Las columnas de esos books están en sus CREATE TABLE (030, 060, 061). Un trabajador que comparte su book con otro
-- (los sembrados comparten el dbENC73 1) recibe uno propio, copia del compartido, la primera vez que se graba
-- (trabajador_libro_).
-- Tablas nuevas:
--   dbTRABREQUISITOS     requisitos de contratación por trabajador y empresa (doc_* 1/0, sino* requerido 1/0) y las
--                        imágenes de los documentos (img_*, en el orden de btnFile1..18 / btnImp1..18)
--   dbTRABHISTORIAL      historial de sucursales (TIPO 'S'), departamentos ('D') y puestos ('P')
--   dbTRABEXTRA          datos extras libres por trabajador y empresa (007 CLS_DATOsEXTRAS, botón "Otros...")
--   dbDEPTOPUESTO        relación departamento-puesto: tipo de factor, tipo de trabajador y centro de costos
--   dbDET4               detalle de los tipos de integración (dbENC4, 068) por años de antigüedad (cve9): días de
--                        aguinaldo y vacaciones (LFT 2023), prima vacacional y factor num7 = 1 + (aguinaldo + vacaciones
--                        x prima) / 365
--   dbENC133             turnos (book Turnos: cve24 clave, txt18 descripción)
--   dbCAUSACAMBIOPUESTO  causas de cambio de puesto (CLS_CausaCambioPuesto: cve154, txt229, cve_empresa)
--   dbTIPOSJORNADAS      tipos de jornada; dbCAT_CARRERAS carreras por nivel de estudios; dbCODIGOSPOSTALES
--   dbCAT_BANCOS         bancos (clave SAT, nombre) del combo Banco; lo lee sp_CAT_GetCatalogoBancos_ (033)
-- Validaciones (escalar o renglón EXISTE): verdadero = el valor ya es de otro trabajador.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

-- ---------------------------------------------------------------------------------------------------------
-- Tablas
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbTRABREQUISITOS (
    CLAVE_TRABAJADOR citext NOT NULL,
    clave_empresa    citext NOT NULL,
    doc_acta int DEFAULT 0, doc_comprobante int DEFAULT 0, doc_credencial int DEFAULT 0, doc_constancia int DEFAULT 0,
    doc_imss int DEFAULT 0, doc_fotos int DEFAULT 0, doc_curp int DEFAULT 0, doc_rfc int DEFAULT 0,
    doc_tarjeta int DEFAULT 0, doc_sinotarjeta int DEFAULT 0, doc_croc int DEFAULT 0, doc_sinocroc int DEFAULT 0,
    doc_antecedentes int DEFAULT 0, doc_sinoantecedentes int DEFAULT 0, doc_cartilla int DEFAULT 0,
    doc_sinocartilla int DEFAULT 0, doc_licencia int DEFAULT 0, doc_sinolicencia int DEFAULT 0,
    doc_retencion int DEFAULT 0, doc_laborales int DEFAULT 0, doc_nogravidez int DEFAULT 0,
    doc_sinonogravidez int DEFAULT 0, doc_induccion int DEFAULT 0, doc_poliza int DEFAULT 0,
    img_acta bytea, img_comprobante_dom bytea, img_cred_elector bytea, img_cons_estudios bytea, img_imss bytea,
    img_curp bytea, img_rfc bytea, img_fotos bytea, img_retencion bytea, img_laborales bytea, img_induccion bytea,
    img_poliza bytea, img_tarjeta_salud bytea, img_croc bytea, img_antecedentes bytea, img_cartilla bytea,
    img_licencia_manejo bytea, img_nogravidez bytea,
    PRIMARY KEY (CLAVE_TRABAJADOR, clave_empresa)
);

CREATE TABLE IF NOT EXISTS dbTRABHISTORIAL (
    ID               int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_TRABAJADOR citext NOT NULL,
    clave_empresa    citext NOT NULL,
    TIPO             citext NOT NULL,
    fecha_cambio     timestamp NOT NULL,
    clave            citext NOT NULL,
    tipo_cambio      citext NULL,
    causa_cambio     citext NULL,
    rca              citext NULL,
    USUARIO          citext NULL
);

CREATE TABLE IF NOT EXISTS dbTRABEXTRA (
    ID               int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_TRABAJADOR citext NOT NULL,
    clave_empresa    citext NOT NULL,
    F_BAJA_CONTRATO  timestamp NULL,
    HR_ENTRADA       citext NULL,
    HR_SALIDA        citext NULL,
    SALIDA_COMER     citext NULL,
    -- ExportaHorasExtras (035): maestros (Form6) y cuentas SIVALE (Form12).
    MAESTRO int NOT NULL DEFAULT 0, cuenta_sivale citext NULL, tarjeta_sivale citext NULL
);

CREATE TABLE IF NOT EXISTS dbDEPTOPUESTO (
    clave_empresa   citext NOT NULL,
    clave_depto     citext NOT NULL,
    clave_puesto    citext NOT NULL,
    clave_factor    citext NULL,
    tipo_trabajador citext NULL,
    clave_centro    citext NULL,
    PRIMARY KEY (clave_empresa, clave_depto, clave_puesto)
);

CREATE TABLE IF NOT EXISTS dbDET4 (
    idDet   int NOT NULL PRIMARY KEY,
    NUM_DOC int NOT NULL,
    cve9    int NOT NULL,
    num2    float NULL,
    num3    float NULL,
    num4    float NULL,
    num7    float NULL
);

CREATE TABLE IF NOT EXISTS dbENC133 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    NUM_DOC       int NULL,
    cve24         citext NULL,
    txt18         citext NULL,
    clave_empresa citext NULL
);

CREATE TABLE IF NOT EXISTS dbCAUSACAMBIOPUESTO (
    cve154      citext NOT NULL,
    txt229      citext NULL,
    cve_empresa citext NOT NULL,
    PRIMARY KEY (cve154, cve_empresa)
);

CREATE TABLE IF NOT EXISTS dbTIPOSJORNADAS (
    cve198 citext NOT NULL PRIMARY KEY,
    txt363 citext NULL
);

CREATE TABLE IF NOT EXISTS dbCAT_CARRERAS (
    CLAVE_CARRERA    citext NOT NULL PRIMARY KEY,
    NOMBRE_CARRERA   citext NULL,
    LIGA_ESCOLARIDAD citext NULL
);

CREATE TABLE IF NOT EXISTS dbCAT_BANCOS (
    clave  citext NOT NULL PRIMARY KEY,
    nombre citext NULL
);

CREATE TABLE IF NOT EXISTS dbCODIGOSPOSTALES (
    codpos        citext NOT NULL PRIMARY KEY,
    CLAVE_ENTIDAD int NOT NULL,
    desmun        citext NULL
);

-- ---------------------------------------------------------------------------------------------------------
-- El book de datos (tabla, columna de liga en dbENC77) del trabajador: el suyo, o uno nuevo (copia del que comparte
-- con otro trabajador, o vacío) que queda ligado a él. Nulo si la clave no existe.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION trabajador_libro_(clave citext, liga text, tabla text)
RETURNS int
LANGUAGE plpgsql AS $f$
DECLARE t_doc int; t_liga int; nuevo int; n int;
BEGIN
    EXECUTE format('SELECT NUM_DOC, %I FROM dbENC77 WHERE NUM_DOC > 0 AND cve107 = $1 ORDER BY NUM_DOC LIMIT 1', liga)
       INTO t_doc, t_liga USING clave;
    IF t_doc IS NULL THEN RETURN NULL; END IF;
    IF t_liga IS NOT NULL THEN
        EXECUTE format('SELECT count(*) FROM dbENC77 WHERE %I = $1 AND NUM_DOC <> $2', liga) INTO n USING t_liga, t_doc;
        IF n = 0 THEN
            EXECUTE format('SELECT count(*) FROM %I WHERE NUM_DOC = $1', tabla) INTO n USING t_liga;
            IF n > 0 THEN RETURN t_liga; END IF;
        END IF;
    END IF;
    EXECUTE format('SELECT coalesce(max(NUM_DOC), 0) + 1 FROM %I', tabla) INTO nuevo;
    EXECUTE format('INSERT INTO %1$I SELECT (jsonb_populate_record(NULL::%1$I, to_jsonb(x) || jsonb_build_object(''num_doc'', $2))).* '
                   'FROM %1$I x WHERE x.NUM_DOC = $1 LIMIT 1', tabla) USING t_liga, nuevo;
    GET DIAGNOSTICS n = ROW_COUNT;
    IF n = 0 THEN EXECUTE format('INSERT INTO %I (NUM_DOC) VALUES ($1)', tabla) USING nuevo; END IF;
    EXECUTE format('UPDATE dbENC77 SET %I = $1 WHERE NUM_DOC = $2', liga) USING nuevo, t_doc;
    RETURN nuevo;
END $f$;

-- ---------------------------------------------------------------------------------------------------------
-- Carga del trabajador (CLS_TRABAJADOR.ExisteTrabajador, GetTrabajadorDatos{Rh,Nomina,Infonavit,Extras,Pension},
-- GetTrabajadorRequisitosContratacion). Los datos generales los da sp_GRL_GetTrabajadorDatosGeneral_ (030).
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_GRL_GetExisteClaveTrabajador_(clave_trabajador citext)
RETURNS TABLE (existe boolean)
LANGUAGE sql STABLE AS $f$
    SELECT EXISTS (SELECT 1 FROM dbENC77 t WHERE t.NUM_DOC > 0 AND t.cve107 = $1)
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorDatosRH_(clave_trabajador citext)
RETURNS TABLE (calle citext, numero citext, colonia citext, poblacion citext, estado citext, telefono citext,
               telefono2 citext, telefono3 citext, sexo citext, estado_civil citext, escolaridad citext,
               fecha_nacimiento timestamp, lugar_nacimiento citext, padre citext, madre citext, cp float,
               nacionalidad citext, carrera citext, localidad citext, cve_instituto citext, estadonivel int)
LANGUAGE sql STABLE AS $f$
    SELECT r.txt134, r.txt135, r.txt136, r.txt137, r.txt138, r.txt139, r.txt140, r.txt141, r.txt143, r.txt144,
           r.txt145, r.fha146, r.txt147, r.txt148, r.txt149, r.num81, r.txt488, r.txt586, r.localidad,
           r.cve_instituto, r.estadonivel
      FROM dbENC77 t JOIN dbENC76 r ON r.NUM_DOC = t.num76
     WHERE t.NUM_DOC > 0 AND t.cve107 = $1
     ORDER BY t.NUM_DOC LIMIT 1
$f$;

-- APLICA_SUBS: 'SI' (el subsidio se aplica).
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorDatosNomina_(clave_trabajador citext)
RETURNS TABLE (rfc citext, clave_nomina citext, descnomina citext, clave_turno citext, cuenta citext, ptu citext,
               cuota_sindical boolean, control_interno citext, descanso1 citext, descanso2 citext, comisiones citext,
               tipo_pago citext, banco citext, numero_tarjeta citext, clabe citext, regimen int, turno_actual citext,
               aplica_subs citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.txt123, n.cve116, e.txt60, n.cve117, n.txt125, n.cve119, n.cve120, n.txt126, n.txt130, n.txt131,
           n.txt124, n.cve118, n.banco, n.numero_tarjeta, n.CLABE, n.REGIMEN_CONT, n.TURNO_ACTUAL, 'SI'::citext
      FROM dbENC77 t
      LEFT JOIN dbENC73 n ON n.NUM_DOC = t.num75
      LEFT JOIN dbENC46 e ON e.cve63 = n.cve116 AND e.clave_empresa = t.cve340
     WHERE t.NUM_DOC > 0 AND t.cve107 = $1
     ORDER BY t.NUM_DOC LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorDatosImss_(clave_trabajador citext)
RETURNS TABLE (afiliacion citext, curp citext, afore citext, unidad_medica citext, tipo_contratacion citext,
               semana_reducida citext, folio_credito citext, fecha_inicio timestamp, fecha_otorgamiento timestamp,
               tipo_credito int, aportacion_adicional float, valor_credito float, valor_bimestral float,
               tipo_mov int, jornada citext)
LANGUAGE sql STABLE AS $f$
    SELECT i.txt106, i.txt107, i.txt108, i.txt109, i.txt110, i.txt111, i.txt113, i.fha114, i.fha115,
           CASE WHEN i.txt116 ~ '^[0-9]+$' THEN i.txt116::int ELSE 0 END,
           i.num71, i.num72, i.num73, i.tipo_mov_inf, i.JORNADA
      FROM dbENC77 t JOIN dbENC70 i ON i.NUM_DOC = t.num74
     WHERE t.NUM_DOC > 0 AND t.cve107 = $1
     ORDER BY t.NUM_DOC LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorDatosExtras_(clave_trabajador citext)
RETURNS TABLE (calcular_nomina citext, tarjeta_salud timestamp, induccion citext, locker citext, referencia citext,
               vencimiento_fm3 timestamp, llamar_accidente citext, telefono_accidente citext, tipo_sangre citext,
               puntuacion float, beneficiario1 citext, porcentaje1 float, beneficiario2 citext, porcentaje2 float,
               beneficiario3 citext, porcentaje3 float, beneficiario4 citext, porcentaje4 float,
               vencimiento_fm2 timestamp, desplazado int, omite_calculo int, vig_tarjeta citext,
               correo_electronico citext)
LANGUAGE sql STABLE AS $f$
    SELECT x.cve121, x.fha153, x.txt155, x.txt156, x.txt157, x.fha535, x.txt536, x.txt537, x.tipo_sangre, x.puntuacion,
           x.beneficiario1, x.porcentaje1, x.beneficiario2, x.porcentaje2, x.beneficiario3, x.porcentaje3,
           x.beneficiario4, x.porcentaje4, x.vencimiento_fm2, x.desplazado, x.omite_calculo, x.vig_tarjeta,
           x.correo_electronico
      FROM dbENC77 t JOIN dbENC78 x ON x.NUM_DOC = t.num77
     WHERE t.NUM_DOC > 0 AND t.cve107 = $1
     ORDER BY t.NUM_DOC LIMIT 1
$f$;

-- Lo lee con ExecuteReader y Read() sin revisar: siempre un renglón para un trabajador que existe.
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorDatosPension_(clave_trabajador citext)
RETURNS TABLE (oficio_pension int, inicio_pension timestamp, valor_pension float, otorga_pension timestamp,
               tipo_pension int, tratamiento_pension int)
LANGUAGE sql STABLE AS $f$
    SELECT t.num336, t.fha572, t.num337, t.fha573, t.num338, t.num339
      FROM dbENC77 t WHERE t.NUM_DOC > 0 AND t.cve107 = $1 ORDER BY t.NUM_DOC LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorRequisitosContratacion_(clave_trabajador citext, clave_empresa citext)
RETURNS TABLE (sp_acta int, sp_comprobante int, sp_credencial int, sp_constancia int, sp_imss int, sp_fotos int,
               sp_curp int, sp_rfc int, sp_tarjeta int, sp_sinotarjeta int, sp_croc int, sp_sinocroc int,
               sp_antecedentes int, sp_sinoantecedentes int, sp_cartilla int, sp_sinocartilla int, sp_licencia int,
               sp_sinolicencia int, sp_retencion int, sp_laborales int, sp_nogravidez int, sp_sinonogravidez int,
               sp_induccion int, sp_poliza int, img_acta bytea, img_comprobante_dom bytea, img_cred_elector bytea,
               img_cons_estudios bytea, img_imss bytea, img_curp bytea, img_rfc bytea, img_fotos bytea,
               img_retencion bytea, img_laborales bytea, img_induccion bytea, img_poliza bytea,
               img_tarjeta_salud bytea, img_croc bytea, img_antecedentes bytea, img_cartilla bytea,
               img_licencia_manejo bytea, img_nogravidez bytea)
LANGUAGE sql STABLE AS $f$
    SELECT r.doc_acta, r.doc_comprobante, r.doc_credencial, r.doc_constancia, r.doc_imss, r.doc_fotos, r.doc_curp,
           r.doc_rfc, r.doc_tarjeta, r.doc_sinotarjeta, r.doc_croc, r.doc_sinocroc, r.doc_antecedentes,
           r.doc_sinoantecedentes, r.doc_cartilla, r.doc_sinocartilla, r.doc_licencia, r.doc_sinolicencia,
           r.doc_retencion, r.doc_laborales, r.doc_nogravidez, r.doc_sinonogravidez, r.doc_induccion, r.doc_poliza,
           r.img_acta, r.img_comprobante_dom, r.img_cred_elector, r.img_cons_estudios, r.img_imss, r.img_curp,
           r.img_rfc, r.img_fotos, r.img_retencion, r.img_laborales, r.img_induccion, r.img_poliza,
           r.img_tarjeta_salud, r.img_croc, r.img_antecedentes, r.img_cartilla, r.img_licencia_manejo, r.img_nogravidez
      FROM dbTRABREQUISITOS r WHERE r.CLAVE_TRABAJADOR = $1 AND r.clave_empresa = $2
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Alta y modificación (CLS_TRABAJADOR.Alta / Modificacion): datos generales en dbENC77, los books de datos.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorDatosGenerales_(
    clave_trabajador citext, nombre citext, paterno citext, materno citext, clave_compania citext,
    clave_sucursal citext, clave_centro citext, clave_depto citext, clave_puesto citext, clave_factor citext,
    factor float, sueldo_diario float, sueldo_integrado float, sueldo_variable float, sueldo_infonavit float,
    tipo_trabajador citext, fecha_ingreso timestamp, fecha_alta timestamp, vigente boolean, usuario citext,
    sueldo_mensual float, cve_cambio_puesto citext, fecha_antiguedad timestamp, antiguedad float, req_personal citext)
RETURNS void
LANGUAGE plpgsql AS $f$
DECLARE n int;
BEGIN
    IF EXISTS (SELECT 1 FROM dbENC77 t WHERE t.cve107 = $1) THEN
        RAISE EXCEPTION 'La clave de trabajador % ya existe', $1;
    END IF;
    SELECT coalesce(max(t.CVE_ENC), 0) + 1 INTO n FROM dbENC77 t;
    INSERT INTO dbENC77 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve107, txt93, txt91, txt92, cve340, cve111, cve342,
                         cve109, cve110, TIPO_FACTOR, num316, num65, num67, num66, num273, cve329, fha90, fha569,
                         cve343, sueldo_mensual, Fecha_Antiguedad, ANTIGUEDAD, REQUISICION)
    VALUES (n, n, now(), $20, $1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18,
            CASE WHEN $19 THEN 'SI' ELSE 'NO' END, $21, $23, $24, $25);
END $f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorDatosGenerales_(
    clave_trabajador citext, nombre citext, paterno citext, materno citext, clave_compania citext,
    clave_sucursal citext, clave_centro citext, clave_depto citext, clave_puesto citext, clave_factor citext,
    factor float, sueldo_diario float, sueldo_integrado float, sueldo_variable float, sueldo_infonavit float,
    tipo_trabajador citext, fecha_ingreso timestamp, fecha_alta timestamp, vigente boolean, usuario citext,
    antiguedad float, sueldo_mensual float, req_personal citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbENC77 SET FHA_CAMBIO = now(), USUARIO = $20, txt93 = $2, txt91 = $3, txt92 = $4, cve340 = $5,
           cve111 = $6, cve342 = $7, cve109 = $8, cve110 = $9, TIPO_FACTOR = $10, num316 = $11, num65 = $12,
           num67 = $13, num66 = $14, num273 = $15, cve329 = $16, fha90 = $17, fha569 = $18,
           cve343 = CASE WHEN $19 THEN 'SI' ELSE 'NO' END, ANTIGUEDAD = $21, sueldo_mensual = $22, REQUISICION = $23
     WHERE cve107 = $1
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorDatosRH_(
    clave_trabajador citext, calle citext, numero citext, colonia citext, cp float, telefono1 citext,
    telefono2 citext, telefono3 citext, poblacion citext, padre citext, madre citext, sexo citext,
    estado_civil citext, fecha_nacimiento timestamp, nacionalidad citext, escolaridad citext, carrera citext,
    estado citext, lugar_nacimiento citext, usuario citext, localidad citext, estadonivel int, cveinstituto citext)
RETURNS void
LANGUAGE plpgsql AS $f$
DECLARE d int := trabajador_libro_($1, 'num76', 'dbenc76');
BEGIN
    UPDATE dbENC76 SET txt134 = $2, txt135 = $3, txt136 = $4, num81 = $5, txt139 = $6, txt140 = $7, txt141 = $8,
           txt137 = $9, txt148 = $10, txt149 = $11, txt143 = $12, txt144 = $13, fha146 = $14, txt488 = $15,
           txt145 = $16, txt586 = $17, txt138 = $18, txt147 = $19, localidad = $21, estadonivel = $22,
           cve_instituto = $23
     WHERE NUM_DOC = d;
END $f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorDatosRH_(
    clave_trabajador citext, calle citext, numero citext, colonia citext, cp float, telefono1 citext,
    telefono2 citext, telefono3 citext, poblacion citext, padre citext, madre citext, sexo citext,
    estado_civil citext, fecha_nacimiento timestamp, nacionalidad citext, escolaridad citext, carrera citext,
    estado citext, lugar_nacimiento citext, usuario citext, localidad citext, estadonivel int, cveinstituto citext)
RETURNS void
LANGUAGE sql AS $f$
    SELECT sp_CAP_UpdateTrabajadorDatosRH_($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16,
                                           $17, $18, $19, $20, $21, $22, $23)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorDatosNomina_(
    clave_trabajador citext, rfc citext, comisiones citext, cuenta_banco citext, clave_turno citext,
    control_interno citext, descanso1 citext, descanso2 citext, clave_nomina citext, tipo_pago citext, ptu citext,
    cuota_sindical boolean, usuario citext, banco citext, numero_tarjeta citext, clabe citext, regimen int)
RETURNS void
LANGUAGE plpgsql AS $f$
DECLARE d int := trabajador_libro_($1, 'num75', 'dbenc73');
BEGIN
    UPDATE dbENC73 SET txt123 = $2, txt124 = $3, txt125 = $4, cve117 = $5, txt126 = $6, txt130 = $7, txt131 = $8,
           cve116 = $9, cve118 = $10, cve119 = $11, cve120 = $12, banco = $14, numero_tarjeta = $15, CLABE = $16,
           REGIMEN_CONT = $17
     WHERE NUM_DOC = d;
    UPDATE dbENC77 SET txt123 = $2 WHERE cve107 = $1;
END $f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorDatosNomina_(
    clave_trabajador citext, rfc citext, comisiones citext, cuenta_banco citext, clave_turno citext,
    control_interno citext, descanso1 citext, descanso2 citext, clave_nomina citext, tipo_pago citext, ptu citext,
    cuota_sindical boolean, usuario citext, banco citext, numero_tarjeta citext, clabe citext, regimen int)
RETURNS void
LANGUAGE sql AS $f$
    SELECT sp_CAP_UpdateTrabajadorDatosNomina_($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorDatosImssInfonavit_(
    clave_trabajador citext, afiliacion citext, curp citext, afore citext, aportacion_adicional float,
    tipo_contrato citext, semana_reducida citext, folio_credito citext, fecha_inicio_credito timestamp,
    valor_credito float, valor_bimestral float, fecha_otorgamiento timestamp, unidad_medica citext, tipo_credito int,
    usuario citext, tipojornada citext)
RETURNS void
LANGUAGE plpgsql AS $f$
DECLARE d int := trabajador_libro_($1, 'num74', 'dbenc70');
BEGIN
    UPDATE dbENC70 SET txt106 = $2, txt107 = $3, txt108 = $4, num71 = $5, txt110 = $6, txt111 = $7, txt113 = $8,
           fha114 = $9, num72 = $10, num73 = $11, fha115 = $12, txt109 = $13, txt116 = $14, JORNADA = $16,
           tipo_mov_inf = coalesce(tipo_mov_inf, 1)
     WHERE NUM_DOC = d;
END $f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorDatosImssInfonavit_(
    clave_trabajador citext, afiliacion citext, curp citext, afore citext, aportacion_adicional float,
    tipo_contrato citext, semana_reducida citext, folio_credito citext, fecha_inicio_credito timestamp,
    valor_credito float, valor_bimestral float, fecha_otorgamiento timestamp, unidad_medica citext, tipo_credito int,
    usuario citext, tipojornada citext)
RETURNS void
LANGUAGE sql AS $f$
    SELECT sp_CAP_UpdateTrabajadorDatosImssInfonavit_($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14,
                                                      $15, $16)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorDatosExtras_(
    clave_trabajador citext, calcular_nomina boolean, tarjeta_salud timestamp, induccion citext, locker citext,
    referencia citext, vencimiento_fm3 timestamp, llamar_accidente citext, telefono_accidente citext,
    tipo_sangre citext, puntuacion float, beneficiario1 citext, porcentaje1 float, beneficiario2 citext,
    porcentaje2 float, beneficiario3 citext, porcentaje3 float, beneficiario4 citext, porcentaje4 float,
    vencimiento_fm2 timestamp, desplazado int, omitecalculo int, usuario citext, vig_tarjeta citext,
    correo_electronico citext)
RETURNS void
LANGUAGE plpgsql AS $f$
DECLARE d int := trabajador_libro_($1, 'num77', 'dbenc78');
BEGIN
    UPDATE dbENC78 SET cve121 = CASE WHEN $2 THEN 'SI' ELSE 'NO' END, fha153 = $3, txt155 = $4, txt156 = $5,
           txt157 = $6, fha535 = $7, txt536 = $8, txt537 = $9, tipo_sangre = $10, puntuacion = $11,
           beneficiario1 = $12, porcentaje1 = $13, beneficiario2 = $14, porcentaje2 = $15, beneficiario3 = $16,
           porcentaje3 = $17, beneficiario4 = $18, porcentaje4 = $19, vencimiento_fm2 = $20, desplazado = $21,
           omite_calculo = $22, vig_tarjeta = $24, correo_electronico = $25
     WHERE NUM_DOC = d;
END $f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorDatosExtras_(
    clave_trabajador citext, calcular_nomina boolean, tarjeta_salud timestamp, induccion citext, locker citext,
    referencia citext, vencimiento_fm3 timestamp, llamar_accidente citext, telefono_accidente citext,
    tipo_sangre citext, puntuacion float, beneficiario1 citext, porcentaje1 float, beneficiario2 citext,
    porcentaje2 float, beneficiario3 citext, porcentaje3 float, beneficiario4 citext, porcentaje4 float,
    vencimiento_fm2 timestamp, desplazado int, omitecalculo int, usuario citext, vig_tarjeta citext,
    clave_empresa citext, correo_electronico citext)
RETURNS void
LANGUAGE sql AS $f$
    SELECT sp_CAP_UpdateTrabajadorDatosExtras_($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16,
                                               $17, $18, $19, $20, $21, $22, $23, $24, $26)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorDatosPension_(
    clave_trabajador citext, oficio_pension int, inicio_pension timestamp, valor_pension float,
    otorga_pension timestamp, tipo_pension int, tratamiento_pension int, usuario citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbENC77 SET num336 = $2, fha572 = $3, num337 = $4, fha573 = $5, num338 = $6, num339 = $7 WHERE cve107 = $1
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorDatosPension_(
    clave_trabajador citext, oficio_pension int, inicio_pension timestamp, valor_pension float,
    otorga_pension timestamp, tipo_pension int, tratamiento_pension int, usuario citext)
RETURNS void
LANGUAGE sql AS $f$
    SELECT sp_CAP_UpdateTrabajadorDatosPension_($1, $2, $3, $4, $5, $6, $7, $8)
$f$;

-- Movimiento afiliatorio (A alta, M modificación de salario, R reingreso) en dbENC89 (uno por trabajador) / dbDET89.
CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorMovimiento_(
    clave_trabajador citext, fecha timestamp, fecha_imss timestamp, tipo citext, tipo_baja citext,
    clasificacion citext, salario_diario float, salario_variable float, salario_integrado float,
    salario_infonavit float, usuario citext, causacambio citext, clave_empresa citext)
RETURNS void
LANGUAGE plpgsql AS $f$
DECLARE enc int;
BEGIN
    SELECT m.NUM_DOC INTO enc FROM dbENC89 m WHERE m.cve139 = $1 ORDER BY m.NUM_DOC LIMIT 1;
    IF enc IS NULL THEN
        SELECT coalesce(max(m.CVE_ENC), 0) + 1 INTO enc FROM dbENC89 m;
        INSERT INTO dbENC89 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve139, txt170, txt230, txt231, clave_empresa)
        SELECT enc, enc, now(), $11, t.cve107, t.txt93, t.txt91, t.txt92, $13
          FROM dbENC77 t WHERE t.cve107 = $1 ORDER BY t.NUM_DOC LIMIT 1;
    END IF;
    INSERT INTO dbDET89 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha188, fha189, cve144, cve145, txt190, num102,
                         num103, num104, num272)
    SELECT coalesce(max(d.idDet), 0) + 1, enc, enc, now(), $11, $2, $3, $4, nullif($5, ''), nullif($12, ''), $7, $8, $9,
           $10
      FROM dbDET89 d;
END $f$;

-- Requisitos de contratación: el renglón del trabajador y la empresa (alta o cambio).
CREATE OR REPLACE FUNCTION sp_CAP_ActualizaRequisitosContratacion_(
    clave_trabajador citext, clave_empresa citext, doc_acta int, doc_comprobante int, doc_credencial int,
    doc_constancia int, doc_imss int, doc_fotos int, doc_curp int, doc_rfc int, doc_tarjeta int,
    doc_sinotarjeta int, doc_croc int, doc_sinocroc int, doc_antecedentes int, doc_sinoantecedentes int,
    doc_cartilla int, doc_sinocartilla int, doc_licencia int, doc_sinolicencia int, doc_retencion int,
    doc_laborales int, doc_nogravidez int, doc_sinonogravidez int, doc_induccion int, doc_poliza int)
RETURNS void
LANGUAGE sql AS $f$
    INSERT INTO dbTRABREQUISITOS (CLAVE_TRABAJADOR, clave_empresa) VALUES ($1, $2) ON CONFLICT DO NOTHING;
    UPDATE dbTRABREQUISITOS SET doc_acta = $3, doc_comprobante = $4, doc_credencial = $5, doc_constancia = $6,
           doc_imss = $7, doc_fotos = $8, doc_curp = $9, doc_rfc = $10, doc_tarjeta = $11, doc_sinotarjeta = $12,
           doc_croc = $13, doc_sinocroc = $14, doc_antecedentes = $15, doc_sinoantecedentes = $16, doc_cartilla = $17,
           doc_sinocartilla = $18, doc_licencia = $19, doc_sinolicencia = $20, doc_retencion = $21,
           doc_laborales = $22, doc_nogravidez = $23, doc_sinonogravidez = $24, doc_induccion = $25, doc_poliza = $26
     WHERE CLAVE_TRABAJADOR = $1 AND clave_empresa = $2;
$f$;

-- La imagen del documento @numcampo (1..18, el orden de los botones btnFile / btnImp) del trabajador; regresa 1.
CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorDocumentoRequisito_(clave_trabajador citext, clave_empresa citext,
                                                                      ruta citext, numcampo int, documento bytea)
RETURNS TABLE (grabado int)
LANGUAGE plpgsql AS $f$
BEGIN
    INSERT INTO dbTRABREQUISITOS (CLAVE_TRABAJADOR, clave_empresa) VALUES ($1, $2) ON CONFLICT DO NOTHING;
    EXECUTE format('UPDATE dbTRABREQUISITOS SET %I = $1 WHERE CLAVE_TRABAJADOR = $2 AND clave_empresa = $3',
                   (ARRAY['img_acta', 'img_comprobante_dom', 'img_cred_elector', 'img_cons_estudios', 'img_imss',
                          'img_curp', 'img_rfc', 'img_fotos', 'img_retencion', 'img_laborales', 'img_induccion',
                          'img_poliza', 'img_tarjeta_salud', 'img_croc', 'img_antecedentes', 'img_cartilla',
                          'img_licencia_manejo', 'img_nogravidez'])[$4])
       USING $5, $1, $2;
    RETURN QUERY SELECT 1;
END $f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorFotografia_(clave_trabajador citext, foto bytea)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbENC77 SET foto = $2 WHERE cve107 = $1
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Validaciones de la captura
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_PRO_ValidaRFCTrabajador_(clave_trabajador citext, rfc citext, empresa citext)
RETURNS TABLE (existe boolean)
LANGUAGE sql STABLE AS $f$
    SELECT EXISTS (SELECT 1 FROM dbENC77 t WHERE t.cve340 = $3 AND t.cve107 <> $1 AND t.txt123 = $2)
$f$;

CREATE OR REPLACE FUNCTION sp_PRO_ValidaCURPTrabajador_(clave_trabajador citext, curp citext, empresa citext)
RETURNS TABLE (existe boolean)
LANGUAGE sql STABLE AS $f$
    SELECT EXISTS (SELECT 1 FROM dbENC77 t JOIN dbENC70 i ON i.NUM_DOC = t.num74
                    WHERE t.cve340 = $3 AND t.cve107 <> $1 AND i.txt107 = $2)
$f$;

CREATE OR REPLACE FUNCTION sp_PRO_ValidaAfiliacionTrabajador_(clave_trabajador citext, afiliacion citext, empresa citext)
RETURNS TABLE (existe boolean)
LANGUAGE sql STABLE AS $f$
    SELECT EXISTS (SELECT 1 FROM dbENC77 t JOIN dbENC70 i ON i.NUM_DOC = t.num74
                    WHERE t.cve340 = $3 AND t.cve107 <> $1 AND i.txt106 = $2)
$f$;

-- Cuenta bancaria (@TIPO 'CTA'), CLABE ('CLA') o tarjeta ('TAR') de otro trabajador.
CREATE OR REPLACE FUNCTION sp_ValidaCuentas_(cve_trab citext, valor citext, tipo citext)
RETURNS TABLE (existe boolean)
LANGUAGE sql STABLE AS $f$
    SELECT EXISTS (SELECT 1 FROM dbENC77 t JOIN dbENC73 n ON n.NUM_DOC = t.num75
                    WHERE t.cve107 <> $1
                      AND CASE upper($3) WHEN 'CTA' THEN n.txt125 WHEN 'CLA' THEN n.CLABE ELSE n.numero_tarjeta END = $2)
$f$;

-- Estado (su nombre, que es el valor de cmbEstado) y municipio del código postal.
CREATE OR REPLACE FUNCTION sp_GRL_GetCodigosPostales_(codpos citext)
RETURNS TABLE (codpos citext, abreviacion citext, desmun citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.codpos, e.nombre, c.desmun FROM dbCODIGOSPOSTALES c JOIN dbENTIDADES e ON e.CLAVE_ENTIDAD = c.CLAVE_ENTIDAD
     WHERE c.codpos = $1
$f$;

-- Quita al trabajador del periodo actual de su tipo de nómina (las capturas de dbTRABNOMI_ACT).
CREATE OR REPLACE FUNCTION sp_CLS_TRABAJADORES_BorraNomina_(cveempresa citext, cvetrabajador citext, tiponomina citext)
RETURNS TABLE (borrados int)
LANGUAGE sql AS $f$
    WITH b AS (DELETE FROM dbTRABNOMI_ACT n
                WHERE n.clave_empresa = $1 AND n.CLAVE_TRABAJADOR = $2 AND n.CLAVE_NOMINA = $3
                  AND n.CLAVE_PERIODO IN (SELECT e.txt61 FROM dbENC46 e WHERE e.cve63 = $3 AND e.clave_empresa = $1)
                RETURNING 1)
    SELECT count(*)::int FROM b
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Historial de sucursales, departamentos y puestos (CLS_TRABAJADOR y los controles CTRL_SUCURSALES / CTRL_DEPTOS)
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION historial_trabajador_(tipo citext, clave_trabajador citext, fecha timestamp, clave citext,
                                                 tipo_cambio citext, causa citext, usuario citext, clave_empresa citext,
                                                 remplaza boolean, rca citext)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbTRABHISTORIAL h WHERE coalesce($9, false) AND h.TIPO = $1 AND h.CLAVE_TRABAJADOR = $2
       AND h.clave_empresa = $8 AND h.fecha_cambio = $3;
    INSERT INTO dbTRABHISTORIAL (CLAVE_TRABAJADOR, clave_empresa, TIPO, fecha_cambio, clave, tipo_cambio, causa_cambio,
                                 rca, USUARIO)
    VALUES ($2, $8, $1, $3, $4, nullif($5, ''), nullif($6, ''), nullif($10, ''), $7);
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorHistorialSucursal_(clave_trabajador citext, fecha timestamp,
    clave_sucursal citext, tipo citext, usuario citext, clave_empresa citext, remplaza boolean, rca citext)
RETURNS void
LANGUAGE sql AS $f$ SELECT historial_trabajador_('S', $1, $2, $3, $4, NULL, $5, $6, $7, $8) $f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorHistorialDepartamento_(clave_trabajador citext, fecha timestamp,
    clave_depto citext, tipo citext, usuario citext, clave_empresa citext, remplaza boolean, rca citext)
RETURNS void
LANGUAGE sql AS $f$ SELECT historial_trabajador_('D', $1, $2, $3, $4, NULL, $5, $6, $7, $8) $f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertTrabajadorHistorialPuesto_(clave_trabajador citext, fecha timestamp,
    clave_puesto citext, tipo citext, causa_cambio citext, usuario citext, clave_empresa citext, remplaza boolean,
    rca citext)
RETURNS void
LANGUAGE sql AS $f$ SELECT historial_trabajador_('P', $1, $2, $3, $4, $5, $6, $7, $8, $9) $f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorHistorialSucursalEmpByEmpresa_(clave_trabajador citext, clave_empresa citext)
RETURNS TABLE (id int, clave_trabajador citext, fecha_cambio timestamp, clave_sucursal citext, nombre_sucursal citext,
               tipo_cambio citext)
LANGUAGE sql STABLE AS $f$
    SELECT h.ID, h.CLAVE_TRABAJADOR, h.fecha_cambio, h.clave, s.txt12, h.tipo_cambio
      FROM dbTRABHISTORIAL h LEFT JOIN dbENC7 s ON s.cve16 = h.clave AND s.clave_empresa = h.clave_empresa
     WHERE h.TIPO = 'S' AND h.CLAVE_TRABAJADOR = $1 AND h.clave_empresa = $2
     ORDER BY h.fecha_cambio, h.ID
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorHistorialDepartamentoEmpByEmpresa_(clave_trabajador citext, clave_empresa citext)
RETURNS TABLE (id int, clave_trabajador citext, fecha_cambio timestamp, clave_depto citext, nombre_depto citext,
               tipo_cambio citext)
LANGUAGE sql STABLE AS $f$
    SELECT h.ID, h.CLAVE_TRABAJADOR, h.fecha_cambio, h.clave, d.txt2, h.tipo_cambio
      FROM dbTRABHISTORIAL h LEFT JOIN dbENC2 d ON d.cve3 = h.clave AND d.clave_empresa = h.clave_empresa
     WHERE h.TIPO = 'D' AND h.CLAVE_TRABAJADOR = $1 AND h.clave_empresa = $2
     ORDER BY h.fecha_cambio, h.ID
$f$;

-- APLICA 'NO' cuando ya hay un movimiento de ese historial (@HIST 'S' sucursal, 'D' departamento) en la fecha.
CREATE OR REPLACE FUNCTION sp_CLS_TRABAJADOR_ValidaFechaHistorialDPS_(clave_trabajador citext, clave_empresa citext,
                                                                      fecha timestamp, hist citext)
RETURNS TABLE (aplica citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM dbTRABHISTORIAL h WHERE h.TIPO = $4 AND h.CLAVE_TRABAJADOR = $1
                                 AND h.clave_empresa = $2 AND h.fecha_cambio::date = $3::date)
                 THEN 'NO' ELSE 'SI' END)::citext
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorHistorialSucursal_(id_registro int, clave_trabajador citext,
    fecha timestamp, clave_sucursal citext, usuario citext, clave_empresa citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbTRABHISTORIAL SET fecha_cambio = $3, clave = $4, USUARIO = $5 WHERE ID = $1 AND TIPO = 'S'
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateTrabajadorHistorialDepartamento_(id_registro int, clave_trabajador citext,
    fecha timestamp, clave_depto citext, usuario citext, clave_empresa citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbTRABHISTORIAL SET fecha_cambio = $3, clave = $4, USUARIO = $5 WHERE ID = $1 AND TIPO = 'D'
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_DeleteTrabajadorHistorialSucursal_(id_registro int, usuario citext,
    clave_trabajador citext, fecha timestamp)
RETURNS void
LANGUAGE sql AS $f$ DELETE FROM dbTRABHISTORIAL WHERE ID = $1 AND TIPO = 'S' $f$;

CREATE OR REPLACE FUNCTION sp_CAP_DeleteTrabajadorHistorialDepartamento_(id_registro int, usuario citext,
    clave_trabajador citext, fecha timestamp)
RETURNS void
LANGUAGE sql AS $f$ DELETE FROM dbTRABHISTORIAL WHERE ID = $1 AND TIPO = 'D' $f$;

-- ---------------------------------------------------------------------------------------------------------
-- Catálogos de la pantalla (CLS_CATALOGOS)
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoHorariosByEmpresa_(clave_empresa citext)
RETURNS TABLE (clave_horario citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT h.cve24, h.txt18 FROM dbENC133 h WHERE h.clave_empresa = $1 ORDER BY h.cve24
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoCarreras_()
RETURNS TABLE (clave_carrera citext, nombre_carrera citext, liga_escolaridad citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.CLAVE_CARRERA, c.NOMBRE_CARRERA, c.LIGA_ESCOLARIDAD FROM dbCAT_CARRERAS c ORDER BY c.CLAVE_CARRERA
$f$;

CREATE OR REPLACE FUNCTION sp_CAT_GetTiposJornada_()
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT j.cve198, j.txt363 FROM dbTIPOSJORNADAS j ORDER BY j.cve198
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoCambioPuestoByEmpresa_(clave_empresa citext)
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve154, c.txt229 FROM dbCAUSACAMBIOPUESTO c WHERE c.cve_empresa = $1 ORDER BY c.cve154
$f$;

-- Relación departamento-puesto con las descripciones del tipo de factor / tipo de trabajador (dbENC4) y del centro
-- de costos (dbENC1).
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoDepartamentoPuesto_()
RETURNS TABLE (clave_empresa citext, clave_depto citext, clave_puesto citext, clave_factor citext, desc_factor citext,
               tipo_trabajador citext, desc_tipo_trabajador citext, clave_centro citext, desc_centro citext)
LANGUAGE sql STABLE AS $f$
    SELECT r.clave_empresa, r.clave_depto, r.clave_puesto, r.clave_factor, f.txt4, r.tipo_trabajador, t.txt4,
           r.clave_centro, c.txt1
      FROM dbDEPTOPUESTO r
      LEFT JOIN dbENC4 f ON f.cve6 = r.clave_factor AND f.clave_empresa = r.clave_empresa
      LEFT JOIN dbENC4 t ON t.cve6 = r.tipo_trabajador AND t.clave_empresa = r.clave_empresa
      LEFT JOIN LATERAL (SELECT c.txt1 FROM dbENC1 c WHERE c.cve1 = r.clave_centro ORDER BY c.CVE_ENC LIMIT 1) c ON true
     ORDER BY r.clave_empresa, r.clave_depto, r.clave_puesto
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetFactoresIntegracionDetallePorEmpresa_(clave citext, cveempresa citext)
RETURNS TABLE (anio int, aguinaldo float, vacaciones float, primavac float, factor float)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve9, d.num2, d.num3, d.num4, d.num7
      FROM dbENC4 e JOIN dbDET4 d ON d.NUM_DOC = e.NUM_DOC
     WHERE e.cve6 = $1 AND e.clave_empresa = $2
     ORDER BY d.cve9
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Datos iniciales (entrada de prueba) de la empresa 001
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbDEPTOPUESTO (clave_empresa, clave_depto, clave_puesto, clave_factor, tipo_trabajador, clave_centro) VALUES
    ('001', 'ADM', 'AUX', 'CONFIANZA', 'CONFIANZA', 'CC01'),
    ('001', 'ADM', 'GER', 'CONFIANZA', 'CONFIANZA', 'CC01')
ON CONFLICT DO NOTHING;

-- Tipo de integración CONFIANZA (dbENC4 NUM_DOC 1, de 068): 15 días de aguinaldo, vacaciones de la LFT (12 el primer
-- año, 2 más por año hasta 20 el quinto, luego 2 más cada 5 años) y 25 % de prima vacacional.
INSERT INTO dbDET4 (idDet, NUM_DOC, cve9, num2, num3, num4, num7)
SELECT a, 1, a, 15, v, 25, round((1 + (15 + v * 0.25) / 365)::numeric, 4)
  FROM (SELECT a, CASE WHEN a <= 5 THEN 10 + 2 * a ELSE 22 + 2 * ((a - 6) / 5) END AS v
          FROM generate_series(1, 40) a) x
ON CONFLICT DO NOTHING;

INSERT INTO dbENC133 (CVE_ENC, NUM_DOC, cve24, txt18, clave_empresa) VALUES
    (1, 1, 'MAT', 'MATUTINO 08:00 A 16:00', '001'),
    (2, 2, 'VES', 'VESPERTINO 14:00 A 22:00', '001')
ON CONFLICT DO NOTHING;

INSERT INTO dbCAUSACAMBIOPUESTO (cve154, txt229, cve_empresa) VALUES
    ('AA', 'CAMBIO CON FECHA DE ANTIGUEDAD', '001'), ('PR', 'PROMOCION', '001'), ('RE', 'REESTRUCTURA', '001')
ON CONFLICT DO NOTHING;

INSERT INTO dbTIPOSJORNADAS (cve198, txt363) VALUES
    ('01', 'DIURNA'), ('02', 'NOCTURNA'), ('03', 'MIXTA'), ('04', 'POR HORA')
ON CONFLICT DO NOTHING;

-- Carreras por nivel de estudios (LIGA_ESCOLARIDAD = clave de escolaridad).
INSERT INTO dbCAT_CARRERAS (CLAVE_CARRERA, NOMBRE_CARRERA, LIGA_ESCOLARIDAD) VALUES
    ('0401', 'TECNICO EN CONTABILIDAD', '04'), ('0402', 'TECNICO EN INFORMATICA', '04'),
    ('0501', 'CONTADURIA PUBLICA', '05'), ('0502', 'ADMINISTRACION DE EMPRESAS', '05'), ('0503', 'DERECHO', '05'),
    ('0601', 'MAESTRIA EN ADMINISTRACION', '06')
ON CONFLICT DO NOTHING;

INSERT INTO dbCAT_BANCOS (clave, nombre) VALUES
    ('002', 'BANAMEX'), ('012', 'BBVA MEXICO'), ('014', 'SANTANDER'), ('021', 'HSBC'), ('072', 'BANORTE'),
    ('137', 'BANCOPPEL')
ON CONFLICT DO NOTHING;

INSERT INTO dbCODIGOSPOSTALES (codpos, CLAVE_ENTIDAD, desmun) VALUES
    ('64000', 19, 'MONTERREY'), ('66220', 19, 'SAN PEDRO GARZA GARCIA'), ('44100', 14, 'GUADALAJARA'),
    ('06000', 9, 'CUAUHTEMOC')
ON CONFLICT DO NOTHING;
