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

-- First look. Two employees depend on Ana, so she may look at their trees; the tree's settings.
INSERT INTO EMPLEADOS (DNI, NOMBRE, APELLIDOS, IDCONTRATO, IDPERSONAL, IDIOMA, SUPERADMINISTRADOR, DNI_RESPONSABLE) VALUES
    ('00000004G', 'Pedro', 'Martín Gil', 4, 104, 'es', 0, '00000001R'),
    ('00000005M', 'Beatriz', 'Alonso Ramos', 5, 105, 'es', 0, '00000001R');

INSERT INTO CONFIGURACION (CLAVE, VALOR) VALUES
    ('PRIMERVISTAZO_FILTRO_POR_USUARIO_DEPENDIENTE', '1'),
    ('CONFIG_REPOSITORIO_ARBOL_MAXCHAR_LINEA', '40'),
    ('CONFIG_VISTA_ARBOLES', 'lateral'),
    ('CONFIG_TREEVIEW_SCROLL', '1');

INSERT INTO TRADUCCIONES (IDIOMA, TEXTO, TRADUCCION) VALUES
    ('es', 'Búsquedas', '{ico:5}Búsquedas');

-- The general tree: Proyectos > Obras, an empty folder (hidden unless
-- PRIMERVISTAZO_MOSTRAR_CARPETAS_VACIAS) and an attribute at the top; repository 2 has its own.
INSERT INTO PRIMERVISTAZO_CARPETAS (ID, IDREPOSITORIO, IDPADRE, NOMBRE, ICONO, ORDEN) VALUES
    (1, NULL, NULL, 'Proyectos', '1', 1),
    (2, NULL, 1, 'Obras', '2', 2),
    (3, NULL, NULL, 'Sin clasificar', '1', 3),
    (4, 2, NULL, 'Proyectos en curso', '1', 1);

INSERT INTO PRIMERVISTAZO_ATRIBUTOS (ID, IDREPOSITORIO, IDCARPETA, NOMBRE, ICONO, ORDEN, CONDICION, ORDENACION) VALUES
    (1, NULL, NULL, 'Actividades de mis proyectos', '3', 0, 'PROYECTO IN (101,102,103)', 'ORDER BY FECHA DESC'),
    (2, NULL, 1, 'Reuniones del proyecto 101', '3', 1, 'PROYECTO=101', 'ORDER BY FECHA'),
    (3, NULL, 2, 'Pendientes', '3', 1, 'PROYECTO IN (101,102) AND FECHA >= datetime(''now'',''localtime'')', 'ORDER BY FECHA'),
    (4, NULL, 2, 'Visitas de obra al proyecto 102 con la dirección facultativa', '3', 2, 'PROYECTO=102', 'ORDER BY FECHA DESC'),
    (5, 2, 4, 'Proyecto 103', '3', 1, 'PROYECTO=103', 'ORDER BY FECHA DESC');

INSERT INTO ACTIVIDADES (CONTRATO, PROYECTO, FECHA, TITULO, DESCRIPCION) VALUES
    (1, 101, datetime('now','localtime','-10 days'), 'Reunión de arranque', 'Proyecto 101'),
    (1, 101, datetime('now','localtime','-3 days'), 'Revisión de planos', 'Proyecto 101'),
    (1, 101, datetime('now','localtime','+2 days'), 'Reunión de seguimiento', 'Proyecto 101'),
    (1, 102, datetime('now','localtime','-5 days'), 'Visita de obra', 'Proyecto 102'),
    (1, 102, datetime('now','localtime','+7 days'), 'Visita con la dirección facultativa', 'Proyecto 102'),
    (1, 103, datetime('now','localtime','-1 days'), 'Presupuesto', 'Proyecto 103'),
    (4, 101, datetime('now','localtime','-2 days'), 'Informe de avance', 'Proyecto 101'),
    (4, 102, datetime('now','localtime','+1 days'), 'Replanteo', 'Proyecto 102'),
    (4, 102, datetime('now','localtime','+3 days'), 'Hormigonado', 'Proyecto 102'),
    (4, 102, datetime('now','localtime','+8 days'), 'Inspección', 'Proyecto 102');

-- Saved searches over the agenda: two go into the "Búsquedas" group, one under the folder Obras.
INSERT INTO BUSQUEDAS (ID, TABLA, IDREPOSITORIO, IDCARPETA, TEXTO, CONDICION, ORDEN) VALUES
    (1, 'Agenda', NULL, NULL, '{ico:4}Próximas reuniones', 'TITULO LIKE ''Reunión%'' AND FECHA >= datetime(''now'',''localtime'')', 1),
    (2, 'Agenda', NULL, NULL, '{ico:4}La semana pasada', 'FECHA BETWEEN datetime(''now'',''localtime'',''-7 days'') AND datetime(''now'',''localtime'')', 2),
    (3, 'Agenda', NULL, 2, '{ico:4}Visitas de obra', 'TITULO LIKE ''Visita%''', 3);

-- Calendar 1: four filters the user may hide (two of them take new events, one starts hidden)
-- and one locked. Events of this month and the next: timed, all-day (00:00, no end) and multi-day.
INSERT INTO CALENDARIO_FILTROS (ID, IDREPOSITORIO, NOMBRE, DESCRIPCION, RGB_FONDO, RGB_TEXTO, RGB_BORDE, CSS_CLASS, BLOQUEADO, DESHABILITADO, PERMITE_ANIADIR, ACCION, ORDEN) VALUES
    (1, 1, '¬Reuniones', '¬Reuniones del equipo', '#3a87ad', '#ffffff', '#2d6987', NULL, 0, 0, 1, 'MENSAJE|Reunión: [TITULO]', 1),
    (2, 1, '¬Vacaciones', '¬Días libres', '#5cb85c', '#ffffff', NULL, NULL, 0, 0, 1, 'MENSAJE|Vacaciones: [TITULO]', 2),
    (3, 1, '¬Festivos', '¬Festivos del calendario laboral', '#d9534f', '#ffffff', NULL, NULL, 1, 0, 0, 'MENSAJE|Festivo: [TITULO]', 3),
    (4, 1, '¬Formación', '', '#f0ad4e', '#222222', NULL, NULL, 0, 0, 0, 'MENSAJE|Curso: [TITULO]', 4),
    (5, 1, '¬Cumpleaños', '', '#b37fd1', '#ffffff', NULL, NULL, 0, 1, 0, '', 5);

INSERT INTO ACTIVIDADES (CONTRATO, FECHA, FECHAFIN, TITULO, DESCRIPCION, IDFILTRO) VALUES
    (1, datetime('now','localtime','start of day','+12 hours'), datetime('now','localtime','start of day','+12 hours','+30 minutes'), 'Reunión diaria', 'Seguimiento de tareas', 1),
    (1, datetime('now','localtime','start of month','+2 days','+10 hours'), datetime('now','localtime','start of month','+2 days','+11 hours'), 'Reunión semanal', 'Sala 2', 1),
    (1, datetime('now','localtime','start of month','+9 days','+16 hours'), datetime('now','localtime','start of month','+9 days','+17 hours','+30 minutes'), 'Reunión de proyecto', '', 1),
    (1, datetime('now','localtime','start of month','+1 month','+4 days','+9 hours'), datetime('now','localtime','start of month','+1 month','+4 days','+10 hours'), 'Reunión mensual', '', 1),
    (1, datetime('now','localtime','start of month','+1 month','+11 days'), datetime('now','localtime','start of month','+1 month','+15 days','+23 hours'), 'Vacaciones de Ana', '', 2),
    (1, datetime('now','localtime','start of month','+14 days'), NULL, 'Fiesta local', '', 3),
    (1, datetime('now','localtime','start of month','+1 month'), NULL, 'Fiesta regional', '', 3),
    (1, datetime('now','localtime','start of month','+19 days'), NULL, 'Curso de seguridad', 'En línea', 4),
    (1, datetime('now','localtime','start of month','+21 days','+9 hours'), datetime('now','localtime','start of month','+23 days','+18 hours'), 'Curso intensivo', 'Tres días', 4),
    (1, datetime('now','localtime','start of month','+1 month','+7 days','+9 hours'), datetime('now','localtime','start of month','+1 month','+7 days','+14 hours'), 'Taller', '', 4),
    (1, datetime('now','localtime','start of month','+6 days'), NULL, 'Cumpleaños de Luis', '', 5);

INSERT INTO CALENDARIO_DIAS (IDREPOSITORIO, FECHA, TOOLTIP, RGB_FONDO, RGB_TEXTO, RGB_BORDE) VALUES
    (1, date('now','localtime','start of month','+1 month','-1 day'), '¬Cierre de mes', '#fff3b0', '#222222', '#d4b106'),
    (1, date('now','localtime','start of month','+1 month','+24 days'), '¬Inventario', '#fff3b0', '#222222', '#d4b106');
