-- Esquema mas simple que leen los trabajos; lo carga el servidor SQL de prueba en cada base nueva.
CREATE TABLE INT_Configuracion (Licenciado_a TEXT, Numero_Licencia TEXT, Clave_Seguridad TEXT);
INSERT INTO INT_Configuracion VALUES ('Cliente de Prueba', 'Licencia 0001', 'Sin Version');
CREATE VIEW UTI_Verifica_Version AS SELECT '6' AS Version;
