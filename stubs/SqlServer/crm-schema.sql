-- The cRM program's own tables, in T-SQL, as the SQL Server stand-in creates them in every new database
-- (other than master) the first time a client names it. Table and column names are the first candidates
-- of the options dialog's automatic mapping (frmOptions.AutoModel btnAutoModel), so it and the settings find them.
-- Priorities and states are values of KOMMUNIKATION.PRIO and .STATUS, as the mapping expects.

CREATE TABLE [dbo].[MITARBEITER] (
  [SID_MITARBEITER] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [CRMUSERNAME] nvarchar(20) NULL, [ANREDE] nvarchar(30) NULL, [TITEL] nvarchar(30) NULL,
  [VORNAME] nvarchar(50) NULL, [NAME] nvarchar(50) NULL, [EMAIL1] nvarchar(100) NULL,
  [FUNKTION] nvarchar(50) NULL, [GRAD] nvarchar(50) NULL)

CREATE TABLE [dbo].[FIRMEN] (
  [SID_FIRMEN] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [KUNDENNUMM] nvarchar(20) NULL, [FIRMA] nvarchar(100) NULL, [FIRMA2] nvarchar(100) NULL, [FIRMA3] nvarchar(100) NULL,
  [STRASSE] nvarchar(100) NULL, [POSTFACH] nvarchar(30) NULL, [PLZZ] nvarchar(10) NULL, [ORT] nvarchar(50) NULL,
  [BUNDESLAND] nvarchar(50) NULL, [LAND] nvarchar(50) NULL, [TELEFON1] nvarchar(50) NULL, [TELEFON2] nvarchar(50) NULL,
  [TELEFAX1] nvarchar(50) NULL, [EMAIL1] nvarchar(100) NULL, [INTERNET] nvarchar(100) NULL, [BEMERKUNG] nvarchar(max) NULL,
  [KATEGORIE] nvarchar(255) NULL, [LASTKAT] nvarchar(255) NULL, [CRMUSERNAME] nvarchar(20) NULL,
  [ERFDAT] datetime NULL, [ERFUSER] nvarchar(20) NULL, [LASTDAT] datetime NULL, [LASTUSER] nvarchar(20) NULL)

CREATE TABLE [dbo].[PERSONEN] (
  [SID_PERSONEN] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [RECID_FIRMEN] uniqueidentifier NULL, [KUNDENNUMM] nvarchar(20) NULL, [ANREDE] nvarchar(30) NULL,
  [TITEL] nvarchar(30) NULL, [AKAD_GRAD] nvarchar(30) NULL, [VORNAME] nvarchar(50) NULL, [NAME] nvarchar(50) NULL,
  [BRIEFANREDE] nvarchar(100) NULL, [GRAD] nvarchar(50) NULL, [FUNKTION] nvarchar(50) NULL, [ABTEILUNG] nvarchar(50) NULL,
  [GEBURTSDATUM] datetime NULL, [SPRACHE] nvarchar(30) NULL, [FOTO] nvarchar(255) NULL, [BEMERKUNG] nvarchar(max) NULL,
  [MOBIL1] nvarchar(50) NULL, [MOBIL2] nvarchar(50) NULL, [TELEFON1] nvarchar(50) NULL, [TELEFAX1] nvarchar(50) NULL,
  [EMAIL1] nvarchar(100) NULL, [PRIVATSTRASSE] nvarchar(100) NULL, [PRIVATPOSTFACH] nvarchar(30) NULL,
  [PRIVATPLZZ] nvarchar(10) NULL, [PRIVATORT] nvarchar(50) NULL, [PRIVATBUNDESLAND] nvarchar(50) NULL,
  [PRIVATLAND] nvarchar(50) NULL, [PRIVATTELEFON] nvarchar(50) NULL, [PRIVATTELEFAX] nvarchar(50) NULL,
  [INTERNET] nvarchar(100) NULL, [BESUCHSTRASSE] nvarchar(100) NULL, [BESUCHPOSTFACH] nvarchar(30) NULL,
  [BESUCHPLZZ] nvarchar(10) NULL, [BESUCHORT] nvarchar(50) NULL, [BESUCHBUNDESLAND] nvarchar(50) NULL,
  [BESUCHLAND] nvarchar(50) NULL, [KATEGORIE] nvarchar(255) NULL, [LASTKAT] nvarchar(255) NULL,
  [CRMUSERNAME] nvarchar(20) NULL,
  [ERFDAT] datetime NULL, [ERFUSER] nvarchar(20) NULL, [LASTDAT] datetime NULL, [LASTUSER] nvarchar(20) NULL)

CREATE TABLE [dbo].[TYP] (
  [SID_TYP] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY, [BEZEICHNUNG] nvarchar(50) NULL)

CREATE TABLE [dbo].[RICHTUNGEN] (
  [SID_RICHTUNGEN] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY, [BEZEICHNUNG] nvarchar(50) NULL)

CREATE TABLE [dbo].[KOMMUNIKATION] (
  [SID_KOMMUNIKATION] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [RECID_FIRMEN] uniqueidentifier NULL, [RECID_PERSONEN] uniqueidentifier NULL, [RECID_KOMMUNIKATION] uniqueidentifier NULL,
  [RECID_TYP] uniqueidentifier NULL, [RECID_RICHTUNGEN] uniqueidentifier NULL,
  [BEGINN] datetime NULL, [BEGINN_STD] varchar(5) NULL, [ENDE] datetime NULL, [ENDE_STD] varchar(5) NULL,
  [BETREFF] nvarchar(255) NULL, [ORT] nvarchar(100) NULL, [FERTIGSTELLUNG] datetime NULL, [ERLEDIGT_DURCH] nvarchar(20) NULL,
  [BEMERKUNG] nvarchar(max) NULL, [PRIO] nvarchar(20) NULL, [STATUS] nvarchar(30) NULL,
  [KATEGORIE] nvarchar(255) NULL, [LASTKAT] nvarchar(255) NULL, [ANHANG] bit NULL, [ANZAHL_ANHAENGE] int NULL,
  [TN_ERF] nvarchar(max) NULL, [TN_OPT] nvarchar(max) NULL, [PFAD] nvarchar(255) NULL, [DATEI] nvarchar(255) NULL,
  [BLOB] varbinary(max) NULL, [CRMUSERNAME] nvarchar(20) NULL, [CRMUSERNAME_DELEGIERT] nvarchar(20) NULL,
  [ERFDAT] datetime NULL, [ERFUSER] nvarchar(20) NULL, [LASTDAT] datetime NULL, [LASTUSER] nvarchar(20) NULL)

CREATE TABLE [dbo].[LAENDER] (
  [SID_LAENDER] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [BEZEICHNUNG] nvarchar(100) NULL, [LAND] nvarchar(10) NULL)

CREATE TABLE [dbo].[KATEGORIEN] (
  [SID_KATEGORIEN] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY, [BEZEICHNUNG] nvarchar(100) NULL,
  [MAILKATEGORIE] bit NULL, [TERMINKATEGORIE] bit NULL, [AUFGABENKATEGORIE] bit NULL, [KONTAKTKATEGORIE] bit NULL)

CREATE TABLE [dbo].[zKATEGORIEN] (
  [SID_zKATEGORIEN] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [RECID_KATEGORIEN] uniqueidentifier NULL, [RECID_KOMMUNIKATION] uniqueidentifier NULL,
  [RECID_FIRMEN] uniqueidentifier NULL, [RECID_PERSONEN] uniqueidentifier NULL,
  [ERFDAT] datetime NULL, [ERFUSER] nvarchar(20) NULL, [LASTDAT] datetime NULL, [LASTUSER] nvarchar(20) NULL)

CREATE TABLE [dbo].[VERTEILER] (
  [SID_VERTEILER] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY, [VERTEILERBEZEICHNUNG] nvarchar(100) NULL,
  [ERFDAT] datetime NULL, [ERFUSER] nvarchar(20) NULL, [LASTDAT] datetime NULL, [LASTUSER] nvarchar(20) NULL)

CREATE TABLE [dbo].[zVERTEILER] (
  [SID_zVERTEILER] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [RECID_VERTEILER] uniqueidentifier NULL, [RECID_FIRMEN] uniqueidentifier NULL, [RECID_PERSONEN] uniqueidentifier NULL,
  [ERFDAT] datetime NULL, [ERFUSER] nvarchar(20) NULL, [LASTDAT] datetime NULL, [LASTUSER] nvarchar(20) NULL)

CREATE TABLE [dbo].[PERSONENÄNDERUNGEN] (
  [SID_PERSONENÄNDERUNGEN] uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY,
  [RECID_PERSONEN] uniqueidentifier NULL, [RECID_ADRESSEN] uniqueidentifier NULL, [DATUM] datetime NULL,
  [CRMUSERNAME] nvarchar(20) NULL, [FELD] nvarchar(100) NULL, [ALTER_WERT] nvarchar(max) NULL,
  [NEUER_WERT] nvarchar(max) NULL, [ÄNDERUNGSGRUND] nvarchar(255) NULL, [HERKUNFT] nvarchar(50) NULL)

CREATE TABLE [dbo].[cmbt_Users] (
  [LoginName] nvarchar(20) NOT NULL PRIMARY KEY)
GO

INSERT INTO [dbo].[TYP] ([BEZEICHNUNG]) VALUES (N'Mail'), (N'Termin'), (N'Aufgabe'), (N'Telefonat'), (N'Notiz')
INSERT INTO [dbo].[RICHTUNGEN] ([BEZEICHNUNG]) VALUES (N'eingehend'), (N'ausgehend'), (N'intern')
INSERT INTO [dbo].[LAENDER] ([BEZEICHNUNG], [LAND]) VALUES (N'Deutschland', N'D'), (N'Österreich', N'A'), (N'Schweiz', N'CH')
