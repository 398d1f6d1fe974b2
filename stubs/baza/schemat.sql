-- Stand-in for the back-office SQL Server database: the tables and columns that the two
-- programs' queries read, typed as the code reads them, and the few definitions that let
-- their T-SQL run unchanged on PostgreSQL (the ADODB stand-in rewrites only NOLOCK and CONVERT).
CREATE TABLE Asort (AsId integer PRIMARY KEY, Nazwa varchar(40));
CREATE TABLE Magazyn (MagId integer PRIMARY KEY, Nazwa varchar(40));
CREATE TABLE JM (JMId integer PRIMARY KEY, Nazwa varchar(10));
CREATE TABLE Kontrahent (KontrId integer PRIMARY KEY, Nazwa varchar(100));
CREATE TABLE Towar (
    TowId integer PRIMARY KEY, AsId integer, Kod varchar(20), Nazwa varchar(80),
    Skrot varchar(40) DEFAULT '', Opis1 varchar(80) DEFAULT '', Opis2 varchar(80) DEFAULT '',
    Opis3 varchar(80) DEFAULT '', Opis4 varchar(80) DEFAULT '',
    CenaDet decimal(15,4), CenaHurt decimal(15,4) DEFAULT 0, CenaNoc decimal(15,4) DEFAULT 0,
    CenaDod decimal(15,4) DEFAULT 0, CenaEw decimal(15,4) DEFAULT 0,
    Stawka integer, JMId integer, CKU varchar(20) DEFAULT '', PoziomCen integer DEFAULT 0,
    IleWCalosci decimal(15,4) DEFAULT 0, Zmiana timestamp DEFAULT localtimestamp,
    Aktywny integer DEFAULT 1, Producent integer);
CREATE TABLE KodDod (TowId integer, Kod varchar(20), PoziomCen integer);
CREATE TABLE Istw (TowId integer, MagId integer, StanMag decimal(15,4));
CREATE TABLE Notatki (TowId integer, Kolejnosc integer, Tekst text);

CREATE FUNCTION len(text) RETURNS integer AS $$ SELECT length(rtrim($1)) $$ LANGUAGE sql IMMUTABLE;
CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible AS $$ SELECT COALESCE($1, $2) $$ LANGUAGE sql IMMUTABLE;
CREATE FUNCTION getdate() RETURNS timestamp AS $$ SELECT localtimestamp $$ LANGUAGE sql STABLE;
CREATE OPERATOR + (leftarg = text, rightarg = text, function = textcat);
-- SQL Server turns the varchar side into an integer when it meets one.
CREATE FUNCTION tekst_rowne_liczbie(text, integer) RETURNS boolean AS $$ SELECT $1::integer = $2 $$ LANGUAGE sql IMMUTABLE;
CREATE OPERATOR = (leftarg = text, rightarg = integer, function = tekst_rowne_liczbie);
