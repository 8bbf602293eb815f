-- Stand-in for an Optima company database: the VAT register, its JPK codes and cdn.Firma.
-- Run again, it lays the tables and the seeded documents anew.
SET client_min_messages = warning;
CREATE SCHEMA IF NOT EXISTS cdn;
DROP TABLE IF EXISTS cdn.DokKodyJPKV7, cdn.VatNag, cdn.Firma;
CREATE TABLE cdn.VatNag (
    VaN_VaNID serial PRIMARY KEY,
    VaN_Lp integer NOT NULL,
    VaN_Dokument varchar(30) NOT NULL,
    VaN_Typ integer NOT NULL,
    VaN_Rejestr varchar(20) NOT NULL,
    VaN_DataWys date NOT NULL,
    VaN_DataOpe date NOT NULL,
    VaN_KntNazwa1 varchar(50) NOT NULL DEFAULT '',
    VaN_KntNazwa2 varchar(50) NOT NULL DEFAULT '',
    VaN_KntNazwa3 varchar(50) NOT NULL DEFAULT '',
    VaN_Export integer NOT NULL DEFAULT 0,
    VaN_RazemNetto numeric(15,2) NOT NULL DEFAULT 0
);
CREATE TABLE cdn.DokKodyJPKV7 (
    DKJ_DKJID serial PRIMARY KEY,
    DKJ_VaNID integer NOT NULL REFERENCES cdn.VatNag,
    DKJ_Kod varchar(20) NOT NULL
);
CREATE TABLE cdn.Firma (
    Fir_FirID serial PRIMARY KEY,
    Fir_Numer integer NOT NULL,
    Fir_Wartosc varchar(255)
);
INSERT INTO cdn.Firma (Fir_Numer, Fir_Wartosc) VALUES (1494, '1');
INSERT INTO cdn.VatNag (VaN_Lp, VaN_Dokument, VaN_Typ, VaN_Rejestr, VaN_DataWys, VaN_DataOpe,
                        VaN_KntNazwa1, VaN_KntNazwa2, VaN_Export, VaN_RazemNetto)
SELECT n, 'FS/' || n || '/2026', 2, 'SPRZEDAŻ', DATE '2026-11-01' + n, DATE '2026-11-01' + n,
       'Kontrahent ' || n || ' Sp. z o.o.', 'ul. Marżowa ' || n, 0, 100 * n
FROM generate_series(1, 12) AS n;
INSERT INTO cdn.DokKodyJPKV7 (DKJ_VaNID, DKJ_Kod)
SELECT VaN_VaNID, 'MR_UZ' FROM cdn.VatNag WHERE VaN_Dokument = 'FS/2/2026';
