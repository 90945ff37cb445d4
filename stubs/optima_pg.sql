-- Zastępstwo (stand-in) bazy firmy Optimy (SQL Server) w PostgreSQL: to, co PostgreSQL może zdefiniować sam
-- (isnull, getdate, tekst + tekst, typ datetime, procedura CDN.PracModyfikujNieobecnosc), oraz tylko te tabele
-- i kolumny Optimy, które program czyta i zapisuje, z małym zestawem danych. Ładuje go stubs/baza.sh.
CREATE DOMAIN datetime AS timestamp(3);
CREATE FUNCTION isnull(anyelement, anyelement) RETURNS anyelement LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE FUNCTION getdate() RETURNS datetime LANGUAGE sql AS 'SELECT localtimestamp::datetime';
CREATE FUNCTION tekst_plus_tekst(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tekst_plus_tekst);

CREATE SCHEMA cdn;

CREATE TABLE cdn.DefinicjeStref (DST_DstId serial PRIMARY KEY, DST_Nazwa varchar(40) NOT NULL);
CREATE TABLE cdn.Pracidx (PRI_PraId serial PRIMARY KEY, PRI_Kod varchar(20) NOT NULL);
CREATE TABLE cdn.PracEtaty (PRE_PreId serial PRIMARY KEY, PRE_PraId int NOT NULL REFERENCES cdn.Pracidx,
    PRE_Kod varchar(20) NOT NULL, PRE_Nazwisko varchar(40) NOT NULL, PRE_Imie1 varchar(30) NOT NULL, PRE_ETAStawka numeric(15,2) NOT NULL DEFAULT 0);
CREATE TABLE cdn.PracPracaDni (PPR_PprId serial PRIMARY KEY, PPR_PraId int NOT NULL, PPR_Data datetime NOT NULL,
    PPR_OpeZalId int, PPR_StaZalId int, PPR_TS_Zal datetime, PPR_OpeModId int, PPR_StaModId int, PPR_TS_Mod datetime, PPR_Zrodlo smallint);
CREATE TABLE cdn.PracPracaDniGodz (PGR_PgrId serial PRIMARY KEY, PGR_PprId int NOT NULL REFERENCES cdn.PracPracaDni, PGR_Lp int NOT NULL,
    PGR_OdGodziny datetime NOT NULL, PGR_DoGodziny datetime NOT NULL, PGR_Strefa int NOT NULL REFERENCES cdn.DefinicjeStref,
    PGR_DzlId int, PGR_PrjId int, PGR_Uwagi varchar(1024), PGR_OdbNadg smallint);
CREATE TABLE cdn.TypNieobec (TNB_TnbId serial PRIMARY KEY, TNB_Akronim varchar(20) NOT NULL, TNB_Nazwa varchar(60) NOT NULL, TNB_Nieaktywny smallint NOT NULL DEFAULT 0);
CREATE TABLE cdn.PracNieobec (PNB_PnbId serial PRIMARY KEY, PNB_PraId int NOT NULL, PNB_TnbId int NOT NULL REFERENCES cdn.TypNieobec,
    PNB_OkresOd datetime NOT NULL, PNB_OkresDo datetime NOT NULL, PNB_Opis varchar(254), PNB_Przyczyna int,
    PNB_OkresOdT datetime, PNB_OkresDoT datetime, PNB_Komentarz varchar(254), PNB_Typ1Minuty int, PNB_OdbiorUrlopu int, PNB_TS_Mod datetime);
CREATE TABLE cdn.TypWyplata (TWP_TwpId serial PRIMARY KEY, TWP_Nazwa varchar(60) NOT NULL);
CREATE TABLE cdn.DokDefinicje (DDf_DDfID serial PRIMARY KEY, DDf_Klasa int NOT NULL, DDf_Symbol varchar(10) NOT NULL);
CREATE TABLE cdn.Dodatki (DOD_DodId serial PRIMARY KEY, DOD_PraId int NOT NULL, DOD_Nazwa varchar(60) NOT NULL, DOD_RdzId int, DOD_Rodzaj smallint);
CREATE TABLE cdn.DodatkiHist (DOH_DohId serial PRIMARY KEY, DOH_DodId int NOT NULL REFERENCES cdn.Dodatki, DOH_TwpId int NOT NULL REFERENCES cdn.TypWyplata,
    DOH_ListaPlacSymbol int, DOH_Nazwa varchar(60), DOH_OkresOd datetime, DOH_OkresDo datetime, DOH_WaznyOd datetime, DOH_WaznyDo datetime,
    DOH_Wartosc1 numeric(15,2), DOH_Wartosc2 numeric(15,2), DOH_PozyczkaNr varchar(30), DOH_Opis varchar(254),
    DOH_OpeZalId int, DOH_StaZalId int, DOH_TS_Zal datetime, DOH_OpeModId int, DOH_StaModId int, DOH_TS_Mod datetime,
    DOH_OpeModKod varchar(8), DOH_OpeModNazwisko varchar(50), DOH_OpeZalKod varchar(8), DOH_OpeZalNazwisko varchar(50));

-- Nowa nieobecność (_pnbid NULL) albo zmiana istniejącej.
CREATE PROCEDURE cdn.PracModyfikujNieobecnosc(_praid int, _ts datetime, _pnbid int, _tnbid int, _od datetime, _do datetime,
    _opis varchar, _przyczyna int, _od_t datetime, _do_t datetime, _komentarz varchar, _typ1minuty int, _odbiorurlopu int)
LANGUAGE plpgsql AS $$
BEGIN
    IF _pnbid IS NULL THEN
        INSERT INTO cdn.PracNieobec (PNB_PraId, PNB_TnbId, PNB_OkresOd, PNB_OkresDo, PNB_Opis, PNB_Przyczyna, PNB_OkresOdT, PNB_OkresDoT, PNB_Komentarz, PNB_Typ1Minuty, PNB_OdbiorUrlopu, PNB_TS_Mod)
        VALUES (_praid, _tnbid, _od, _do, _opis, _przyczyna, _od_t, _do_t, _komentarz, _typ1minuty, _odbiorurlopu, _ts);
    ELSE
        UPDATE cdn.PracNieobec SET PNB_TnbId = _tnbid, PNB_OkresOd = _od, PNB_OkresDo = _do, PNB_Opis = _opis, PNB_Przyczyna = _przyczyna,
            PNB_OkresOdT = _od_t, PNB_OkresDoT = _do_t, PNB_Komentarz = _komentarz, PNB_Typ1Minuty = _typ1minuty, PNB_OdbiorUrlopu = _odbiorurlopu, PNB_TS_Mod = _ts
        WHERE PNB_PnbId = _pnbid AND PNB_PraId = _praid;
    END IF;
END $$;

INSERT INTO cdn.DefinicjeStref (DST_Nazwa) VALUES ('Czas pracy podstawowy'), ('Nadgodziny'), ('Praca w nocy');
INSERT INTO cdn.Pracidx (PRI_Kod) VALUES ('KOWALSKI'), ('NOWAK'), ('103');
INSERT INTO cdn.PracEtaty (PRE_PraId, PRE_Kod, PRE_Nazwisko, PRE_Imie1, PRE_ETAStawka) VALUES
    (1, 'KOWALSKI', 'Kowalski', 'Jan', 4200), (2, 'NOWAK', 'Nowak', 'Anna', 5100), (2, 'NOWAK', 'Nowak', 'Anna', 5300),
    (3, '103', 'Kowalczyk', 'Piotr', 4800);
INSERT INTO cdn.TypNieobec (TNB_Akronim, TNB_Nazwa, TNB_Nieaktywny) VALUES
    ('UW', 'Urlop wypoczynkowy', 0), ('ZL', 'Zwolnienie lekarskie', 0), ('UBZ', 'Urlop bezpłatny', 0), ('OP', 'Opieka (stara)', 1);
INSERT INTO cdn.TypWyplata (TWP_Nazwa) VALUES ('Nagroda sprint 1'), ('Nagroda sprint 2'), ('Nagroda sprint 3'), ('Nagroda release 1'),
    ('Nagroda release 2'), ('Nagroda release 3'), ('premia handlowa'), ('Nagroda uznaniowa');
INSERT INTO cdn.DokDefinicje (DDf_Klasa, DDf_Symbol) VALUES (600, 'LP'), (301, 'FA');
