-- Ausentismos de prueba de los reportes de RH (069, clave 00) en el libro de ausentismos dbENC97 / dbDET97, que se
-- crea en 085 (por eso este archivo va después; sin ese libro no se siembra): octubre de 2026, fuera de los periodos de nómina de 030.
--   0001 falta el 05/10 y vacaciones del 12 al 14/10; 0002 falta el 20/10 (empresa 001)
--   1001 faltas el 07 y 08/10; 1002 incapacidad el 21/10 (empresa 002)
SET search_path = espirit, compat, public;

DO $d$
BEGIN
    IF to_regclass('dbdet97') IS NOT NULL THEN
        INSERT INTO dbENC97 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve146, txt191, txt192, txt193, clave_empresa)
        SELECT 6900 + v.n, 6900 + v.n, '2026-10-01', 'ADMIN', t.cve107, t.txt91, t.txt92, t.txt93, t.cve340
          FROM (VALUES (1, '0001'::citext), (2, '0002'), (3, '1001'), (4, '1002')) v (n, clave)
          JOIN dbENC77 t ON t.cve107 = v.clave
        ON CONFLICT DO NOTHING;

        INSERT INTO dbDET97 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha194, cve147, txt195, num106, fha326, anticipadas)
        SELECT 6900 + v.id, 6900 + v.doc, 6900 + v.doc, '2026-10-01', 'ADMIN', v.fecha, v.tipo, v.descripcion, 1, v.fecha, 'NO'
          FROM (VALUES (1, 1, '2026-10-05'::timestamp, 'F'::citext, 'FALTA INJUSTIFICADA'::citext),
                       (2, 1, '2026-10-12', 'V', 'VACACIONES'), (3, 1, '2026-10-13', 'V', 'VACACIONES'),
                       (4, 1, '2026-10-14', 'V', 'VACACIONES'), (5, 2, '2026-10-20', 'F', 'FALTA INJUSTIFICADA'),
                       (6, 3, '2026-10-07', 'F', 'FALTA INJUSTIFICADA'), (7, 3, '2026-10-08', 'F', 'FALTA INJUSTIFICADA'),
                       (8, 4, '2026-10-21', 'I', 'INCAPACIDAD')) v (id, doc, fecha, tipo, descripcion)
        ON CONFLICT DO NOTHING;
    END IF;
END
$d$;
