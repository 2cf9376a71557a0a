-- SQLite schema + seed of the catalogue pages. Make the database with: sqlite3 samm.db < samm.sql
-- Every table: id, active, id_empresa, licencia, uid (set = default record shipped with the system), fechaModificacion, id_usuarioModificacion.
-- Decimal columns are DOUBLE (Mono.Data.Sqlite reads REAL as Single).
BEGIN;
CREATE TABLE gen_empresa(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,empresa TEXT,id_empresaPadre INTEGER);
CREATE TABLE seg_usuario(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,usuario TEXT,rol TEXT);
CREATE TABLE seg_permiso(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,rol TEXT,formulario TEXT,accion TEXT);
CREATE TABLE gen_parametroGeneral(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,nombre TEXT,modulo TEXT,valor TEXT);
CREATE TABLE gen_unidad(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,unidad TEXT);
CREATE TABLE cat_tipoCatalogo(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,tipoCatalogo TEXT);
CREATE TABLE cat_subtipoCatalogo(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,subtipoCatalogo TEXT,id_tipoCatalogo INTEGER);
CREATE TABLE cat_familia(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,familia TEXT);
CREATE TABLE cat_sistema(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,sistema TEXT);
CREATE TABLE seg_cargo(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,cargo TEXT);
CREATE TABLE cat_pruebachecklist(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,pruebachecklist TEXT);
-- cat_catalogo_equipo_id_familia, cat_catalogo_producto_id_familia: the tempario page (type EQUIPO or PRODUCTO + family) adds them to its filter on cat_catalogo
CREATE TABLE cat_catalogo(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,catalogo TEXT,codigo TEXT,id_subtipoCatalogo INTEGER,id_familia INTEGER,id_unidad INTEGER,codigoinventario TEXT,
  cat_catalogo_equipo_id_familia INTEGER GENERATED ALWAYS AS (id_familia) VIRTUAL,cat_catalogo_producto_id_familia INTEGER GENERATED ALWAYS AS (id_familia) VIRTUAL);
CREATE TABLE [cat_catalogo.equipo](id INTEGER PRIMARY KEY,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER);
CREATE TABLE [cat_catalogo.tempario](id INTEGER PRIMARY KEY,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER);
CREATE TABLE [cat_catalogo.repuesto](id INTEGER PRIMARY KEY,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,vigente INTEGER DEFAULT 1);
CREATE TABLE [cat_catalogo.actividad](id INTEGER PRIMARY KEY,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER);
CREATE TABLE [cat_catalogo.otro](id INTEGER PRIMARY KEY,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER);
CREATE TABLE [cat_catalogo.producto](id INTEGER PRIMARY KEY,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER);
CREATE TABLE cat_detalleTempario(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,
  [id_catalogo.tempario] INTEGER,id_catalogo INTEGER,id_sistema INTEGER DEFAULT 0,cantidadEstandar DOUBLE DEFAULT 0,cantidadTropicalizada DOUBLE DEFAULT 0,orden INTEGER DEFAULT 0,id_detalleTempario_padre INTEGER DEFAULT 0,id_pruebaCheckList INTEGER DEFAULT 0,detalleTempario TEXT);
CREATE TABLE cat_soporteActividad(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,id_detalleTempario INTEGER,id_cargo INTEGER,duracion DOUBLE DEFAULT 0);
CREATE TABLE [cat_catalogo.equipo_catalogo.tempario](id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,[id_catalogo.equipo] INTEGER,[id_catalogo.tempario] INTEGER);
CREATE TABLE cat_versionEquipo(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,[id_catalogo.equipo] INTEGER,versionEquipo TEXT);
CREATE TABLE cat_versionEquipo_detalleTempario(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,id_versionEquipo INTEGER,id_detalleTempario INTEGER);
CREATE TABLE doc_documento(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,id_documento INTEGER,id_tipodocumento INTEGER);
CREATE TABLE [doc_documento_catalogo.tempario](id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,id_documento INTEGER,[id_catalogo.tempario] INTEGER,id_itemDocumento INTEGER);
CREATE TABLE doc_itemDocumento(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,itemDocumento TEXT);
CREATE TABLE equ_detallealquiler(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,id_catalogo INTEGER,[id_documento.alquiler] INTEGER);
CREATE TABLE equ_equipo(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,equipo TEXT,[id_catalogo.equipo] INTEGER);
CREATE TABLE bod_bodega(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,bodega TEXT);
CREATE TABLE bod_existencia(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,id_bodega INTEGER,id_catalogo INTEGER,cantidad DOUBLE DEFAULT 0);
CREATE TABLE gui_funcionalidad(id INTEGER PRIMARY KEY AUTOINCREMENT,active INTEGER NOT NULL DEFAULT 1,id_empresa INTEGER,licencia TEXT,uid TEXT,fechaModificacion TEXT,id_usuarioModificacion INTEGER,
  funcionalidad TEXT,nombreControl TEXT,id_tipofuncionalidad INTEGER,id_funcionalidad INTEGER DEFAULT 0,orden INTEGER DEFAULT 0,url TEXT,comando TEXT);

-- Views (active, id_empresa, uid come from the main table: cat_catalogo for the catalogue lists)
CREATE VIEW view_cat_catalogo AS SELECT c.id,c.active,c.id_empresa,c.uid,c.fechaModificacion,c.id_usuarioModificacion,c.catalogo,c.codigo,c.codigoinventario,c.id_subtipoCatalogo,
  c.id_familia,c.id_unidad,s.subtipoCatalogo AS subtipo,s.id_tipoCatalogo,f.familia,u.unidad
  FROM cat_catalogo c LEFT JOIN cat_subtipoCatalogo s ON s.id=c.id_subtipoCatalogo LEFT JOIN cat_familia f ON f.id=c.id_familia LEFT JOIN gen_unidad u ON u.id=c.id_unidad;
CREATE VIEW view_cat_catalogo_actividad AS SELECT v.*,v.id_familia AS cat_catalogo_actividad_id_familia FROM view_cat_catalogo v JOIN [cat_catalogo.actividad] x ON x.id=v.id;
CREATE VIEW view_cat_catalogo_equipo AS SELECT v.*,v.catalogo AS catalogo_equipo,v.id_subtipoCatalogo AS cat_catalogo_equipo_id_subtipoCatalogo,v.id_familia AS cat_catalogo_equipo_id_familia FROM view_cat_catalogo v JOIN [cat_catalogo.equipo] x ON x.id=v.id;
CREATE VIEW view_cat_catalogo_tempario AS SELECT v.*,v.catalogo AS catalogo_tempario,v.id_familia AS cat_catalogo_tempario_id_familia FROM view_cat_catalogo v JOIN [cat_catalogo.tempario] x ON x.id=v.id;
CREATE VIEW view_cat_catalogo_otro AS SELECT v.*,v.id_familia AS cat_catalogo_otro_id_familia FROM view_cat_catalogo v JOIN [cat_catalogo.otro] x ON x.id=v.id;
CREATE VIEW view_cat_catalogo_producto AS SELECT v.*,v.id_familia AS cat_catalogo_producto_id_familia FROM view_cat_catalogo v JOIN [cat_catalogo.producto] x ON x.id=v.id;
-- parts no longer in force (vigente 0) are left out of the list
CREATE VIEW view_cat_catalogo_repuesto AS SELECT v.*,v.id_familia AS cat_catalogo_repuesto_id_familia,x.vigente FROM view_cat_catalogo v JOIN [cat_catalogo.repuesto] x ON x.id=v.id WHERE x.vigente=1;
CREATE VIEW view_cat_detalletempario AS SELECT d.id,d.active,d.id_empresa,d.licencia,d.uid,d.fechaModificacion,d.id_usuarioModificacion,d.[id_catalogo.tempario] AS [id_catalogo.tempario],d.id_catalogo,d.id_sistema,
  d.cantidadEstandar,d.cantidadTropicalizada,d.orden,coalesce(d.id_detalleTempario_padre,0) AS id_detalleTempario_padre,d.id_pruebaCheckList,d.detalleTempario,
  c.catalogo AS cat_catalogo_catalogo,c.codigo AS cat_catalogo_codigo,c.id_subtipoCatalogo AS cat_catalogo_id_subtipocatalogo,c.codigoinventario AS cat_catalogo_codigoinventario,c.id_unidad AS cat_catalogo_id_unidad
  FROM cat_detalleTempario d LEFT JOIN cat_catalogo c ON c.id=d.id_catalogo;
CREATE VIEW view_cat_soporteActividad AS SELECT s.id,s.active,s.id_empresa,s.uid,s.fechaModificacion,s.id_detalleTempario,s.id_cargo,s.duracion,g.cargo AS seg_cargo_cargo FROM cat_soporteActividad s LEFT JOIN seg_cargo g ON g.id=s.id_cargo;
-- stands for the stored procedure of the same name: one summary text per tempario
CREATE VIEW _ResumenDetalleTempario AS SELECT t.id,t.active,t.id_empresa,printf('Elementos: %d - Horas estándar: %.2f - Horas tropicalizadas: %.2f',count(d.id),total(d.cantidadEstandar),total(d.cantidadTropicalizada)) AS resumen
  FROM [cat_catalogo.tempario] t LEFT JOIN cat_detalleTempario d ON d.[id_catalogo.tempario]=t.id AND d.active=1 GROUP BY t.id;

-- Seed
INSERT INTO gen_empresa(id,empresa,id_empresaPadre) VALUES(1,'Empresa matriz',NULL),(2,'Sucursal',1);
INSERT INTO seg_usuario(id,usuario,rol,id_empresa) VALUES(1,'admin','administrador',2),(2,'gerente','gerente',1),(3,'consulta','consulta',2);
INSERT INTO seg_permiso(rol,formulario,accion) SELECT r.column1,f.column1,a.column1 FROM (VALUES('administrador'),('gerente')) r,(VALUES('cat_detalleTempario'),('frm_cat_catalogo_equipo')) f,
  (VALUES('buscar'),('crear'),('editar'),('eliminar'),('duplicar'),('imprimir'),('exportar'),('compartir')) a;
INSERT INTO seg_permiso(rol,formulario,accion) SELECT 'consulta',f.column1,a.column1 FROM (VALUES('cat_detalleTempario'),('frm_cat_catalogo_equipo')) f,(VALUES('buscar'),('imprimir')) a;
INSERT INTO gen_parametroGeneral(nombre,modulo,valor,id_empresa) VALUES('DECIMALES_MONEDA','general','2',1),('DECIMALES_MONEDA','general','2',2);
INSERT INTO gen_unidad(id,unidad,id_empresa) VALUES(1,'Hora',2),(2,'Unidad',2),(3,'Litro',2);
INSERT INTO cat_tipoCatalogo(id,tipoCatalogo,id_empresa) VALUES(1,'Repuesto',2),(2,'Actividad',2),(3,'Equipo',2),(4,'Tempario',2),(5,'Otro',2),(6,'Producto',2);
INSERT INTO cat_subtipoCatalogo(id,subtipoCatalogo,id_tipoCatalogo,id_empresa) VALUES(1,'Repuesto mecánico',1,2),(2,'Mano de obra',2,2),(3,'Vehículo liviano',3,2),(4,'Maquinaria pesada',3,2),
  (5,'Tempario de mantenimiento',4,2),(6,'Servicios varios',5,2),(7,'Producto terminado',6,2);
INSERT INTO cat_familia(id,familia,id_empresa) VALUES(1,'Preventivo',2),(2,'Correctivo',2),(3,'Flota',2);
INSERT INTO cat_sistema(id,sistema,id_empresa) VALUES(1,'Motor',2),(2,'Frenos',2);
INSERT INTO seg_cargo(id,cargo,id_empresa) VALUES(1,'Mecánico',2),(2,'Electricista',2);
INSERT INTO cat_pruebachecklist(id,pruebachecklist,id_empresa) VALUES(1,'Prueba de ruta',2),(2,'Inspección visual',2);
INSERT INTO cat_catalogo(id,catalogo,codigo,id_subtipoCatalogo,id_familia,id_unidad) VALUES
  (1,'Mantenimiento 5000 km','TMP-001',5,1,1),(2,'Mantenimiento 10000 km','TMP-002',5,1,1),
  (3,'Cambio de aceite','ACT-001',2,1,1),(4,'Revisión de frenos','ACT-002',2,1,1),(5,'Ajuste de motor','ACT-003',2,2,1),
  (6,'Filtro de aceite','REP-001',1,1,2),(7,'Pastillas de freno','REP-002',1,1,2),(8,'Aceite 15W40','REP-003',1,1,3),
  (9,'Bujía descontinuada','REP-004',1,2,2),
  (10,'Camioneta 4x4','EQU-001',3,3,2),(11,'Retroexcavadora','EQU-002',4,3,2),
  (12,'Servicio de grúa','OTR-001',6,2,2),(13,'Kit de mantenimiento','PRO-001',7,1,2);
UPDATE cat_catalogo SET id_empresa=2,codigoinventario='INV-'||codigo,id_usuarioModificacion=1,fechaModificacion=printf('2026-01-%02d 10:00:00',id);
UPDATE cat_catalogo SET uid='5e0c2b7a-1d3f-4c8e-9a61-000000000010' WHERE id=10; -- default record shipped with the system
INSERT INTO [cat_catalogo.tempario](id,id_empresa,uid,fechaModificacion) SELECT id,2,uid,fechaModificacion FROM cat_catalogo WHERE id_subtipoCatalogo=5;
INSERT INTO [cat_catalogo.actividad](id,id_empresa,uid,fechaModificacion) SELECT id,2,uid,fechaModificacion FROM cat_catalogo WHERE id_subtipoCatalogo=2;
INSERT INTO [cat_catalogo.repuesto](id,id_empresa,uid,fechaModificacion,vigente) SELECT id,2,uid,fechaModificacion,id<>9 FROM cat_catalogo WHERE id_subtipoCatalogo=1;
INSERT INTO [cat_catalogo.equipo](id,id_empresa,uid,fechaModificacion) SELECT id,2,uid,fechaModificacion FROM cat_catalogo WHERE id_subtipoCatalogo IN (3,4);
INSERT INTO [cat_catalogo.otro](id,id_empresa,uid,fechaModificacion) SELECT id,2,uid,fechaModificacion FROM cat_catalogo WHERE id_subtipoCatalogo=6;
INSERT INTO [cat_catalogo.producto](id,id_empresa,uid,fechaModificacion) SELECT id,2,uid,fechaModificacion FROM cat_catalogo WHERE id_subtipoCatalogo=7;
-- main tempario 1: system 1 Motor (details 1-4, 4 is a child activity of 1), system 2 Frenos (details 5-6)
INSERT INTO cat_detalleTempario(id,[id_catalogo.tempario],id_catalogo,id_sistema,cantidadEstandar,cantidadTropicalizada,orden,id_detalleTempario_padre,id_pruebaCheckList,detalleTempario,id_empresa) VALUES
  (1,1,3,1,1.5,2.0,1,0,1,'Cambio de aceite',2),(2,1,6,1,1.0,1.0,2,0,1,'Filtro de aceite',2),(3,1,8,1,4.0,4.0,3,0,1,'Aceite 15W40',2),
  (4,1,5,1,2.0,2.5,4,1,1,'Ajuste de motor',2),(5,1,4,2,1.0,1.5,1,0,1,'Revisión de frenos',2),(6,1,7,2,2.0,2.0,2,0,1,'Pastillas de freno',2);
INSERT INTO cat_soporteActividad(id,id_detalleTempario,id_cargo,duracion,id_empresa) VALUES(1,1,1,1.25,2),(2,1,2,0.75,2),(3,5,1,1.5,2);
INSERT INTO [cat_catalogo.equipo_catalogo.tempario]([id_catalogo.equipo],[id_catalogo.tempario],id_empresa) VALUES(10,1,2),(11,1,2);
INSERT INTO cat_versionEquipo(id,[id_catalogo.equipo],versionEquipo,id_empresa) VALUES(1,10,'Cabina sencilla',2),(2,10,'Doble cabina',2),(3,11,'Serie 300',2);
INSERT INTO cat_versionEquipo_detalleTempario(id_versionEquipo,id_detalleTempario,id_empresa) SELECT v.id,d.id,2 FROM cat_versionEquipo v,cat_detalleTempario d ORDER BY d.id,v.id;
INSERT INTO equ_equipo(id,equipo,[id_catalogo.equipo],id_empresa) VALUES(1,'Camioneta ABC-123',10,2),(2,'Camioneta XYZ-789',10,2),(3,'Retroexcavadora R-01',11,2);
INSERT INTO bod_bodega(id,bodega,id_empresa) VALUES(1,'Bodega central',2),(2,'Bodega taller',2);
INSERT INTO bod_existencia(id_bodega,id_catalogo,cantidad,id_empresa) VALUES(1,10,2,2),(2,10,1,2);
INSERT INTO gui_funcionalidad(id,funcionalidad,nombreControl,id_tipofuncionalidad,id_funcionalidad,orden,url) VALUES(1,'Catálogo de equipos','frm_cat_catalogo_equipo',3,0,1,NULL),
  (2,'General','frm_cat_catalogo_equipo',1,1,1,NULL),(3,'Ver equipos','verEquipos',4,1,1,'../../forms/equ/frm_equ_equipo.aspx'),
  (4,'Serializar','serializar',4,1,2,'../../forms/bod/frm_bod_serializar.aspx'),(5,'Archivos','archivos',4,1,3,'../../forms/general/archivos.aspx'),
  (6,'Precios','precios',4,1,4,'../../forms/general/precios.aspx');
COMMIT;
