-- Lo que MELRETIX (011, Declaración Anual ND950010, clave 95) lee y escribe en la base del sistema (esquema espirit):
--   sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_(@CVEEMPRESA)      ejercicios con acumulados anuales (también
--                                                                         041 CLS_CONTABILIDAD.GetEjerciciosAcumuladosEmpresa)
--   sp_CLS_DECLARACION_GetTrabajadoresAcumuladosEmp_(@ANIO, @CVEEMPRESA) trabajadores con acumulado anual en el ejercicio
--   sp_CLS_DECLARACION_GetDatosFijos_(@CLAVE_EMPRESA)                    razón social y representante de la empresa
--   sp_CLS_DECLARACION_ActualizaDatosFijos_(@RAZON, @RFC_RS, @CURP_RS, @REPRESENTANTE, @RFC_RL, @CURP_RL, @CLAVE_EMPRESA)
--   sp_CLS_DECLARACION_CreaTablaTrabajadores_(@operacion, @clave_trabajador) la selección de la declaración:
--                                                                         'C' la vacía, 'I' agrega un trabajador
--   sp_CLS_DECLARACION_ValidaNegativosMelretix2011_(@CVEEMPRESA)         errores 'S' si un trabajador seleccionado tiene
--                                                                         un acumulado anual negativo, si no 'N'
--   sp_CLS_CATALOGOS_GetCatalogoEstados_()                               entidades federativas (014 CLS_CATALOGOS)
-- Los acumulados son los de dbTrabAcum_A (db/007_capturas.sql). Las entidades llevan la clave del catálogo de
-- entidades federativas del INEGI (ND950010 la escribe con dos dígitos).
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

CREATE TABLE IF NOT EXISTS dbDECLARACION_DATOSFIJOS (
    CLAVE_EMPRESA  citext NOT NULL PRIMARY KEY,
    RAZON          citext NULL,
    RFC_RS         citext NULL,
    CURP_RS        citext NULL,
    REPRESENTANTE  citext NULL,
    RFC_RL         citext NULL,
    CURP_RL        citext NULL
);

CREATE TABLE IF NOT EXISTS dbDECLARACION_TRABAJADORES (
    CLAVE_TRABAJADOR citext NOT NULL PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS dbENTIDADES (
    CLAVE_ENTIDAD int NOT NULL PRIMARY KEY,
    nombre        citext NOT NULL
);
INSERT INTO dbENTIDADES (CLAVE_ENTIDAD, nombre) VALUES
    (1, 'AGUASCALIENTES'), (2, 'BAJA CALIFORNIA'), (3, 'BAJA CALIFORNIA SUR'), (4, 'CAMPECHE'),
    (5, 'COAHUILA'), (6, 'COLIMA'), (7, 'CHIAPAS'), (8, 'CHIHUAHUA'), (9, 'CIUDAD DE MEXICO'),
    (10, 'DURANGO'), (11, 'GUANAJUATO'), (12, 'GUERRERO'), (13, 'HIDALGO'), (14, 'JALISCO'),
    (15, 'MEXICO'), (16, 'MICHOACAN'), (17, 'MORELOS'), (18, 'NAYARIT'), (19, 'NUEVO LEON'),
    (20, 'OAXACA'), (21, 'PUEBLA'), (22, 'QUERETARO'), (23, 'QUINTANA ROO'), (24, 'SAN LUIS POTOSI'),
    (25, 'SINALOA'), (26, 'SONORA'), (27, 'TABASCO'), (28, 'TAMAULIPAS'), (29, 'TLAXCALA'),
    (30, 'VERACRUZ'), (31, 'YUCATAN'), (32, 'ZACATECAS')
ON CONFLICT (CLAVE_ENTIDAD) DO NOTHING;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_(cveempresa citext)
RETURNS TABLE (ejercicio int)
LANGUAGE sql STABLE AS $f$
    SELECT DISTINCT a.ANIO FROM dbTrabAcum_A a WHERE a.clave_empresa = $1 ORDER BY a.ANIO DESC
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_GetTrabajadoresAcumuladosEmp_(anio int, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre_completo citext)
LANGUAGE sql STABLE AS $f$
    SELECT DISTINCT a.CLAVE_TRABAJADOR,
           trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, ''))::citext
      FROM dbTrabAcum_A a LEFT JOIN dbENC77 t ON t.cve107 = a.CLAVE_TRABAJADOR
     WHERE a.ANIO = $1 AND a.clave_empresa = $2
     ORDER BY a.CLAVE_TRABAJADOR
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_GetDatosFijos_(clave_empresa citext)
RETURNS TABLE (RAZON citext, RFC_RS citext, CURP_RS citext, REPRESENTANTE citext, RFC_RL citext, CURP_RL citext)
LANGUAGE sql STABLE AS $f$
    SELECT d.RAZON, d.RFC_RS, d.CURP_RS, d.REPRESENTANTE, d.RFC_RL, d.CURP_RL
      FROM dbDECLARACION_DATOSFIJOS d WHERE d.CLAVE_EMPRESA = $1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_ActualizaDatosFijos_(razon citext, rfc_rs citext, curp_rs citext,
    representante citext, rfc_rl citext, curp_rl citext, clave_empresa citext)
RETURNS TABLE (RAZON citext, RFC_RS citext, CURP_RS citext, REPRESENTANTE citext, RFC_RL citext, CURP_RL citext)
LANGUAGE sql AS $f$
    INSERT INTO dbDECLARACION_DATOSFIJOS AS d (CLAVE_EMPRESA, RAZON, RFC_RS, CURP_RS, REPRESENTANTE, RFC_RL, CURP_RL)
    VALUES ($7, $1, $2, $3, $4, $5, $6)
    ON CONFLICT (CLAVE_EMPRESA) DO UPDATE SET RAZON = EXCLUDED.RAZON, RFC_RS = EXCLUDED.RFC_RS,
        CURP_RS = EXCLUDED.CURP_RS, REPRESENTANTE = EXCLUDED.REPRESENTANTE, RFC_RL = EXCLUDED.RFC_RL,
        CURP_RL = EXCLUDED.CURP_RL
    RETURNING d.RAZON, d.RFC_RS, d.CURP_RS, d.REPRESENTANTE, d.RFC_RL, d.CURP_RL
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_CreaTablaTrabajadores_(operacion citext, clave_trabajador citext)
RETURNS void
LANGUAGE plpgsql AS $f$
BEGIN
    IF $1 = 'C' THEN
        DELETE FROM dbDECLARACION_TRABAJADORES;
    ELSIF $1 = 'I' THEN
        INSERT INTO dbDECLARACION_TRABAJADORES (CLAVE_TRABAJADOR) VALUES ($2) ON CONFLICT DO NOTHING;
    END IF;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_ValidaNegativosMelretix2011_(cveempresa citext)
RETURNS TABLE (errores citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (
                SELECT 1 FROM dbTrabAcum_A a JOIN dbDECLARACION_TRABAJADORES s ON s.CLAVE_TRABAJADOR = a.CLAVE_TRABAJADOR
                 WHERE a.clave_empresa = $1
                   AND (a.Anual < 0 OR a.Aguinaldo < 0 OR a.Ptu < 0 OR a.Finiquito < 0 OR a.FondoAhorro < 0))
            THEN 'S' ELSE 'N' END)::citext
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoEstados_()
RETURNS TABLE (CLAVE_ENTIDAD int, nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.CLAVE_ENTIDAD, e.nombre FROM dbENTIDADES e ORDER BY e.CLAVE_ENTIDAD
$f$;
