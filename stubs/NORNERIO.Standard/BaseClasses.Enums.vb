' Stand-in for the maker's general library: enums of NORNERIO.Standard.BaseClasses.Enums.
Namespace NORNERIO.Standard.BaseClasses

    ''' <summary>The library's enums. A module, so its enums are reached both as Enums.eX and, through Imports NORNERIO.Standard.BaseClasses, as eX.</summary>
    Public Module Enums

    ''' <summary>Database systems. The xxxDB / OLEDB_xxx / ADONETxxx names are older names of the same system and share its value.</summary>
    Public Enum eDBMS
        Access = 1
        SQLite = 2
        SQLServer = 3
        PostgreSQL = 4
        Oracle = 5
        MariaDB = 6
        MySQL = 7
        Firebird = 8
        ODBC = 9
        SQLServerCE = 10
        LocalDB = 11
        OLEDB = 12
        SQLite_Netzwerk = 13
        SQLite_Portable = 14
        SQLite_Server = 15
        SQLite_Client = 16
        SqlangSqlServer = 17
        SqlangOracle = 18
        SqlangOracleManaged = 19
        OLEDB_OracleDirekt = 20
        ' Older names of the same systems.
        OLEDB_MSAccess = Access
        SQLiteDB = SQLite
        ADONETSQLite = SQLite
        MSSQLServerDB = SQLServer
        PostgreSQLDB = PostgreSQL
        Oracle_DB = Oracle
        ADONETOledb = OLEDB
    End Enum

    ''' <summary>German federal states. The values of the states are the ribbon ids 20000 + n of the state menu.</summary>
    Public Enum eBundeslaender
        [Default] = 0
        Brandenburg = 20001
        MecklenburgVorpommern = 20002
        Sachsen = 20003
        SachsenAnhalt = 20004
        Hamburg = 20005
        Baden_Württemberg = 20006
        Bayern = 20007
        Berlin = 20008
        Bremen = 20009
        Hessen = 20010
        Mecklenburg_Vorpommern = 20011
        Nordrhein_Westfalen = 20012
        Rheinland_Pfalz = 20013
        Saarland = 20014
        Thueringen = 20015
        Niedersachsen = 20016
        Sachsen_RBZ = 20017
        Mecklenburg_Vorpommern_Polizeiliche_LS = 20018
        Deutschland = 20019
        SchleswigHolstein = 20020
        ' Older spelling of the same state.
        BadenWuerttemberg = Baden_Württemberg
        ' The whole country: the federal map.
        Bundeskarte = Deutschland
    End Enum

    ''' <summary>Background maps offered per state.</summary>
    Public Enum eBundeslandMaps
        Grundkarte = 0
        Grundkarte_MTB = 1
        Luftbild = 2
        Luftbild_MTB = 3
        Topo = 4
        Topo_MTB = 5
        OSM = 6
        OSM_MTB = 7
        Bavaria = 8
        NRW = 9
        DTK_Brandenburg = 10
        DTK_MV_Poli = 11
        DOP20_s_w_Brandenburg = 12
        DOP20_s_w_MV_Poli = 13
        DOP20_RGB_Brandenburg = 14
        DOP20_RGB_Poli = 15
        DLM_Brandenburg = 16
        DLM_MV_Poli = 17
        UserDefined = 18
        ' Older name of the same entry.
        Benutzerdefinierte_Karte = UserDefined
    End Enum

    ''' <summary>Result of an internet connection check.</summary>
    Public Enum eInternetConnectState
        No_Connection = 0
        Connected = 1
    End Enum

    End Module

End Namespace
