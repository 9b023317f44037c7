-- Schema of GKMobile.sdf, the handheld's local database, in SQLite syntax (the SQL Server CE
-- stand-in in stubs/CeLibs/SqlServerCe.vb opens it with SQLite). The build makes an empty database
-- from it: sqlite3 GKMobile.sdf < GKMobile.sql. These are the base tables as shipped, BEFORE the
-- start-up upgrade steps in EvvaTro (DBAdd_V3657 ... DBAdd_V38015); the steps add their own columns
-- (bestellung.Datum/Gang/Gast/NoPrint/PersonalID, bestellungbeilagen.Gast/PersonalID,
-- gerichte.BeilagenZwang/Gang, personal.RR, stationsdetails.PersonalID) and tables (DBupdate,
-- TextButton, Speisefolge, GastChange), so those are not here.
-- Types are SQL Server CE type names; text compares without regard to case (COLLATE NOCASE).
-- shortcutgroup and shortcut are read with SELECT * by position: keep their column order.

CREATE TABLE personal (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name nvarchar(50) COLLATE NOCASE,
    Ort nvarchar(50) COLLATE NOCASE,
    PIN nvarchar(20) COLLATE NOCASE,
    RK bit DEFAULT 0,
    RS bit DEFAULT 0,
    RTZ bit DEFAULT 0
);

CREATE TABLE stationen (
    StationID int,
    StationName nvarchar(50) COLLATE NOCASE,
    BGColor nvarchar(30) COLLATE NOCASE
);

CREATE TABLE stationsdetails (
    StationID int,
    TischName nvarchar(50) COLLATE NOCASE,
    Oben int,
    Links int,
    Breite int,
    Hoehe int,
    Form int,
    BorderColor nvarchar(30) COLLATE NOCASE,
    HGColor nvarchar(30) COLLATE NOCASE,
    FGColor nvarchar(30) COLLATE NOCASE,
    TischStatus int DEFAULT 0
);

-- ArtikelBeilage and ArtikelOption are nvarchar here; DBAdd_V3676 turns them into ntext.
CREATE TABLE gerichte (
    PLU nvarchar(20) COLLATE NOCASE,
    WarenGruppe nvarchar(50) COLLATE NOCASE,
    Name nvarchar(100) COLLATE NOCASE,
    ArtikelBeilage nvarchar(255) COLLATE NOCASE,
    ArtikelOption nvarchar(255) COLLATE NOCASE
);

CREATE TABLE shortcutgroup (
    GroupNumber int,
    GroupName nvarchar(50) COLLATE NOCASE,
    HGColor nvarchar(30) COLLATE NOCASE
);

CREATE TABLE shortcut (
    GroupNumber int,
    Number int,
    Name nvarchar(100) COLLATE NOCASE,
    PLU nvarchar(20) COLLATE NOCASE,
    HGColor nvarchar(30) COLLATE NOCASE
);

-- IsSending: 0 new, 1 released, 2 sending, 3 sent, 4 loaded from the server, 5 acknowledged, 6 refused.
CREATE TABLE bestellung (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    PLU nvarchar(20) COLLATE NOCASE,
    Anzahl int,
    Name nvarchar(100) COLLATE NOCASE,
    StationID int,
    StationName nvarchar(50) COLLATE NOCASE,
    Tisch nvarchar(50) COLLATE NOCASE,
    Preis money,
    Steuersatz float,
    Drucker int,
    ArtikelOption nvarchar(255) COLLATE NOCASE,
    ArtikelBeilage nvarchar(255) COLLATE NOCASE,
    Beilage nvarchar(255) COLLATE NOCASE,
    ZusatzBemerkung nvarchar(255) COLLATE NOCASE,
    DiffTag int,
    DiffMin int,
    Druck bit DEFAULT 0,
    IsSending int DEFAULT 0,
    SOrderID bigint DEFAULT 0,
    InRechnung bit DEFAULT 0,
    InStorno bit DEFAULT 0,
    InRabatt bit DEFAULT 0,
    RabattArt int DEFAULT 0
);

CREATE TABLE bestellungbeilagen (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    PLU nvarchar(20) COLLATE NOCASE,
    Anzahl int,
    Name nvarchar(100) COLLATE NOCASE,
    StationID int,
    StationName nvarchar(50) COLLATE NOCASE,
    Tisch nvarchar(50) COLLATE NOCASE,
    BeilageZurOrderID bigint,
    MengeOrderID int DEFAULT 0,
    Preis money DEFAULT 0,
    Druck bit DEFAULT 0,
    IsSending int DEFAULT 0,
    SOrderID bigint DEFAULT 0,
    InRabatt bit DEFAULT 0,
    RabattArt int DEFAULT 0
);
