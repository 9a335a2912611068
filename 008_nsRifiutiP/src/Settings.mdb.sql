-- Settings.mdb as text: the layout table that ns.clsParMdb (nsPar.clsMdbPar) reads and writes for clsSettingsGest.
-- The Jet stand-in (stubs/Jet) makes Settings.mdb (a SQLite file) from this text on first open when the file is missing.
CREATE TABLE settings (chiave VARCHAR(255) COLLATE NOCASE NOT NULL PRIMARY KEY, valore BLOB);
