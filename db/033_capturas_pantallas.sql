-- Lo que piden a la base del sistema (esquema espirit) las pantallas de catálogo de CAPTURAS (007) que abren las
-- claves del menú 51 (conceptos NC510011), 52 (frecuencias de pago NC520011 y sus diálogos NC450011, NC52A011,
-- NC520012), 55 (documentos varios NC550010), 56 (empresas NC560011), 57 (registros patronales NC570011),
-- 58 (sucursales NC580011), 59 (parámetros NC410012), los logos NC440011 y las requisiciones de personal NC820010.
-- Las tablas de los books ya existen en otros archivos (dbENC102 empresas en 030, dbENC7 sucursales en 068,
-- dbENC128 registros patronales en 080, dbENC46/dbDET46 tipos de nómina y periodos en 030, dbENC49 conceptos en
-- 031): sus columnas nuevas van en su CREATE TABLE, con los nombres de los FieldNames de GarreVel (020) o, si
-- ninguno las nombra, con el nombre que lee la pantalla. Las tablas que sólo usan estas pantallas van aquí.
-- Los parámetros llegan como texto (el código manda cadenas): los numéricos se convierten con NULLIF(x, '').
-- Las pantallas leen cada columna con IIf(Not IsDBNull(c), CType(c, String), ""), que evalúa las dos ramas: las
-- lecturas regresan '' y 0 en lugar de NULL.
-- Este archivo carga antes que 068 y 080 (orden de nombre): los cuerpos de las funciones no se revisan al crearlas.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

-- ---------------------------------------------------------------------------------------------------------
-- Registros patronales (clave 57, NC570011; dbENC128): cve13 registro, txt8 nombre, txt10 actividad, txt323 calle,
-- txt324 colonia, txt320 población, txt321 municipio, txt322 estado, num154 código postal, txt330..txt332
-- teléfonos, txt11 representante, txt319 ocupación, txt9 guía magnética, cve14 zona, txt329 clase, num156 riesgo.
-- ---------------------------------------------------------------------------------------------------------
-- @CLAVE_REGPAT vacía: todos (la validación de clave repetida busca en todos).
CREATE OR REPLACE FUNCTION sp_CAT_GetRegPatronal_(clave_regpat citext DEFAULT '')
RETURNS TABLE (cve13 citext, txt8 citext, txt10 citext, txt323 citext, txt324 citext, txt320 citext, txt321 citext,
    txt322 citext, num154 float, txt330 citext, txt331 citext, txt332 citext, txt11 citext, txt319 citext, txt9 citext,
    cve14 citext, txt329 citext, num156 float)
LANGUAGE sql STABLE AS $f$
    SELECT r.cve13, COALESCE(r.txt8, ''), COALESCE(r.txt10, ''), COALESCE(r.txt323, ''), COALESCE(r.txt324, ''),
           COALESCE(r.txt320, ''), COALESCE(r.txt321, ''), COALESCE(r.txt322, ''), COALESCE(r.num154, 0),
           COALESCE(r.txt330, ''), COALESCE(r.txt331, ''), COALESCE(r.txt332, ''), COALESCE(r.txt11, ''),
           COALESCE(r.txt319, ''), COALESCE(r.txt9, ''), COALESCE(r.cve14, ''), COALESCE(r.txt329, ''), COALESCE(r.num156, 0)
      FROM dbENC128 r WHERE COALESCE($1, '') = '' OR r.cve13 = $1 ORDER BY r.cve13
$f$;

-- El combo de registros patronales de la sucursal (NC580011): clave y "clave - nombre".
CREATE OR REPLACE FUNCTION sp_CAT_GetRegPatronalSuc_()
RETURNS TABLE (cve13 citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT r.cve13, r.cve13 || ' - ' || COALESCE(r.txt8, '') FROM dbENC128 r ORDER BY r.cve13
$f$;

-- Alta o cambio (por cve13).
CREATE OR REPLACE FUNCTION sp_CAT_ActualizaRegPatronal_(clave_regpat citext, descripcion citext, actividad citext,
    calle citext, colonia citext, poblacion citext, municipio citext, estado citext, cp citext, telefono1 citext,
    telefono2 citext, telefono3 citext, representante citext, ocupacion citext, guia citext, zona citext,
    clase citext, riesgo citext, usuario citext)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
BEGIN
    UPDATE dbENC128 SET txt8 = descripcion, txt10 = actividad, txt323 = calle, txt324 = colonia, txt320 = poblacion,
           txt321 = municipio, txt322 = estado, num154 = NULLIF(cp, '')::float, txt330 = telefono1,
           txt331 = telefono2, txt332 = telefono3, txt11 = representante, txt319 = ocupacion, txt9 = guia,
           cve14 = zona, txt329 = clase, num156 = NULLIF(riesgo, '')::float, FHA_CAMBIO = now(), USUARIO = usuario
     WHERE cve13 = clave_regpat;
    IF NOT FOUND THEN
        INSERT INTO dbENC128 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve13, txt8, txt10, txt323, txt324, txt320, txt321,
               txt322, num154, txt330, txt331, txt332, txt11, txt319, txt9, cve14, txt329, num156)
        SELECT COALESCE(MAX(CVE_ENC), 0) + 1, COALESCE(MAX(CVE_ENC), 0) + 1, now(), usuario, clave_regpat, descripcion,
               actividad, calle, colonia, poblacion, municipio, estado, NULLIF(cp, '')::float, telefono1, telefono2,
               telefono3, representante, ocupacion, guia, zona, clase, NULLIF(riesgo, '')::float
          FROM dbENC128;
    END IF;
END
$f$;
