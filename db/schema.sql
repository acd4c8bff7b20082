-- Esquema de la base de datos del back end, en su forma más sencilla
CREATE TABLE empleados (
  IdContrato INT PRIMARY KEY, DNI VARCHAR(20) NOT NULL UNIQUE, Alias VARCHAR(50), Nombre VARCHAR(200),
  Password VARCHAR(100), IdArea INT NOT NULL DEFAULT 0, IdPuesto INT NOT NULL DEFAULT 0, Habilitado TINYINT NOT NULL DEFAULT 1);
CREATE TABLE tokens (
  Clave VARCHAR(64) PRIMARY KEY, IdContrato INT NOT NULL, Tipo INT NOT NULL, Expira DATETIME NULL, LoginID VARCHAR(50));
CREATE TABLE opciones (Clave VARCHAR(50) PRIMARY KEY, Valor VARCHAR(200));
CREATE TABLE formularios (IdFormulario INT PRIMARY KEY, Nombre VARCHAR(100) NOT NULL UNIQUE);
CREATE TABLE formulario_campos (
  IdFormulario INT NOT NULL, Nombre VARCHAR(100) NOT NULL, Tipo VARCHAR(10) NOT NULL DEFAULT 'texto',
  Obligatorio TINYINT NOT NULL DEFAULT 0, Calculo VARCHAR(500), Orden INT NOT NULL DEFAULT 0,
  PRIMARY KEY (IdFormulario, Nombre));
CREATE TABLE formulario_registros (
  IdRegistro INT NOT NULL AUTO_INCREMENT, IdFormulario INT NOT NULL, PadreId VARCHAR(20),
  PRIMARY KEY (IdRegistro, IdFormulario));
CREATE TABLE formulario_valores (
  IdRegistro INT NOT NULL, IdFormulario INT NOT NULL, Campo VARCHAR(100) NOT NULL, Valor TEXT, Fichero LONGBLOB,
  PRIMARY KEY (IdRegistro, IdFormulario, Campo));
CREATE TABLE procesos_tipo (IdProyecto INT PRIMARY KEY, Nombre VARCHAR(100), IdFormulario INT);
CREATE TABLE fases (
  IdFase INT PRIMARY KEY, IdProyecto INT NOT NULL, Nombre VARCHAR(100), EsFinal TINYINT NOT NULL DEFAULT 0,
  SoloLectura TINYINT NOT NULL DEFAULT 0, Tipo INT NOT NULL DEFAULT 0);
CREATE TABLE bifurcaciones (
  IdFaseOrigen INT NOT NULL, IdFaseDestino INT NOT NULL, Visible TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (IdFaseOrigen, IdFaseDestino));
CREATE TABLE agendas (
  IdAgenda INT PRIMARY KEY AUTO_INCREMENT, Tipo INT NOT NULL, Titulo VARCHAR(200), Fecha DATETIME,
  IdProyecto INT NOT NULL DEFAULT 0, TipoProceso INT NOT NULL DEFAULT 0, IdFase INT NOT NULL DEFAULT 0, Creador INT NOT NULL, FCreacion DATETIME, FActualizacion DATETIME,
  FFin DATETIME NULL, Respuesta VARCHAR(200));
CREATE TABLE agenda_participantes (
  IdAgenda INT NOT NULL, IdContrato INT NOT NULL, Modo INT NOT NULL, Control TINYINT NOT NULL DEFAULT 0,
  Visto TINYINT NOT NULL DEFAULT 0, Notificado TINYINT NOT NULL DEFAULT 0, PRIMARY KEY (IdAgenda, IdContrato));
