-- The database of EnvioMasivoWhatsApp: machine registrations, their credits and the releases.
-- Load it as root: mariadb < src/schema.sql
CREATE DATABASE IF NOT EXISTS zalvonor_mensajes_whatsapp;
USE zalvonor_mensajes_whatsapp;

CREATE TABLE IF NOT EXISTS Registro (
  numero_registro VARCHAR(64) NOT NULL PRIMARY KEY,
  fecha_actualizacion DATETIME NOT NULL,
  actualizar_inicio TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS Creditos_Disponibles (
  numero_registro VARCHAR(64) NOT NULL PRIMARY KEY,
  creditos INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS Actualizaciones (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  fecha DATETIME NOT NULL,
  obligatorio TINYINT(1) NOT NULL DEFAULT 0
);

-- This release (fecha_actualizacion_G in src/Globales.vb), not mandatory.
INSERT INTO Actualizaciones (fecha, obligatorio)
  SELECT '2026-12-16', 0 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM Actualizaciones);

-- The program's own user (its connection string is in src/My Project/Settings.Designer.vb).
CREATE USER IF NOT EXISTS 'envio'@'localhost' IDENTIFIED BY 'envio';
GRANT SELECT, INSERT, UPDATE, DELETE ON zalvonor_mensajes_whatsapp.* TO 'envio'@'localhost';
