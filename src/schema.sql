-- The database that DatabaseConnection reads and writes, and the user it logs in as.
CREATE DATABASE IF NOT EXISTS welvoto;
CREATE USER IF NOT EXISTS 'fwbd'@'localhost' IDENTIFIED BY '<password>';
GRANT ALL PRIVILEGES ON welvoto.* TO 'fwbd'@'localhost';
USE welvoto;

-- One row per client: person, address, phone numbers, e-mail and note.
CREATE TABLE IF NOT EXISTS klantdossiers (
  id INT AUTO_INCREMENT PRIMARY KEY,
  klantnummer BIGINT NOT NULL,
  rekeningnummer VARCHAR(34),
  VersaldeKredietnummer BIGINT,
  opmerkingenInVolgwindow BIGINT,
  telefoonnummer VARCHAR(20),
  mobielnummer VARCHAR(20),
  email VARCHAR(255),
  notitie TEXT,
  geslacht VARCHAR(10),
  initialen VARCHAR(20),
  titel VARCHAR(20),
  voornaam VARCHAR(100),
  tussenvoegsel VARCHAR(20),
  achternaam VARCHAR(100),
  bsn VARCHAR(9),
  geboortedatum DATE,
  burgerlijkestaat VARCHAR(30),
  straat VARCHAR(100),
  huisnummer VARCHAR(10),
  postcode VARCHAR(10),
  woonplaats VARCHAR(100),
  KEY (klantnummer)
);

-- The mutations of a record: one row for the applicant, one for the partner.
CREATE TABLE IF NOT EXISTS mutatieklantdossiers (
  id INT AUTO_INCREMENT PRIMARY KEY,
  Klantnummer BIGINT NOT NULL,
  Polisnummer BIGINT,
  Meldcode VARCHAR(100),
  soortMeldcode INT,
  Datumtijd DATETIME,
  OpmerkingeninVolgwindown VARCHAR(255),
  Gebruiker VARCHAR(255),
  KEY (Klantnummer)
);

-- The dossier and loan application of a record.
CREATE TABLE IF NOT EXISTS dossiers (
  id INT AUTO_INCREMENT PRIMARY KEY,
  klantnummer BIGINT NOT NULL,
  omschrijving VARCHAR(255),
  contractnummer VARCHAR(50),
  leenbedrag DECIMAL(12,2),
  termijnbedrag DECIMAL(12,2),
  theoretischeLooptijd INT,
  aanvraagVerzonden DATE,
  KEY (klantnummer)
);

CREATE TABLE IF NOT EXISTS dossiermappen (
  id INT AUTO_INCREMENT PRIMARY KEY,
  klantnummer BIGINT NOT NULL,
  folderId VARCHAR(64),
  omschrijving VARCHAR(255),
  KEY (klantnummer)
);

-- One result row per imported record of a batch.
CREATE TABLE IF NOT EXISTS handmatigeaanpassingen (
  id INT AUTO_INCREMENT PRIMARY KEY,
  Klantnummer VARCHAR(100),
  aanpassing VARCHAR(255),
  waarde VARCHAR(255),
  datumTijd DATETIME,
  userid BIGINT,
  oudewaarde VARCHAR(255)
);
