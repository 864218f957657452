-- Lo que pide a la base del sistema (esquema espirit) Bancos Integral (057 LAYOUTS, NL9I0010, clave 9I) al abrir:
-- los catálogos de formas de pago y de bancos de la empresa con sus propiedades de interfaz (NL9I0010.p057.vb).
-- Tablas nuevas:
--   dbLAY_FORMAS_PAGO      formas de pago de la dispersión (forma; el layout compara con "ELECTRONICA")
--   dbLAY_BANCOS_EMPRESA   bancos de cada empresa con los datos que el archivo del banco lleva (las columnas que
--                          MuestraPropiedades lee: clave_banco, clave_sucursal, numero_contrato, numero_cliente,
--                          cuenta_cargo, clave_gestora, clave_prod_vales, clave_prod_nomina, sucursal_kit)
-- Procedimientos:
--   sp_LAY_GetCatFormaPagos_()                 formas de pago
--   sp_LAY_GetCatBancosEmpresa_(@CVEEMPRESA)   bancos de la empresa (CLAVE, nombre y sus propiedades)
SET search_path = espirit, compat, public;

CREATE TABLE IF NOT EXISTS dbLAY_FORMAS_PAGO (
    forma citext NOT NULL PRIMARY KEY
);
INSERT INTO dbLAY_FORMAS_PAGO (forma) VALUES ('ELECTRONICA'), ('CHEQUE') ON CONFLICT DO NOTHING;

CREATE TABLE IF NOT EXISTS dbLAY_BANCOS_EMPRESA (
    clave_empresa     citext NOT NULL,
    clave             citext NOT NULL,
    nombre            citext NULL,
    clave_banco       citext NULL,
    clave_sucursal    citext NULL,
    numero_contrato   citext NULL,
    numero_cliente    citext NULL,
    cuenta_cargo      citext NULL,
    clave_gestora     citext NULL,
    clave_prod_vales  citext NULL,
    clave_prod_nomina citext NULL,
    sucursal_kit      citext NULL,
    PRIMARY KEY (clave_empresa, clave)
);

CREATE OR REPLACE FUNCTION sp_LAY_GetCatFormaPagos_()
RETURNS TABLE (forma citext)
LANGUAGE sql STABLE AS $f$
    SELECT f.forma FROM dbLAY_FORMAS_PAGO f ORDER BY f.forma DESC
$f$;

CREATE OR REPLACE FUNCTION sp_LAY_GetCatBancosEmpresa_(cveempresa citext)
RETURNS TABLE (CLAVE citext, nombre citext, clave_banco citext, clave_sucursal citext, numero_contrato citext,
               numero_cliente citext, cuenta_cargo citext, clave_gestora citext, clave_prod_vales citext,
               clave_prod_nomina citext, sucursal_kit citext)
LANGUAGE sql STABLE AS $f$
    SELECT b.clave, b.nombre, b.clave_banco, b.clave_sucursal, b.numero_contrato, b.numero_cliente, b.cuenta_cargo,
           b.clave_gestora, b.clave_prod_vales, b.clave_prod_nomina, b.sucursal_kit
      FROM dbLAY_BANCOS_EMPRESA b
     WHERE b.clave_empresa = $1
     ORDER BY b.clave
$f$;
