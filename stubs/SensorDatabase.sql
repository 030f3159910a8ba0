-- Stand-in schema of the sensor database SELDAVIKSensorDatabase.vdb5 (an SQLite file here), in its plainest form,
-- with a few sample categories and sensors. Descriptions are translations (TranslationID, IsoCode).
CREATE TABLE translation (TranslationID INTEGER NOT NULL, IsoCode TEXT NOT NULL, description TEXT, PRIMARY KEY (TranslationID, IsoCode));
CREATE TABLE category (CategoryID INTEGER PRIMARY KEY, ParentCategoryID INTEGER REFERENCES category, TranslationID INTEGER NOT NULL);
CREATE TABLE sensor (SensorID INTEGER PRIMARY KEY, CategoryID INTEGER NOT NULL REFERENCES category, TranslationID INTEGER NOT NULL, Unit TEXT NOT NULL, Factor REAL NOT NULL, Offset REAL NOT NULL);
INSERT INTO translation VALUES (1001, 'de', 'Sensoren'), (1001, 'en', 'Sensors'), (1002, 'de', 'Kraftaufnehmer'), (1002, 'en', 'Force transducers'),
  (1003, 'de', 'Temperatur'), (1003, 'en', 'Temperature'), (1011, 'de', 'Kraft 5 kN'), (1011, 'en', 'Force 5 kN'),
  (1012, 'de', 'Kraft 50 kN'), (1012, 'en', 'Force 50 kN'), (1013, 'de', 'Thermoelement Typ K'), (1013, 'en', 'Thermocouple type K');
INSERT INTO category VALUES (1, NULL, 1001), (2, 1, 1002), (3, 1, 1003);
INSERT INTO sensor VALUES (1, 2, 1011, 'kN', 2.5, 0), (2, 2, 1012, 'kN', 25, 0.1), (3, 3, 1013, '°C', 1, 0);
