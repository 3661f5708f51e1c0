Imports System.IO
Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NetTopologySuite.Geometries

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>Functions of the program on the open database (NetObjects.Functions).</summary>
    Public Class clsFunctions

        Public Structure udtModulData
            Public ID_AddIn As Integer
            Public GUID_Daten As String
            Public GUID_Group As String
        End Structure

        Private Const cMaxLastDataBases As Integer = 10
        Private Const cRegistrySection As String = "LetzteDatenbanken"

        Private ReadOnly _App As clsApplication
        Private ReadOnly _Familien As New Dictionary(Of Integer, String)

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Private ReadOnly Property Conn As DbConnection
            Get
                If _App.Database.OLEDBConnection Is Nothing Then Throw New InvalidOperationException("Es besteht keine Datenbankverbindung.")
                Return _App.Database.OLEDBConnection
            End Get
        End Property

        Private Function Tabelle(Sql As String, ParamArray Werte() As Object) As DataTable
            Dim p As New Dictionary(Of String, Object)
            For i As Integer = 0 To Werte.Length - 1
                p("@p" & i) = Werte(i)
            Next
            Return _App.NetObjects.Access.GetDataTable(Conn, Sql, p, _App.Database.OLEDBTransaction)
        End Function

#Region "Formats"

        ''' <summary>
        ''' "" when the file or connection string can be opened here, else the reason. Supported:
        ''' SQLite files (any extension except the Access ones), .udl files, and connection strings
        ''' with Provider=Npgsql/PostgreSQL or SQLite.
        ''' </summary>
        Public Shared Function MeldungNichtUnterstuetztesFormat(DataBasePath As String) As String
            Dim s As String = If(DataBasePath, "").Trim
            If s = "" Then Return ""
            If s.ToLowerInvariant.Contains("provider=") Then
                Dim b As New DbConnectionStringBuilder()
                Try
                    b.ConnectionString = s
                Catch ex As Exception
                    Return "Die Verbindungszeichenfolge ist ungültig: " & ex.Message
                End Try
                Dim sProvider As String = CStr(b("Provider")).ToLowerInvariant
                If sProvider.Contains("npgsql") OrElse sProvider.Contains("postgres") OrElse sProvider.StartsWith("sqlite") Then Return ""
                Return "Das Datenbanksystem «" & CStr(b("Provider")) & "» wird nicht unterstützt." & vbNewLine &
                       "Unterstützt werden MultiBaseCS-Datenbankdateien (SQLite, *.mbs) und PostgreSQL-Datenbanken (Provider=Npgsql)."
            End If
            Select Case Path.GetExtension(s.Split("|"c)(0)).ToLowerInvariant
                Case ".mdb", ".accdb"
                    Return "Microsoft Access-Datenbanken («" & Path.GetFileName(s) & "») werden nicht unterstützt." & vbNewLine &
                           "Unterstützt werden MultiBaseCS-Datenbankdateien (SQLite, *.mbs) und PostgreSQL-Datenbanken."
            End Select
            Return ""
        End Function

#End Region

#Region "Recent databases"

        ''' <summary>Puts a database (path or connection string) at the top of the recent list (registry).</summary>
        Public Sub AddDataBaseToLastDataBases(App As clsApplication, DataBaseName As String, ConnectionOrPath As String)
            Dim lListe = LeseLetzte(App)
            lListe.RemoveAll(Function(t) String.Equals(t.Item1, ConnectionOrPath, StringComparison.OrdinalIgnoreCase))
            lListe.Insert(0, Tuple.Create(ConnectionOrPath, If(DataBaseName.Trim = "", ConnectionOrPath, DataBaseName)))
            For i As Integer = 0 To cMaxLastDataBases - 1
                Dim sWert As String = ""
                If i < lListe.Count Then sWert = lListe(i).Item2 & vbTab & App.NetObjects.Access.ConnectionString_Encrypt(lListe(i).Item1)
                App.NetObjects.Registry.Save34uAppSetting(App.Version.AppTitle, cRegistrySection, "DB" & i, sWert)
            Next
        End Sub

        Private Shared Function LeseLetzte(App As clsApplication) As List(Of Tuple(Of String, String))
            Dim lListe As New List(Of Tuple(Of String, String))
            For i As Integer = 0 To cMaxLastDataBases - 1
                Dim s As String = App.NetObjects.Registry.Get34uAppSetting(App.Version.AppTitle, cRegistrySection, "DB" & i, "")
                Dim n As Integer = s.IndexOf(vbTab)
                If n <= 0 Then Continue For
                Try
                    lListe.Add(Tuple.Create(App.NetObjects.Access.ConnectionString_Decrypt(s.Substring(n + 1)), s.Substring(0, n)))
                Catch
                End Try
            Next
            Return lListe
        End Function

        ''' <summary>Recent databases: key = path or connection string, value = name shown.</summary>
        Public Function GetLastDataBases(App As clsApplication) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            For Each t In LeseLetzte(App)
                If Not d.ContainsKey(t.Item1) Then d.Add(t.Item1, t.Item2)
            Next
            Return d
        End Function

        ''' <summary>Tooltip of a recent database: its path or connection string without password.</summary>
        Public Function GetLastDataBaseTip(App As clsApplication, Key As String) As String
            If Not Key.ToLowerInvariant.Contains("provider=") Then Return Key
            Try
                Dim b As New DbConnectionStringBuilder With {.ConnectionString = Key}
                For Each k As String In {"Password", "Pwd"}
                    If b.ContainsKey(k) Then b(k) = "*****"
                Next
                Return b.ConnectionString
            Catch
                Return ""
            End Try
        End Function

#End Region

#Region "Create databases"

        ''' <summary>
        ''' Creates a MultiBaseCS database with the program's schema, reference data and the
        ''' administrator "Admin" (empty password). With FileName: that SQLite file (created when
        ''' missing; an existing one must be empty or already a MultiBaseCS database). Without
        ''' FileName: the open database when it has no schema yet, or else (no connection) the home
        ''' database MultiBaseCS_Home.mbs in Version.LocalDBPath. ErrorMsg gets the reason on failure.
        ''' </summary>
        Public Function CreateAndInitDatabase_MultiBaseCS(ByRef ErrorMsg As String, Optional FileName As String = "") As Boolean
            If If(FileName, "").Trim = "" AndAlso _App.Database.OLEDBConnection IsNot Nothing Then
                If _App.Database.ApplicationTableVersion <= 0 Then _App.Database.ApplicationTableVersion = New NORNERIO.MultiBaseCS.Tables.clsTables().TableVersion
                If Not _App.Database.Version.MustUpdateDataBase Then Return True
                Return _App.Database.Version.UpdateDataBase(False, ErrorMsg, False)
            End If
            If If(FileName, "").Trim = "" Then FileName = Path.Combine(_App.Version.LocalDBPath, "MultiBaseCS_Home.mbs")
            Return ErstelleDatei(FileName, ErrorMsg)
        End Function

        ''' <summary>As CreateAndInitDatabase_MultiBaseCS for the ringers' home database MultiBaseCS_BirdBaseBeringer.mbs.</summary>
        Public Function CreateAndInitDatabase_MultiBaseCS_BirdBase(ByRef ErrorMsg As String, Optional FileName As String = "") As Boolean
            If If(FileName, "").Trim = "" Then FileName = Path.Combine(_App.Version.LocalDBPath, "MultiBaseCS_BirdBaseBeringer.mbs")
            Return ErstelleDatei(FileName, ErrorMsg)
        End Function

        ''' <summary>Creates the folder for the user's own map data (maps, shapes) when missing.</summary>
        Public Function CreateAndInitDatabase_MapData() As Boolean
            Try
                Directory.CreateDirectory(Path.Combine(_App.System.UserDataFolder, "Karten"))
                Return True
            Catch ex As Exception
                _App.AddErrorLog(ex.Message, "clsFunctions", "Functions", "CreateAndInitDatabase_MapData", 0, 0, "", False)
                Return False
            End Try
        End Function

        Private Function ErstelleDatei(FileName As String, ByRef ErrorMsg As String) As Boolean
            Dim oApp As New clsApplication()
            Try
                oApp.Database.ApplicationTableVersion = New NORNERIO.MultiBaseCS.Tables.clsTables().TableVersion
                oApp.Database.MinTableVersion = If(_App.Database.MinTableVersion > 0, _App.Database.MinTableVersion, 205)
                Dim sOrdner As String = Path.GetDirectoryName(Path.GetFullPath(FileName))
                If sOrdner <> "" Then Directory.CreateDirectory(sOrdner)
                If Not File.Exists(FileName) Then File.WriteAllBytes(FileName, New Byte() {})
                If Not oApp.Database.ConnectDataBase(FileName, False, False, ErrorMsg, False) Then Return False
                If Not oApp.Database.Version.MustUpdateDataBase Then Return True
                Return oApp.Database.Version.UpdateDataBase(False, ErrorMsg, False)
            Catch ex As Exception
                ErrorMsg = ex.Message
                Return False
            Finally
                oApp.Database.DisposeConnection()
                oApp.Dispose()
            End Try
        End Function

#End Region

#Region "Observations"

        ''' <summary>Module data of an observation (add-in, group); empty values when it does not exist.</summary>
        Public Function GetModulData(App As clsApplication, GUID_Daten As String) As udtModulData
            Dim u As New udtModulData With {.GUID_Daten = "", .GUID_Group = ""}
            Dim dt As DataTable = Tabelle("SELECT GUID_Daten, ID_AddIn, GUID_Group FROM tblDaten WHERE GUID_Daten=@p0", clsGlobalFunctions.FormatGUID_Std(GUID_Daten))
            If dt.Rows.Count = 0 Then Return u
            u.GUID_Daten = CStr(clsGlobalFunctions.NZ(dt.Rows(0)("GUID_Daten"), ""))
            u.ID_AddIn = CInt(clsGlobalFunctions.NZ(dt.Rows(0)("ID_AddIn"), 0))
            u.GUID_Group = CStr(clsGlobalFunctions.NZ(dt.Rows(0)("GUID_Group"), ""))
            Return u
        End Function

        ''' <summary>Deleted/hidden/missing state of an observation by GUID.</summary>
        Public Function GetStatus_Daten(GUID_Daten As String, App As clsApplication) As eDataStatus
            Return Status(Tabelle("SELECT Flag_Deleted FROM tblDaten WHERE GUID_Daten=@p0", clsGlobalFunctions.FormatGUID_Std(GUID_Daten)))
        End Function

        ''' <summary>Deleted/hidden/missing state of an observation by id.</summary>
        Public Function GetStatus_Daten(ID_Daten As Integer, App As clsApplication) As eDataStatus
            Return Status(Tabelle("SELECT Flag_Deleted FROM tblDaten WHERE ID_Daten=@p0", ID_Daten))
        End Function

        Private Shared Function Status(dt As DataTable) As eDataStatus
            If dt.Rows.Count = 0 Then Return eDataStatus.Missing
            If CInt(clsGlobalFunctions.NZ(dt.Rows(0)(0), 0)) <> 0 Then Return eDataStatus.Hidden
            Return eDataStatus.Exists
        End Function

        ''' <summary>The find point (WGS84) of an observation; Nothing when it has none.</summary>
        Public Function GetFundpunktFromGUID_Daten(App As clsApplication, GUID_Daten As String) As Coordinate
            Dim dt As DataTable = Tabelle("SELECT xWGS84, yWGS84 FROM tblDaten WHERE GUID_Daten=@p0", clsGlobalFunctions.FormatGUID_Std(GUID_Daten))
            If dt.Rows.Count = 0 Then Return Nothing
            Dim x As Double = CDbl(clsGlobalFunctions.NZ(dt.Rows(0)("xWGS84"), 0))
            Dim y As Double = CDbl(clsGlobalFunctions.NZ(dt.Rows(0)("yWGS84"), 0))
            If x = 0 AndAlso y = 0 Then Return Nothing
            Return New Coordinate(x, y)
        End Function

        ''' <summary>The geometry of a place (WKT in tblGeometrie.Geometrie, else its point); Nothing when none.</summary>
        Public Function GetGeometryFromGUID_Ort(Database As clsApplication_Database, GUID_Ort As String) As Geometry
            Dim dt As DataTable = Tabelle("SELECT Geometrie, xWGS84, yWGS84 FROM tblGeometrie WHERE GUID_Ort=@p0", clsGlobalFunctions.FormatGUID_Std(GUID_Ort))
            If dt.Rows.Count = 0 Then Return Nothing
            Dim sWKT As String = CStr(clsGlobalFunctions.NZ(dt.Rows(0)("Geometrie"), ""))
            If sWKT.Trim <> "" Then
                Dim g As Geometry = New NetTopologySuite.IO.WKTReader().Read(sWKT)
                g.SRID = 4326
                Return g
            End If
            Dim x As Double = CDbl(clsGlobalFunctions.NZ(dt.Rows(0)("xWGS84"), 0))
            Dim y As Double = CDbl(clsGlobalFunctions.NZ(dt.Rows(0)("yWGS84"), 0))
            If x = 0 AndAlso y = 0 Then Return Nothing
            Return New Point(x, y) With {.SRID = 4326}
        End Function

        ''' <summary>The GUIDs of the given observations; Count receives their number.</summary>
        Public Function BeobachtungDataToGUIDCollection(App As clsApplication, Items As List(Of clsBeobachtungData), ByRef Count As Integer) As clsGUIDCollection
            Dim c As New clsGUIDCollection()
            If Items IsNot Nothing Then
                For Each i As clsBeobachtungData In Items
                    c.GUIDs.Add(clsGlobalFunctions.FormatGUID_Std(i.ToString))
                Next
            End If
            Count = c.GUIDs.Count
            Return c
        End Function

        ''' <summary>The ids of the given observations.</summary>
        Public Function BeobachtungDataToIDList(App As clsApplication, Items As List(Of clsBeobachtungData)) As List(Of Integer)
            If Items Is Nothing Then Return New List(Of Integer)
            Return Items.Select(Function(i) i.ToInteger()).ToList
        End Function

        Private Function AlleDaten(Of T)(App As clsApplication, Progress As IProgressTask, Spalte As String, Wandeln As Func(Of Object, T)) As List(Of T)
            Dim l As New List(Of T)
            Dim dt As DataTable = Tabelle("SELECT " & Spalte & " FROM tblDaten WHERE Flag_Deleted=0 ORDER BY ID_Daten")
            If Progress IsNot Nothing Then
                Progress.MinValue = 0
                Progress.MaxValue = Math.Max(1, dt.Rows.Count)
                Progress.Value = 0
            End If
            For Each r As DataRow In dt.Rows
                l.Add(Wandeln(r(0)))
                If Progress IsNot Nothing AndAlso l.Count Mod 500 = 0 Then
                    Progress.Value = l.Count
                    If Progress.IsCancelRequested Then Return Nothing
                End If
            Next
            Return l
        End Function

        ''' <summary>The GUIDs of all (not deleted) observations; Nothing when cancelled.</summary>
        Public Function AllGUIDsToGUIDCollection(App As clsApplication, Progress As IProgressTask) As clsGUIDCollection
            Dim l = AlleDaten(App, Progress, "GUID_Daten", Function(o) CStr(o))
            If l Is Nothing Then Return Nothing
            Dim c As New clsGUIDCollection()
            c.GUIDs.AddRange(l)
            Return c
        End Function

        ''' <summary>The ids of all (not deleted) observations; Nothing when cancelled.</summary>
        Public Function AllIDsToListOfInteger(App As clsApplication, Progress As IProgressTask) As List(Of Integer)
            Return AlleDaten(App, Progress, "ID_Daten", Function(o) CInt(o))
        End Function

        ''' <summary>The family of a species (tblArten.Familie), cached.</summary>
        Public Function GetFamily(ID_Art As Integer) As String
            Dim s As String = Nothing
            If _Familien.TryGetValue(ID_Art, s) Then Return s
            s = CStr(clsGlobalFunctions.NZ(_App.NetObjects.Access.ExecuteScalar(Conn, "SELECT Familie FROM tblArten WHERE ID_Art=@p0",
                                                                                New Dictionary(Of String, Object) From {{"@p0", ID_Art}}, _App.Database.OLEDBTransaction), ""))
            _Familien(ID_Art) = s
            Return s
        End Function

        ''' <summary>Forgets the cached families (after a reference update).</summary>
        Public Sub GetFamily_Reset()
            _Familien.Clear()
        End Sub

        ''' <summary>Gives a list-search dialog the program's icon and places it over the main window.</summary>
        Public Sub SetStyle_ListSearch(Dialog As Form, App As clsApplication)
            If Dialog Is Nothing Then Return
            Dialog.StartPosition = FormStartPosition.CenterParent
            Dialog.ShowInTaskbar = False
            If App?.System.MainWindow IsNot Nothing Then Dialog.Icon = App.System.MainWindow.Icon
        End Sub

#End Region

#Region "FFH"

        ''' <summary>Start year of an FFH reporting period (3 = 2007-2012, 4 = 2013-2018, 5 = 2019-2024 …).</summary>
        Public Function GetFFHDataPeriodStartJahrByPeriod(Periode As Integer) As Integer
            If Periode <= 1 Then Return 1994
            Return 2007 + (Periode - 3) * 6
        End Function

        ''' <summary>
        ''' Federal state of an FFH site code when the code starts with a state abbreviation
        ''' (e.g. "BW…", "NI…"); 0 when it cannot be told.
        ''' </summary>
        Public Function GetBundeslandFromFFHCode(Code As String) As eBundeslaender
            Dim s As String = If(Code, "").Trim.ToUpperInvariant
            If s.Length < 2 Then Return CType(0, eBundeslaender)
            Select Case s.Substring(0, 2)
                Case "BB" : Return eBundeslaender.Brandenburg
                Case "BE" : Return eBundeslaender.Berlin
                Case "BW" : Return eBundeslaender.Baden_Württemberg
                Case "BY" : Return eBundeslaender.Bayern
                Case "HB" : Return eBundeslaender.Bremen
                Case "HE" : Return eBundeslaender.Hessen
                Case "HH" : Return eBundeslaender.Hamburg
                Case "MV" : Return eBundeslaender.Mecklenburg_Vorpommern
                Case "NI" : Return eBundeslaender.Niedersachsen
                Case "NW" : Return eBundeslaender.Nordrhein_Westfalen
                Case "RP" : Return eBundeslaender.Rheinland_Pfalz
                Case "SL" : Return eBundeslaender.Saarland
                Case "SN" : Return eBundeslaender.Sachsen
                Case "ST" : Return eBundeslaender.SachsenAnhalt
                Case "TH" : Return eBundeslaender.Thueringen
            End Select
            Return CType(0, eBundeslaender)
        End Function

        ''' <summary>FFH places marked as extinct (place detail ID_UF 87 = "1"), GUIDs in standard notation.</summary>
        Public Function GetFFHErloscheneOrte(App As clsApplication) As HashSet(Of String)
            Dim h As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each r As DataRow In Tabelle("SELECT GUID_Ort FROM tblGeometrieDetails WHERE ID_UF=87 AND Wert='1'").Rows
                h.Add(clsGlobalFunctions.FormatGUID_Std(r(0)))
            Next
            Return h
        End Function

        ''' <summary>Id of the rating parameter of a KBS-LRT group (tblFFHKBSLRT); 0 when unknown.</summary>
        Public Function GetIDKBSLRT(Gruppe As eKBSLRTGruppe) As Integer
            Dim dt As DataTable = Tabelle("SELECT ID_KBSLRT FROM tblFFHKBSLRT WHERE KBSLRTGruppe=@p0", Gruppe.ToString)
            If dt.Rows.Count = 0 Then Return 0
            Return CInt(dt.Rows(0)(0))
        End Function

        ''' <summary>The species list of a habitat type (tblFFHLRTArten with BfN codes of tblArten); the caller disposes it.</summary>
        Public Function GetFFHLRTArten(App As clsApplication, ID_LRT As Integer, ID_LRTArtenliste As Integer, Jahr As Integer, Bundesland As eBundeslaender,
                                       Region As eBioGeogrRegion, Filter As String) As DataTable
            Return Tabelle("SELECT a.ID_LRTArt, t.BfN_Code, a.ID_Art FROM tblFFHLRTArten a INNER JOIN tblArten t ON t.ID_Art=a.ID_Art " &
                           "WHERE a.ID_LRT=@p0 AND (a.ID_LRTArtenliste=@p1 OR @p1=0)", ID_LRT, ID_LRTArtenliste)
        End Function

        ''' <summary>
        ''' Automatic overall rating of a habitat type at a place for a year: the rounded mean of
        ''' its parameter ratings (1 = A … 3 = C) is written into the rows whose rating is still
        ''' empty. With Recalculate, existing automatic ratings are computed again as well.
        ''' </summary>
        Public Sub CheckFFHLRTBewertungen(App As clsApplication, ID_LRT As Integer, GUID_Ort As String, Jahr As Integer, Bundesland As eBundeslaender, Recalculate As Boolean)
            Dim sOrt As String = clsGlobalFunctions.FormatGUID_Std(GUID_Ort)
            Dim o As Object = _App.NetObjects.Access.ExecuteScalar(Conn, "SELECT AVG(CASE WHEN Bewertung_Gutachterlich>0 THEN Bewertung_Gutachterlich ELSE Bewertung END) FROM tblFFHLRTBewertungen " &
                                                                   "WHERE ID_LRT=@p0 AND GUID_Ort=@p1 AND Jahr=@p2 AND (Bewertung>0 OR Bewertung_Gutachterlich>0)",
                                                                   New Dictionary(Of String, Object) From {{"@p0", ID_LRT}, {"@p1", sOrt}, {"@p2", Jahr}}, _App.Database.OLEDBTransaction)
            If o Is Nothing Then Return
            Dim nGesamt As Integer = CInt(Math.Round(CDbl(o), MidpointRounding.AwayFromZero))
            _App.NetObjects.Access.ExecuteNonQuery(Conn, "UPDATE tblFFHLRTBewertungen SET Bewertung=@p3 WHERE ID_LRT=@p0 AND GUID_Ort=@p1 AND Jahr=@p2 AND (" &
                                                   If(Recalculate, "1=1", "Bewertung IS NULL OR Bewertung=0") & ")",
                                                   New Dictionary(Of String, Object) From {{"@p0", ID_LRT}, {"@p1", sOrt}, {"@p2", Jahr}, {"@p3", nGesamt}}, _App.Database.OLEDBTransaction)
        End Sub

#End Region

    End Class

End Namespace
