-- Stand-in schema of the sensor database SELDAVIKSensorDatabase.vdb5 (an SQLite file here), in its plainest form.
CREATE TABLE translation (TranslationID INTEGER NOT NULL, IsoCode TEXT NOT NULL, description TEXT, PRIMARY KEY (TranslationID, IsoCode));
