Imports System.IO
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>The helper objects of the application (database access, registry, functions,
    ''' combo data, resources, reference lists, coordinate systems, caches).</summary>
    Public Class clsNetObjects

        Private ReadOnly _App As clsApplication
        Private _CoordSys As clsCoordinateSystems
        Private _RessourcenFiles As clsRessourcen

        ''' <summary>
        ''' Every helper is created here and each one gets the same application object, except
        ''' RessourcenFiles and CoordSys, which are created on first read. The two clsRefListItems
        ''' start empty and hold nothing until their Refresh is called.
        ''' </summary>
        Public Sub New(App As clsApplication)
            _App = App
            Access = New clsAccess()
            Registry = New clsRegistry()
            Functions = New clsFunctions(App)
            ComboBoxDatasets = New clsComboBoxDatasets(App)
            Referenz = New clsReferenz(App)
            MemoryData = New clsMemoryData(App)
            ListOfItems = New clsListOfItems(App)
            ' The columns are aliased to ID and Text because clsRefListItems.Refresh reads exactly
            ' those two names from every row.
            InvalidRefListItems = New clsRefListItems(App, "SELECT ID_Art AS ID, Art_Deutsch AS Text FROM tblArten WHERE ID_TaxaStatus<>0")
            ' Same shape as the list above, but it keeps only species whose remark is neither NULL
            ' nor empty.
            DescriptionRefListItems = New clsRefListItems(App, "SELECT ID_Art AS ID, Bemerkung AS Text FROM tblArten WHERE Bemerkung IS NOT NULL AND Bemerkung<>''")
            FilesWeb = New clsFilesWeb()
        End Sub

        Public ReadOnly Property Access As clsAccess
        Public ReadOnly Property Registry As clsRegistry
        Public ReadOnly Property Functions As clsFunctions
        Public ReadOnly Property ComboBoxDatasets As clsComboBoxDatasets
        Public ReadOnly Property Referenz As clsReferenz
        Public ReadOnly Property MemoryData As clsMemoryData
        Public ReadOnly Property ListOfItems As clsListOfItems
        ''' <summary>Species marked as not valid (ID_TaxaStatus other than 0).</summary>
        Public ReadOnly Property InvalidRefListItems As clsRefListItems
        ''' <summary>Species with a description text.</summary>
        Public ReadOnly Property DescriptionRefListItems As clsRefListItems
        Public ReadOnly Property FilesWeb As clsFilesWeb

        Public ReadOnly Property RessourcenFiles As clsRessourcen
            Get
                ' Created on the first read and then reused, so every caller after that gets the
                ' same instance.
                If _RessourcenFiles Is Nothing Then _RessourcenFiles = New clsRessourcen()
                Return _RessourcenFiles
            End Get
        End Property

        Public ReadOnly Property CoordSys As clsCoordinateSystems
            Get
                ' Same pattern as RessourcenFiles: one instance, made on first use.
                If _CoordSys Is Nothing Then _CoordSys = New clsCoordinateSystems()
                Return _CoordSys
            End Get
        End Property

        ''' <summary>The web map services (WMTS/WMS) offered in the WebTile map.</summary>
        Public Function GetWMTSProvider() As clsWebTileDienste
            ' Unlike the cached helpers above, each call returns a new instance.
            Return New clsWebTileDienste()
        End Function

    End Class

    ''' <summary>A cached id → text list read from the open database; Refresh reads it again.</summary>
    Public Class clsRefListItems

        Private ReadOnly _App As clsApplication
        Private ReadOnly _Sql As String
        ''' <summary>
        ''' Items hands out this same dictionary, so a caller holding it sees the contents change
        ''' when Refresh runs.
        ''' </summary>
        Private ReadOnly _Items As New Dictionary(Of Integer, String)

        Public Sub New(App As clsApplication, Sql As String)
            _App = App
            _Sql = Sql
        End Sub

        Public ReadOnly Property Items As Dictionary(Of Integer, String)
            Get
                Return _Items
            End Get
        End Property

        Public Sub Refresh()
            ' The list is emptied first, so if there is no connection or the query fails, the list
            ' ends up empty rather than keeping old entries.
            _Items.Clear()
            If _App.Database.OLEDBConnection Is Nothing Then Return
            ' This call asks for no schema and no thrown errors; MaxRecords 0 means all rows. A
            ' failing query therefore returns Nothing, and the next line stops on it.
            Dim ds As DataSet = _App.NetObjects.Access.GetDataSet(_App.Database.OLEDBConnection, _Sql, _App.Database.CommandTimeOut, False, _App.Database.OLEDBTransaction, False, 0)
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return
            For Each r As DataRow In ds.Tables(0).Rows
                ' Assigning through the indexer means a repeated ID keeps the text of its last
                ' row. A NULL text goes through NZ with "" as the fallback.
                _Items(CInt(r("ID"))) = CStr(clsGlobalFunctions.NZ(r("Text"), ""))
            Next
        End Sub

    End Class

    ''' <summary>State of the background file transfer to the web (switched off on exit).</summary>
    Public Class clsFilesWeb
        ''' <summary>
        ''' Starts as True, so the transfer counts as on until something sets it to False.
        ''' </summary>
        Public Property Enabled As Boolean = True
        Public Property StopRequested As Boolean
    End Class

    ''' <summary>
    ''' Named lists of items (GUIDs) kept in tblListOfItems (ItemsKey, GUID_Item), so that a map
    ''' layer or a list can join them.
    ''' </summary>
    Public Class clsListOfItems

        Private ReadOnly _App As clsApplication

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Public Sub ClearItems(ItemsKey As String)
            ' Removes every item stored under this key, inside the database's current transaction
            ' when one is open.
            _App.NetObjects.Access.ExecuteNonQuery(_App.Database.OLEDBConnection, "DELETE FROM tblListOfItems WHERE ItemsKey=@p0",
                                                   New Dictionary(Of String, Object) From {{"@p0", ItemsKey}}, _App.Database.OLEDBTransaction)
        End Sub

        Public Sub AddItem(ItemsKey As String, GUID_Item As String)
            ' Nothing here checks for an existing pair, so adding the same GUID twice under one
            ' key makes two rows.
            _App.NetObjects.Access.ExecuteNonQuery(_App.Database.OLEDBConnection, "INSERT INTO tblListOfItems (ItemsKey, GUID_Item) VALUES (@p0, @p1)",
                                                   New Dictionary(Of String, Object) From {{"@p0", ItemsKey}, {"@p1", GUID_Item}}, _App.Database.OLEDBTransaction)
        End Sub

        Public Function GetItems(ItemsKey As String) As List(Of String)
            Dim dt As DataTable = _App.NetObjects.Access.GetDataTable(_App.Database.OLEDBConnection, "SELECT GUID_Item FROM tblListOfItems WHERE ItemsKey=@p0",
                                                                     New Dictionary(Of String, Object) From {{"@p0", ItemsKey}}, _App.Database.OLEDBTransaction)
            ' Each row's first column is turned into a string. The query has no ORDER BY, so it
            ' sets no order.
            Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList
        End Function

    End Class

    ''' <summary>Cached texts of small lookup tables (species groups) by id and language.</summary>
    Public Class clsMemoryData

        Public Enum eMemoryDataType
            Value_Artengruppe = 1
            App_Gruppe = 2
        End Enum

        Private ReadOnly _App As clsApplication
        ''' <summary>
        ''' Keyed by type, key and language. A lookup that found nothing is stored as Nothing too,
        ''' so an unknown id is queried only once.
        ''' </summary>
        Private ReadOnly _Cache As New Dictionary(Of String, Object)

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        ''' <summary>
        ''' The text of an item: Value_Artengruppe = name of a species group (tblArtengruppen),
        ''' App_Gruppe = name of a special species group (tblSpezielleArtengruppen). Nothing when unknown.
        ''' </summary>
        Public Function GetValue(Typ As eMemoryDataType, Key As String, Sprache As eSprache) As Object
            ' The enum values are joined as numbers. For example, Value_Artengruppe with Key "12"
            ' gives "1|12|" followed by the language's number. The language only splits cache
            ' entries; the queries below do not use it.
            Dim sCacheKey As String = Typ & "|" & Key & "|" & Sprache
            Dim o As Object = Nothing
            If _Cache.TryGetValue(sCacheKey, o) Then Return o
            ' This early return and the one below are not cached, so the lookup runs again once a
            ' connection is open.
            If _App.Database.OLEDBConnection Is Nothing Then Return Nothing
            Dim nID As Integer
            ' Keys must be whole numbers, because the ids are integer columns. "12" passes, while
            ' "abc" or "" returns Nothing.
            If Not Integer.TryParse(Key, nID) Then Return Nothing
            Select Case Typ
                Case eMemoryDataType.App_Gruppe
                    o = _App.NetObjects.Access.ExecuteScalar(_App.Database.OLEDBConnection, "SELECT Artengruppe FROM tblSpezielleArtengruppen WHERE ID_SpezielleGruppe=@p0",
                                                             New Dictionary(Of String, Object) From {{"@p0", nID}}, _App.Database.OLEDBTransaction)
                Case Else
                    o = _App.NetObjects.Access.ExecuteScalar(_App.Database.OLEDBConnection, "SELECT Artengruppe FROM tblArtengruppen WHERE ID_Gruppe=@p0",
                                                             New Dictionary(Of String, Object) From {{"@p0", nID}}, _App.Database.OLEDBTransaction)
            End Select
            ' Stored whether the query gave a text or Nothing (ExecuteScalar turns NULL and no row
            ' into Nothing).
            _Cache(sCacheKey) = o
            Return o
        End Function

        Public Sub Clear()
            ' This is the only place the cache is emptied. Texts stay as first read until it runs.
            _Cache.Clear()
        End Sub

    End Class

End Namespace
