-- Example data: what a person needs to try every page. Dates are relative to today, so the
-- calendar always has something to show.

INSERT INTO EMPLEADOS (DNI, NOMBRE, APELLIDOS, IDCONTRATO, IDPERSONAL, IDIOMA, SUPERADMINISTRADOR, DNI_RESPONSABLE) VALUES
    ('00000001R', 'Ana', 'García López', 1, 101, 'es', 0, NULL),
    ('00000002W', 'Luis', 'Pérez Ruiz', 2, 102, 'es', 1, NULL),
    ('00000003A', 'Carmen', 'Vidal Soto', 3, 103, 'en', 0, NULL);

INSERT INTO CONFIGURACION (CLAVE, VALOR) VALUES
    ('PAGINA_PRIMER_VISTAZO', '1');

INSERT INTO TRADUCCIONES (IDIOMA, TEXTO, TRADUCCION) VALUES
    ('en', 'Acerca de', 'About'),
    ('en', 'Primer vistazo', 'First look'),
    ('en', 'Calendario', 'Calendar');

INSERT INTO REPOSITORIOS (ID, NOMBRE, TITULO_EXTENDIDO, TIPO, HABILITADO, ORDEN) VALUES
    (1, '¬Calendario', '¬Calendario del equipo', 1, 1, 1),
    (2, '¬Proyectos', '¬Proyectos en curso', 0, 1, 2),
    (3, '¬Archivo', '¬Archivo antiguo', 0, 0, 3);

INSERT INTO REPOSITORIOS_EMPLEADOS (IDREPOSITORIO, DNI) VALUES
    (1, '00000001R'), (2, '00000001R'), (3, '00000001R'),
    (1, '00000002W'), (2, '00000002W'),
    (2, '00000003A');
