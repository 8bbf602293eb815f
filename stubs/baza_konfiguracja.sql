-- Stand-in for Optima's configuration database: the list of companies.
SET client_min_messages = warning;
CREATE SCHEMA IF NOT EXISTS cdn;
DROP TABLE IF EXISTS cdn.Bazy;
CREATE TABLE cdn.Bazy (
    Baz_BazID serial PRIMARY KEY,
    Baz_Nazwa varchar(50) NOT NULL,
    Baz_NazwaBazy varchar(128) NOT NULL
);
INSERT INTO cdn.Bazy (Baz_Nazwa, Baz_NazwaBazy) VALUES
    ('Firma Demo', 'cdn_firma_demo'),
    ('Firma Handlowa', 'cdn_firma_handlowa');
