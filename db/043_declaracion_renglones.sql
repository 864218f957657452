-- Datos iniciales de la declaración anual de MELRETIX (011, clave 95) en los conceptos de 031 (esquema espirit): el
-- sueldo ('001') va al renglón 1 de la declaración (dbDEMRENGLON de 033: sueldos, salarios y conceptos asimilados),
-- gravado (RUBRODEM 'G'). Va aquí porque 011 se carga antes que 031 y 033.
SET search_path = espirit, compat, public;

UPDATE dbENC49 SET RENGLONDEM = 1 WHERE cve93 = '001' AND RENGLONDEM = 0;
