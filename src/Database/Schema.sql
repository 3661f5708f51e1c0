-- Schema of a MultiBaseCS database, shipped with the program (embedded resource
-- MultiBaseCS.Database.Schema.sql). Written for SQLite; clsSchema turns the types into
-- PostgreSQL types for a PostgreSQL database. Every statement ends with ";" at the end of a line.
-- GUIDs are TEXT in standard notation {XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX}; flags are INTEGER 0/1.
-- The table version of the schema is the parameter TableVersion in tblParameter (= clsTables.TableVersion).

CREATE TABLE IF NOT EXISTS tblParameter (
    Parameter TEXT NOT NULL PRIMARY KEY,
    Wert TEXT
);

-- Observations
CREATE TABLE IF NOT EXISTS tblDaten (
    ID_Daten INTEGER PRIMARY KEY AUTOINCREMENT,
    GUID_Daten TEXT NOT NULL UNIQUE,
    ID_Art INTEGER NOT NULL DEFAULT 0,
    ID_AddIn INTEGER NOT NULL DEFAULT 0,
    GUID_Group TEXT,
    GUID_Ort TEXT,
    GUID_Import TEXT,
    GUID_Beobachter TEXT,
    GUID_Besitzer TEXT,
    GUID_Ersteller TEXT,
    GUID_Herkunft TEXT,
    Datum DATETIME,
    Jahr INTEGER,
    Uhrzeit TEXT,
    Anzahl INTEGER,
    Ringnummer TEXT,
    Ortsbezeichnung TEXT,
    Bemerkung TEXT,
    xWGS84 REAL NOT NULL DEFAULT 0,
    yWGS84 REAL NOT NULL DEFAULT 0,
    MTB TEXT,
    MTBQ TEXT,
    Raster TEXT,
    ID_Accuracy INTEGER,
    ID_Atlas INTEGER,
    ID_DB_Herkunft INTEGER,
    ID_Geschlecht INTEGER,
    ID_Herkunft INTEGER,
    ID_Korrektur INTEGER,
    ID_Korrekturtyp INTEGER,
    ID_Mortalitaet INTEGER,
    ID_Nachweis INTEGER,
    ID_Quartiertyp INTEGER,
    ID_Quelle TEXT,
    ID_Reproduktion INTEGER,
    ID_Sammlung TEXT,
    ID_Stadium INTEGER,
    ID_Substrat INTEGER,
    ID_Substratzustand INTEGER,
    ID_Task INTEGER,
    ID_Verhalten INTEGER,
    ID_Verwendung INTEGER,
    ID_Wuchsstelle INTEGER,
    Merkmal TEXT,
    GUID_Bestimmer TEXT,
    WeitereBeobachter TEXT,
    GUID_Literatur TEXT,
    GUID_Region TEXT,
    Hoehe REAL,
    Biotop TEXT,
    Nachweissicherheit TEXT,
    Qualitaet TEXT,
    Allochthonie TEXT,
    Einheit TEXT,
    Anzahl_Maennlich INTEGER,
    Anzahl_Weiblich INTEGER,
    Anzahl_Bluehend INTEGER,
    Anzahl_NichtBluehend INTEGER,
    Traegerbaum TEXT,
    Deckungsgrad TEXT,
    ShapeInformationen TEXT,
    Flag_Deleted INTEGER NOT NULL DEFAULT 0,
    Flag_Falsch INTEGER NOT NULL DEFAULT 0,
    Flag_Intern INTEGER NOT NULL DEFAULT 0,
    Flag_Geschuetzt INTEGER NOT NULL DEFAULT 0,
    Flag_LastImport INTEGER NOT NULL DEFAULT 0,
    Flag_Wiederfund INTEGER NOT NULL DEFAULT 0,
    Flag_Filter INTEGER NOT NULL DEFAULT 0,
    Flag_Druckpflichtig INTEGER NOT NULL DEFAULT 0,
    Flag_Lesezeichen INTEGER NOT NULL DEFAULT 0,
    Flag_Export INTEGER NOT NULL DEFAULT 0,
    Erstellt_Am DATETIME,
    Geaendert_Am DATETIME
);

CREATE TABLE IF NOT EXISTS tblDatenZusatz (
    GUID_Daten TEXT NOT NULL PRIMARY KEY,
    DatumWiedervorlage DATETIME
);

CREATE TABLE IF NOT EXISTS tblDetails (
    GUID_Daten TEXT NOT NULL,
    ID_UF INTEGER NOT NULL,
    Wert TEXT
);

CREATE TABLE IF NOT EXISTS tblDatenDuplikate (
    GUID_Daten TEXT NOT NULL,
    ID_User INTEGER NOT NULL,
    ID_Duplikat INTEGER NOT NULL
);

CREATE TABLE IF NOT EXISTS tblLockStatus (
    GUID_Item TEXT NOT NULL,
    ID_Entity INTEGER NOT NULL,
    ID_Locktype INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblGruppen (
    GUID_Group TEXT NOT NULL PRIMARY KEY,
    Bezeichnung TEXT,
    Datum DATETIME,
    GUID_Ort TEXT,
    Bemerkung TEXT
);

-- Places
CREATE TABLE IF NOT EXISTS tblGeometrie (
    GUID_Ort TEXT NOT NULL PRIMARY KEY,
    GUID_Parent TEXT,
    GUID_Import TEXT,
    GUID_Region TEXT,
    Ortsbezeichnung TEXT,
    Synonyme TEXT,
    Nummer TEXT,
    ID_Ortstyp INTEGER NOT NULL DEFAULT 0,
    ID_Geometrietyp INTEGER NOT NULL DEFAULT 0,
    xWGS84 REAL NOT NULL DEFAULT 0,
    yWGS84 REAL NOT NULL DEFAULT 0,
    Geometrie TEXT,
    ID_Ort_FFH_BfN TEXT,
    ID_Ort_FFH_Land TEXT,
    ID_LRT_FFH_BfN TEXT,
    ID_LageFFHGebiet INTEGER,
    Flag_FFHZeitraum_5 INTEGER NOT NULL DEFAULT 0,
    Bemerkung TEXT,
    Flag_Deleted INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblGeometrieDetails (
    GUID_Ort TEXT NOT NULL,
    ID_UF INTEGER NOT NULL,
    Wert TEXT
);

CREATE TABLE IF NOT EXISTS tblGeometrieOrtstypen (
    GUID_Ort TEXT NOT NULL,
    ID_Ortstyp INTEGER NOT NULL
);

CREATE TABLE IF NOT EXISTS tblGeometrieJournal (
    GUID_GeometrieJournal TEXT NOT NULL PRIMARY KEY,
    GUID_Ort TEXT NOT NULL,
    Datum DATETIME,
    Bemerkung TEXT
);

CREATE TABLE IF NOT EXISTS tblGeometrieTimeLine (
    GUID_GeometrieTimeLine TEXT NOT NULL PRIMARY KEY,
    GUID_Ort TEXT NOT NULL,
    Datum DATETIME,
    Bemerkung TEXT
);

CREATE TABLE IF NOT EXISTS tblRegionen (
    GUID_Region TEXT NOT NULL PRIMARY KEY,
    Region TEXT NOT NULL,
    ID_Regiontyp INTEGER NOT NULL DEFAULT 0,
    Flag_Deleted INTEGER NOT NULL DEFAULT 0
);

-- People and sources
CREATE TABLE IF NOT EXISTS tblBeobachter (
    GUID_Beobachter TEXT NOT NULL PRIMARY KEY,
    Beobachter TEXT NOT NULL,
    GUID_Region TEXT,
    Bemerkung TEXT,
    Flag_Deleted INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblAtlas (GUID_Atlas TEXT NOT NULL PRIMARY KEY, Atlas TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblHerkunft (GUID_Herkunft TEXT NOT NULL PRIMARY KEY, Herkunft TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblQuellen (GUID_Quelle TEXT NOT NULL PRIMARY KEY, Quelle TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblSammlungen (GUID_Sammlung TEXT NOT NULL PRIMARY KEY, Sammlung TEXT NOT NULL);

-- Reference lists (species and their lookups)
CREATE TABLE IF NOT EXISTS tblKategorien (
    ID_Kategorie INTEGER NOT NULL PRIMARY KEY,
    Kategorie TEXT NOT NULL
);

CREATE TABLE IF NOT EXISTS tblArtengruppen (
    ID_Gruppe INTEGER NOT NULL PRIMARY KEY,
    Artengruppe TEXT NOT NULL,
    ID_Kategorie INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblSpezielleArtengruppen (
    ID_SpezielleGruppe INTEGER NOT NULL PRIMARY KEY,
    Artengruppe TEXT NOT NULL,
    ID_Kategorie INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblSpezielleArtengruppenArten (
    ID_SpezielleGruppe INTEGER NOT NULL,
    ID_Art INTEGER NOT NULL
);

CREATE TABLE IF NOT EXISTS tblArten (
    ID_Art INTEGER NOT NULL PRIMARY KEY,
    ID_Kategorie INTEGER NOT NULL,
    ID_Gruppe INTEGER NOT NULL DEFAULT 0,
    Art_Deutsch TEXT,
    Art_Wissenschaftlich TEXT NOT NULL,
    Art_Wissenschaftlich_Autor TEXT,
    Art_Subgenus TEXT,
    Art_Subgenus_Autor TEXT,
    Familie TEXT,
    SystemCode TEXT,
    BfN_Code TEXT,
    ID_RL INTEGER,
    ID_RL_DE INTEGER,
    ID_Natura2000 INTEGER,
    ID_Schutz INTEGER,
    ID_TaxaStatus INTEGER DEFAULT 0,
    Bemerkung TEXT
);

CREATE TABLE IF NOT EXISTS tblArtenIDMapping (
    ID_Art_SubSystem TEXT NOT NULL,
    ID_Art INTEGER NOT NULL,
    ID_SubSystem INTEGER NOT NULL
);

CREATE TABLE IF NOT EXISTS tblRefVersion (
    ID_Version INTEGER NOT NULL PRIMARY KEY,
    Bezeichnung TEXT,
    Datum DATETIME
);

CREATE TABLE IF NOT EXISTS tblUserRefList (
    ID_URef INTEGER NOT NULL PRIMARY KEY,
    ItemValue TEXT
);

CREATE TABLE IF NOT EXISTS tblOrtstypen (ID_Ortstyp INTEGER NOT NULL PRIMARY KEY, Ortstyp TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblGenauigkeiten (ID_Genauigkeit INTEGER NOT NULL PRIMARY KEY, Genauigkeit TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblDBHerkunft (ID_DBHerkunft INTEGER NOT NULL PRIMARY KEY, DBHerkunft TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblELTKategorien (ID_ELTKategorie INTEGER NOT NULL PRIMARY KEY, ELTKategorie TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblErweiterungen (ID_AddIn INTEGER NOT NULL PRIMARY KEY, Erweiterung TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblGefaehrdungsgrade (ID_Gefaehrdungsgrad INTEGER NOT NULL PRIMARY KEY, Gefaehrdungsgrad TEXT NOT NULL, ID_Bundesland INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS tblGeschlechter (ID_Geschlecht INTEGER NOT NULL PRIMARY KEY, Geschlecht TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblKorrekturTypen (ID_Korrekturtyp INTEGER NOT NULL PRIMARY KEY, Korrekturtyp TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblKorrekturkennzeichnungen (ID_Korrekturkennzeichnung INTEGER NOT NULL PRIMARY KEY, Korrekturkennzeichnung TEXT NOT NULL, KorrekturElementStatusText TEXT);
CREATE TABLE IF NOT EXISTS tblNachweistypen (ID_Nachweistyp INTEGER NOT NULL PRIMARY KEY, Nachweistyp TEXT NOT NULL, ID_Kategorie INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS tblNatura2000 (ID_Natura2000 INTEGER NOT NULL PRIMARY KEY, Natura2000 TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblQuartiertypen (ID_Quartiertyp INTEGER NOT NULL PRIMARY KEY, Quartiertyp TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblReproduktion (ID_Reproduktion INTEGER NOT NULL PRIMARY KEY, Reproduktion TEXT NOT NULL, ID_Kategorie INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS tblSchutz (ID_Schutz INTEGER NOT NULL PRIMARY KEY, Schutz TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblStadien (ID_Stadium INTEGER NOT NULL PRIMARY KEY, Stadium TEXT NOT NULL, ID_Kategorie INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS tblSubstrate (ID_Substrat INTEGER NOT NULL PRIMARY KEY, Substrat TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblSubstratZustaende (ID_SubstratZustand INTEGER NOT NULL PRIMARY KEY, SubstratZustand TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblVerhalten (ID_Verhalten INTEGER NOT NULL PRIMARY KEY, Verhalten TEXT NOT NULL, ID_Kategorie INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS tblVerwendungen (ID_Verwendung INTEGER NOT NULL PRIMARY KEY, Verwendung TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblWuchsstellen (ID_Wuchsstelle INTEGER NOT NULL PRIMARY KEY, Wuchsstelle TEXT NOT NULL);

-- Further master data of the navigation bar ("Weitere Stammdaten", BatBase)
CREATE TABLE IF NOT EXISTS tblBiotoptypen (ID_Biotoptyp INTEGER NOT NULL PRIMARY KEY, Biotoptyp TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblEinheiten (ID_Einheit INTEGER NOT NULL PRIMARY KEY, Einheit TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblGewaesser (ID_Gewaesser INTEGER NOT NULL PRIMARY KEY, Gewaesser TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblHabitate (ID_Habitat INTEGER NOT NULL PRIMARY KEY, Habitat TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblQualitaeten (ID_Qualitaet INTEGER NOT NULL PRIMARY KEY, Qualitaet TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblToleranzen (ID_Toleranz INTEGER NOT NULL PRIMARY KEY, Toleranz TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblZusatzfelder (ID_UF INTEGER NOT NULL PRIMARY KEY, Zusatzfeld TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblOrtsdetails (ID_UF INTEGER NOT NULL PRIMARY KEY, Ortsdetail TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblOrtsdetailReferenzen (ID_Referenz INTEGER NOT NULL PRIMARY KEY, ID_UF INTEGER NOT NULL DEFAULT 0, Wert TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblKartendiensteWMS (ID_Kartendienst INTEGER NOT NULL PRIMARY KEY, Kartendienst TEXT NOT NULL, URL TEXT);
CREATE TABLE IF NOT EXISTS tblKartendiensteWMTS (ID_Kartendienst INTEGER NOT NULL PRIMARY KEY, Kartendienst TEXT NOT NULL, URL TEXT);
CREATE TABLE IF NOT EXISTS tblBeringungszentralen (ID_Beringungszentrale INTEGER NOT NULL PRIMARY KEY, Beringungszentrale TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblRingfarben (ID_Ringfarbe INTEGER NOT NULL PRIMARY KEY, Ringfarbe TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS tblFFHKBSArt (ID_KBSArt INTEGER NOT NULL PRIMARY KEY, ID_Art INTEGER NOT NULL DEFAULT 0, Bezeichnung TEXT NOT NULL);

-- FFH monitoring
CREATE TABLE IF NOT EXISTS tblFFHLRT (
    ID_LRT INTEGER NOT NULL PRIMARY KEY,
    CodeFFH TEXT,
    Bezeichnung TEXT NOT NULL,
    Titel TEXT
);

CREATE TABLE IF NOT EXISTS tblFFHBewertungen (
    GUID_Bewertung TEXT NOT NULL PRIMARY KEY,
    ID_Art INTEGER NOT NULL DEFAULT 0,
    ID_LRT INTEGER NOT NULL DEFAULT 0,
    GUID_Ort TEXT NOT NULL,
    Jahr INTEGER NOT NULL,
    Bewertung INTEGER,
    Anzahl INTEGER,
    Bemerkung TEXT
);

CREATE TABLE IF NOT EXISTS tblFFHKBSLRT (
    ID_KBSLRT INTEGER NOT NULL PRIMARY KEY,
    ID_DataType INTEGER NOT NULL DEFAULT 0,
    ID_LRT INTEGER NOT NULL DEFAULT 0,
    ID_LRTArtenliste INTEGER NOT NULL DEFAULT 0,
    KBSLRTGruppe TEXT,
    Bezeichnung TEXT
);

CREATE TABLE IF NOT EXISTS tblFFHLRTArten (
    ID_LRTArt INTEGER NOT NULL PRIMARY KEY,
    ID_LRT INTEGER NOT NULL,
    ID_LRTArtenliste INTEGER NOT NULL DEFAULT 0,
    ID_Art INTEGER NOT NULL
);

CREATE TABLE IF NOT EXISTS tblFFHLRTBewertungen (
    GUID_LRTBewertung TEXT NOT NULL PRIMARY KEY,
    ID_KBSLRT INTEGER NOT NULL DEFAULT 0,
    ID_LRT INTEGER NOT NULL DEFAULT 0,
    ID_LRTArt INTEGER NOT NULL DEFAULT 0,
    GUID_Import TEXT,
    GUID_Ort TEXT NOT NULL,
    Jahr INTEGER NOT NULL,
    Wert TEXT,
    Wert_String TEXT,
    Wert_Double REAL,
    Wert_Long INTEGER,
    Bewertung INTEGER,
    Bewertung_Gutachterlich INTEGER,
    Gutachterlich_Begruendung TEXT
);

CREATE TABLE IF NOT EXISTS tblFFHLRTBewertungenArten (
    GUID_LRTBewertung TEXT NOT NULL,
    ID_LRTArt INTEGER NOT NULL
);

-- Imports, files, corrections, letters, texts
CREATE TABLE IF NOT EXISTS tblImporte (
    GUID_Import TEXT NOT NULL PRIMARY KEY,
    ID_Importtyp INTEGER NOT NULL DEFAULT 0,
    DateImport DATETIME,
    FileName TEXT,
    Aktenzeichen TEXT,
    GUID_User TEXT,
    ID_Vorgang INTEGER,
    Flag_Commit INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblFilesMapping (
    GUID_File TEXT NOT NULL,
    GUID_Parent TEXT,
    GUID_Import TEXT,
    Dateiname TEXT,
    Bemerkung TEXT
);

CREATE TABLE IF NOT EXISTS tblKorrekturElemente (
    GUID_KorrekturElement TEXT NOT NULL PRIMARY KEY,
    GUID_Parent TEXT NOT NULL,
    ID_Entity INTEGER NOT NULL DEFAULT 1,
    ID_Status INTEGER NOT NULL DEFAULT 0,
    Bemerkung TEXT,
    Datum DATETIME
);

CREATE TABLE IF NOT EXISTS tblBriefe (
    GUID_Brief TEXT NOT NULL PRIMARY KEY,
    Datum DATETIME,
    Empfaenger TEXT,
    EMail TEXT,
    Betreff TEXT,
    Inhalt TEXT,
    Anzahl INTEGER,
    Flag_Gedruckt INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblTextbausteine (
    GUID_Textbaustein TEXT NOT NULL PRIMARY KEY,
    ID_Brieftyp INTEGER NOT NULL,
    ID_Sort INTEGER NOT NULL DEFAULT 0,
    Bezeichnung TEXT,
    Content_German TEXT,
    Content_English TEXT,
    Content_French TEXT,
    Content_Spanish TEXT,
    Flag_Visible INTEGER NOT NULL DEFAULT 1,
    Flag_Bold INTEGER NOT NULL DEFAULT 0,
    Flag_Italic INTEGER NOT NULL DEFAULT 0,
    Flag_Underline INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblWorkerItems (
    GUID_WorkerItem TEXT NOT NULL PRIMARY KEY,
    ID_WorkerTyp INTEGER NOT NULL,
    FileName TEXT,
    Properties TEXT,
    Keys TEXT,
    DateCreated DATETIME,
    ID_Status INTEGER NOT NULL DEFAULT 0
);

-- Users, sessions, program data
CREATE TABLE IF NOT EXISTS tblUser (
    ID_User INTEGER PRIMARY KEY AUTOINCREMENT,
    GUID_User TEXT NOT NULL UNIQUE,
    Login TEXT NOT NULL,
    UserName TEXT,
    Password TEXT,
    ID_UserGroup INTEGER NOT NULL DEFAULT 2,
    MaxListe INTEGER NOT NULL DEFAULT 0,
    ChangePWD INTEGER NOT NULL DEFAULT 0,
    WindowsLogin TEXT,
    UserSQL TEXT,
    Flag_Deleted INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS tblUserRights (
    GUID_User TEXT NOT NULL,
    ID_Right INTEGER NOT NULL
);

CREATE TABLE IF NOT EXISTS tblUserLoginLog (
    ID_Log INTEGER PRIMARY KEY AUTOINCREMENT,
    GUID_User TEXT,
    ID_Aktion INTEGER NOT NULL,
    Zeitpunkt DATETIME NOT NULL,
    Computer TEXT,
    WindowsUser TEXT
);

CREATE TABLE IF NOT EXISTS tblSessions (
    ID_Session INTEGER PRIMARY KEY AUTOINCREMENT,
    GUID_User TEXT,
    Computer TEXT,
    WindowsUser TEXT,
    Anmeldung DATETIME,
    LetzteAktivitaet DATETIME,
    Flag_Exclusive INTEGER NOT NULL DEFAULT 0,
    Flag_Import INTEGER NOT NULL DEFAULT 0,
    ImportText TEXT
);

CREATE TABLE IF NOT EXISTS tblUserQuerys (
    GUID_Query TEXT NOT NULL PRIMARY KEY,
    GUID_User TEXT,
    QueryName TEXT,
    Description TEXT,
    QueryDefinition TEXT,
    Ordner TEXT,
    Flag_Shared INTEGER NOT NULL DEFAULT 0,
    Date_Create DATETIME,
    Date_Changed DATETIME
);

CREATE TABLE IF NOT EXISTS tblApplicationConfig (
    ID_Config INTEGER PRIMARY KEY AUTOINCREMENT,
    Bezeichnung TEXT NOT NULL,
    Config TEXT
);

CREATE TABLE IF NOT EXISTS tblListOfItems (
    ItemsKey TEXT NOT NULL,
    GUID_Item TEXT NOT NULL
);

CREATE TABLE IF NOT EXISTS tblControls (
    ID INTEGER,
    ParentForm TEXT,
    Type TEXT,
    FormName TEXT,
    AssemblyName TEXT,
    AccessibleName TEXT,
    AccessibleRole TEXT,
    AccessibleDescription TEXT,
    AccessibleDefaultActionDescription TEXT,
    Tag TEXT,
    AnzahlControls INTEGER
);

-- Indexes (created by UpdateDataBase and by Version.CheckIndexes)
CREATE INDEX IF NOT EXISTS ixDaten_Art ON tblDaten (ID_Art);
CREATE INDEX IF NOT EXISTS ixDaten_Ort ON tblDaten (GUID_Ort);
CREATE INDEX IF NOT EXISTS ixDaten_Group ON tblDaten (GUID_Group);
CREATE INDEX IF NOT EXISTS ixDaten_Import ON tblDaten (GUID_Import);
CREATE INDEX IF NOT EXISTS ixDaten_Ringnummer ON tblDaten (Ringnummer);
CREATE INDEX IF NOT EXISTS ixDetails_Daten ON tblDetails (GUID_Daten);
CREATE INDEX IF NOT EXISTS ixLockStatus_Item ON tblLockStatus (GUID_Item);
CREATE INDEX IF NOT EXISTS ixGeometrie_Import ON tblGeometrie (GUID_Import);
CREATE INDEX IF NOT EXISTS ixGeometrieDetails_Ort ON tblGeometrieDetails (GUID_Ort);
CREATE INDEX IF NOT EXISTS ixGeometrieOrtstypen_Ort ON tblGeometrieOrtstypen (GUID_Ort);
CREATE INDEX IF NOT EXISTS ixFilesMapping_Parent ON tblFilesMapping (GUID_Parent);
CREATE INDEX IF NOT EXISTS ixFilesMapping_Import ON tblFilesMapping (GUID_Import);
CREATE INDEX IF NOT EXISTS ixArten_Kategorie ON tblArten (ID_Kategorie);
CREATE INDEX IF NOT EXISTS ixFFHBewertungen_Ort ON tblFFHBewertungen (GUID_Ort);
CREATE INDEX IF NOT EXISTS ixFFHLRTBewertungen_Ort ON tblFFHLRTBewertungen (GUID_Ort, ID_LRT, Jahr);
CREATE INDEX IF NOT EXISTS ixListOfItems_Key ON tblListOfItems (ItemsKey);
CREATE INDEX IF NOT EXISTS ixDatenDuplikate_User ON tblDatenDuplikate (ID_User);
