Imports System.IO
Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' The application object: one per open database (frmRibbon keeps it as _App). It holds the
    ''' parts Version, System, Database, NetObjects, User, UserRights and Optionen, the logs, the
    ''' busy state, the session of the current user and the events the main window reacts to.
    ''' </summary>
    Partial Public Class clsApplication
        Implements IDisposable

#Region "Enums"

        ''' <summary>
        ''' AddUserLoginLog stores these values as numbers in ID_Aktion of tblUserLoginLog, so
        ''' existing numbers must not change.
        ''' </summary>
        Public Enum eUserLoginAction
            Login = 1
            Logout = 2
        End Enum

        ''' <summary>
        ''' Pending refreshes are kept in a set: marking the same item twice leaves one entry, and
        ''' one removal clears it.
        ''' </summary>
        Public Enum eRefreshItems
            Beobachtungen = 1
            ApplicationButtons = 2
        End Enum

        ''' <summary>
        ''' The member name becomes part of a registry value name ("MsgBoxCheckBox_" &amp; name).
        ''' Renaming a member therefore forgets ticks that users already stored. ID_Bundesland has
        ''' no own case in MsgBoxCheckBox and shows the Case Else text.
        ''' </summary>
        Public Enum eMsgBoxCheckBox
            ProgrammBeenden = 1
            HintShowWebTileMap = 2
            ID_Bundesland = 3
        End Enum

#End Region

#Region "Events"

        Public Event AuthServer_AnmeldungGeaendert()
        Public Event ApplicationConfigApplied()
        Public Event BundeslandChanged()
        Public Event BusyChanged()
        Public Event UserChanged()
        Public Event DataBaseChanged()
        Public Event DataBaseUpdated()
        Public Event DataMaintenanceDone()
        Public Event ImportDone()
        Public Event ImportStarted()
        ''' <summary>
        ''' Raised by ShowTaskDialog and MsgBoxCheckBox just before their window opens.
        ''' </summary>
        Public Event HideSplash()
        ''' <summary>
        ''' Raised by AuthServer_MeldeAnmeldungNoetig and RaiseShowLicenseMessage; the main window
        ''' decides how to show the text.
        ''' </summary>
        Public Event ShowLicenseMessage(Message As String)
        Public Event DoCloseApplication()
        Public Event DoEnd()
        Public Event ImportReferenzData(ConnectionString As String)

#End Region

#Region "Parts"

        ''' <summary>
        ''' Stays Nothing until Optionen is first read, and ResetOptionen sets it back to Nothing.
        ''' </summary>
        Private _Optionen As clsOptionen
        ''' <summary>
        ''' A list, not a set, so one key can be started several times for nested phases; each
        ''' BusyEnd removes one occurrence. Every access locks the list itself.
        ''' </summary>
        Private ReadOnly _BusyItems As New List(Of String)
        Private ReadOnly _RefreshItems As New HashSet(Of eRefreshItems)
        ''' <summary>
        ''' Filled by callers through Messages_HasShown; the list lives as long as this object.
        ''' </summary>
        Private ReadOnly _Messages_HasShown As New List(Of Integer)
        ''' <summary>
        ''' Written by the background check and read by IsConnectedToInternet. It is No_Connection
        ''' until a check has finished.
        ''' </summary>
        Private _InternetState As eInternetConnectState = eInternetConnectState.No_Connection
        ''' <summary>
        ''' The last started check; Nothing until StarteInternetpruefung runs.
        ''' </summary>
        Private _InternetCheck As Threading.Tasks.Task
        Private _Update As clsUpdate

        ''' <summary>
        ''' The parts that take Me get this object so they can reach the other parts through it.
        ''' </summary>
        Public Sub New()
            Version = New clsApplication_Version(Me)
            System = New clsApplication_System(Me)
            Database = New clsApplication_Database(Me)
            NetObjects = New clsNetObjects(Me)
            User = New clsApplication_User(Me)
            UserRights = New clsApplication_UserRights(Me)
            Objects = New clsApplication_Objects()
            Map = New clsApplication_Map()
            Parameter = New clsApplication_Parameter(Me)
            License_Account = New clsUserLicense()
        End Sub

        Public ReadOnly Property Version As clsApplication_Version
        Public ReadOnly Property System As clsApplication_System
        Public ReadOnly Property Database As clsApplication_Database
        Public ReadOnly Property NetObjects As clsNetObjects
        Public ReadOnly Property User As clsApplication_User
        Public ReadOnly Property UserRights As clsApplication_UserRights
        Public ReadOnly Property Objects As clsApplication_Objects
        Public ReadOnly Property Map As clsApplication_Map
        ''' <summary>Named parameters of the open database (tblParameter), read by ReadParameters.</summary>
        Public ReadOnly Property Parameter As clsApplication_Parameter
        Public ReadOnly Property License_Account As clsUserLicense

        ''' <summary>The program options (created on first use).</summary>
        Public ReadOnly Property Optionen As clsOptionen
            Get
                If _Optionen Is Nothing Then _Optionen = New clsOptionen()
                Return _Optionen
            End Get
        End Property

        ''' <summary>The update service of the program (created on first use).</summary>
        Public ReadOnly Property Update As clsUpdate
            Get
                If _Update Is Nothing Then _Update = New clsUpdate(Me)
                Return _Update
            End Get
        End Property

        ''' <summary>Reloads the options (after a configuration change or a new connection).</summary>
        Public Sub ResetOptionen()
            ' The next read of Optionen builds a new clsOptionen. A reference kept elsewhere still
            ' points to the old object.
            _Optionen = Nothing
        End Sub

#End Region

#Region "Test runs, flags"

        Public Property TestLauf As Boolean
        ''' <summary>
        ''' When set, ShowTaskDialog, MsgBoxCheckBox and ShowErrorMessage open no window and write
        ''' to the "Testlauf" log instead.
        ''' </summary>
        Public Property TestLaufUnbeaufsichtigt As Boolean
        ''' <summary>
        ''' Checked on every tick of the session timer; while true the session is not renewed.
        ''' </summary>
        Public Property DisableTimer As Boolean
        Public Property AppWindowExtraText As String = ""
        ''' <summary>
        ''' ReadOnly only fixes the list object; its contents can still be changed by callers.
        ''' </summary>
        Public ReadOnly Property ExcludeMaps As New List(Of String)

        Public ReadOnly Property GUID_Beobachter_Export As New List(Of String)
        Public ReadOnly Property GUID_Atlas_Export As New List(Of String)
        Public ReadOnly Property GUID_Orte_Export As New List(Of String)
        Public ReadOnly Property GUID_Herkunft_Export As New List(Of String)
        Public ReadOnly Property GUID_Sammlung_Export As New List(Of String)
        Public ReadOnly Property GUID_Regionen_Export As New List(Of String)
        Public ReadOnly Property GUID_Literatur_Export As New List(Of String)

        ''' <summary>
        ''' Sum of the version ids of the reference lists in the database (tblRefVersion), shown as
        ''' "Ref:" in the window title; 0 without a connection.
        ''' </summary>
        Public ReadOnly Property SumIDVersion As Long
            Get
                If Database.OLEDBConnection Is Nothing Then Return 0
                Try
                    Dim o As Object = Database.ExecuteScalar("SELECT SUM(ID_Version) FROM tblRefVersion")
                    ' SUM over an empty table gives NULL, which counts as 0. Example: version ids
                    ' 3 and 5 give 8.
                    If o Is Nothing OrElse IsDBNull(o) Then Return 0
                    Return CLng(o)
                Catch
                    ' A failing query, such as a missing table, also yields 0, so building the
                    ' window title never throws here.
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>False while the database is opened write-protected (option) or is read-only.</summary>
        Public ReadOnly Property CanEditFileDataBase As Boolean
            Get
                If Database.OLEDBConnection Is Nothing Then Return False
                ' The write-protection option wins over the file state.
                If Optionen.Options.IsOpenDataBaseWithWriteProtection Then Return False
                ' Only a file database with an existing file is checked for the read-only
                ' attribute. An empty path or a file not found counts as editable once connected.
                If Database.DataBasePath.Trim <> "" AndAlso File.Exists(Database.DataBasePath) Then
                    Return (File.GetAttributes(Database.DataBasePath) And FileAttributes.ReadOnly) = 0
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Processes pending window messages, so event handlers may run inside the caller's code
        ''' before this returns.
        ''' </summary>
        Public Sub DoEvents()
            Global.System.Windows.Forms.Application.DoEvents()
        End Sub

#End Region

#Region "Busy"

        ''' <summary>Upper-case keys of the running busy phases, one per line (status-bar tooltip).</summary>
        Public ReadOnly Property BusyItems As String
            Get
                SyncLock _BusyItems
                    ' Distinct shows a key started twice only once. The join runs inside the lock
                    ' so the list cannot change while it is read.
                    Return String.Join(vbNewLine, _BusyItems.Distinct)
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property IsBusy As Boolean
            Get
                SyncLock _BusyItems
                    Return _BusyItems.Count > 0
                End SyncLock
            End Get
        End Property

        Public Sub BusyStart(Key As String)
            SyncLock _BusyItems
                ' Keys are upper-cased, so "Import" and "IMPORT" are one phase; a Nothing key
                ' becomes "".
                _BusyItems.Add(If(Key, "").ToUpperInvariant)
            End SyncLock
            ' Raised after the lock is released, so handlers do not hold the list locked while
            ' they run.
            RaiseEvent BusyChanged()
        End Sub

        ''' <summary>Ends one busy phase of that key; a key without a start is ignored.</summary>
        Public Sub BusyEnd(Key As String)
            Dim bRemoved As Boolean
            SyncLock _BusyItems
                ' Remove takes out one occurrence only. Example: BusyStart("Import") twice, then
                ' one BusyEnd("import"), leaves the program still busy.
                bRemoved = _BusyItems.Remove(If(Key, "").ToUpperInvariant)
            End SyncLock
            If bRemoved Then RaiseEvent BusyChanged()
        End Sub

        Public ReadOnly Property Import_CanStart As Boolean
            Get
                SyncLock _BusyItems
                    ' Looks for the upper-case key, so an import phase must be started as
                    ' BusyStart with "import" in any letter case.
                    Return Not _BusyItems.Contains("IMPORT")
                End SyncLock
            End Get
        End Property

#End Region

#Region "Refresh items"

        Public Sub AddRefreshItem(Item As eRefreshItems)
            _RefreshItems.Add(Item)
        End Sub

        Public Function ContainsRefreshItem(Item As eRefreshItems) As Boolean
            Return _RefreshItems.Contains(Item)
        End Function

        Public Sub RemoveRefreshItem(Item As eRefreshItems)
            _RefreshItems.Remove(Item)
        End Sub

#End Region

#Region "Event raisers for the parts"

        Friend Sub OnDataBaseChanged()
            ' Parameters are read before the event is raised, so handlers already see the new
            ' database's values.
            Parameter.ReadParameters()
            RaiseEvent DataBaseChanged()
        End Sub

        Friend Sub OnDataBaseUpdated()
            RaiseEvent DataBaseUpdated()
        End Sub

        Friend Sub OnUserChanged()
            RaiseEvent UserChanged()
        End Sub

        Friend Sub OnBundeslandChanged()
            RaiseEvent BundeslandChanged()
        End Sub

        Friend Sub OnDataMaintenanceDone()
            RaiseEvent DataMaintenanceDone()
        End Sub

        Public Sub RaiseImportStarted()
            RaiseEvent ImportStarted()
        End Sub

        Public Sub RaiseImportDone()
            RaiseEvent ImportDone()
        End Sub

        Public Sub RaiseImportReferenzData(ConnectionString As String)
            RaiseEvent ImportReferenzData(ConnectionString)
        End Sub

        Public Sub RaiseShowLicenseMessage(Message As String)
            RaiseEvent ShowLicenseMessage(Message)
        End Sub

        Public Sub CloseApplication()
            RaiseEvent DoCloseApplication()
        End Sub

        Public Sub EndApplication()
            RaiseEvent DoEnd()
        End Sub

#End Region

#Region "Internet"

        ''' <summary>Starts the connectivity check in the background (network present and the
        ''' configured help host answering on port 443).</summary>
        Public Sub StarteInternetpruefung()
            ' Runs on a pool thread. A second call replaces the task that IsConnectedToInternet
            ' waits for, but an earlier check can still overwrite the state when it ends.
            _InternetCheck = Threading.Tasks.Task.Run(Sub()
                                                            _InternetState = PruefeInternet()
                                                        End Sub)
        End Sub

        Private Function PruefeInternet() As eInternetConnectState
            Try
                ' With no network interface up, the host is not contacted at all.
                If Not Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then Return eInternetConnectState.No_Connection
                ' A HelpPathWeb that is not an absolute URI throws here and ends in No_Connection.
                Dim sHost As String = New Uri(System.HelpPathWeb).Host
                Using oClient As New Net.Sockets.TcpClient()
                    Dim oTask = oClient.ConnectAsync(sHost, 443)
                    ' Waits at most 3 s. A connect that succeeds later does not count. A refused
                    ' connect makes Wait throw, which also leads to No_Connection.
                    If oTask.Wait(3000) AndAlso oClient.Connected Then Return eInternetConnectState.Connected
                End Using
            Catch
            End Try
            Return eInternetConnectState.No_Connection
        End Function

        ''' <summary>Result of the last check; waits up to 5 s for a running check.</summary>
        Public ReadOnly Property IsConnectedToInternet As eInternetConnectState
            Get
                Try
                    ' Without a started check there is nothing to wait for and the initial
                    ' No_Connection is returned. After 5 s the state read may still be the
                    ' previous result.
                    _InternetCheck?.Wait(5000)
                Catch
                End Try
                Return _InternetState
            End Get
        End Property

#End Region

#Region "Application GUID"

        ''' <summary>
        ''' The identifier of this installation, kept in the registry of the program; created on
        ''' first use. Empty when it can neither be read nor written.
        ''' </summary>
        Public ReadOnly Property GUID_Application As String
            Get
                Try
                    Dim sGUID As String = NetObjects.Registry.Get34uAppSetting(Version.AppTitle, "Application", "GUID_Application", "")
                    If sGUID.Trim = "" Then
                        ' Format "B" gives the braced form of 38 characters (32 hex digits, 4
                        ' hyphens, 2 braces), upper-cased.
                        sGUID = Guid.NewGuid.ToString("B").ToUpperInvariant
                        NetObjects.Registry.Save34uAppSetting(Version.AppTitle, "Application", "GUID_Application", sGUID)
                        ' Reading back confirms the save. If the registry does not keep the value,
                        ' "" is returned rather than a new identifier that would differ on every
                        ' call.
                        If NetObjects.Registry.Get34uAppSetting(Version.AppTitle, "Application", "GUID_Application", "") <> sGUID Then Return ""
                    End If
                    Return sGUID
                Catch
                    Return ""
                End Try
            End Get
        End Property

#End Region

#Region "Timers"

        Private _SessionTimer As Windows.Forms.Timer

        ''' <summary>Starts the application's own timer: it renews the session of the current user
        ''' every 5 minutes (paused while DisableTimer is set).</summary>
        Public Sub InitTimers()
            ' A second call returns here, so there is never a second timer or a second tick
            ' handler.
            If _SessionTimer IsNot Nothing Then Return
            ' 5 × 60 × 1000 = 300000 ms. Against the 15-minute session timeout, two ticks can be
            ' missed before the session counts as ended.
            _SessionTimer = New Windows.Forms.Timer With {.Interval = 5 * 60 * 1000}
            ' A Windows Forms timer ticks on the UI thread, so the renewal runs between window
            ' messages.
            AddHandler _SessionTimer.Tick, Sub()
                                               If DisableTimer OrElse Database.OLEDBConnection Is Nothing Then Return
                                               Try
                                                   ' Session_Renew logs its own database errors; this
                                                   ' catch keeps any other failure from escaping the
                                                   ' tick.
                                                   Session_Renew(False)
                                               Catch ex As Exception
                                                   AddErrorLog(ex.Message, "clsApplication", "Timer", "Session_Renew", 0, 0, "", False)
                                               End Try
                                           End Sub
            _SessionTimer.Start()
        End Sub

#End Region

#Region "Filter tables"

        ''' <summary>
        ''' Creates the temporary filter tables of this connection (observations and places), empty.
        ''' Their names are Database.FilterTable and Database.FilterTableOrte.
        ''' </summary>
        Public Sub CreateFilterTables()
            If Database.OLEDBConnection Is Nothing Then Return
            ' SQLite gets TEXT keys; other systems get VARCHAR(38), which fits a braced GUID of 38
            ' characters.
            Select Case Database.DBMS
                Case eDBMS.SQLite
                    ' TEMP tables belong to this connection. IF NOT EXISTS makes a repeated call
                    ' keep the existing tables instead of failing.
                    Database.Execute("CREATE TEMP TABLE IF NOT EXISTS " & Database.FilterTable & " (GUID_Daten TEXT PRIMARY KEY, Flag_Filter INTEGER NOT NULL DEFAULT 0)")
                    Database.Execute("CREATE TEMP TABLE IF NOT EXISTS " & Database.FilterTableOrte & " (GUID_Ort TEXT PRIMARY KEY, Flag_Filter INTEGER NOT NULL DEFAULT 0)")
                Case Else
                    Database.Execute("CREATE TEMP TABLE IF NOT EXISTS " & Database.FilterTable & " (GUID_Daten VARCHAR(38) PRIMARY KEY, Flag_Filter INTEGER NOT NULL DEFAULT 0)")
                    Database.Execute("CREATE TEMP TABLE IF NOT EXISTS " & Database.FilterTableOrte & " (GUID_Ort VARCHAR(38) PRIMARY KEY, Flag_Filter INTEGER NOT NULL DEFAULT 0)")
            End Select
            ' Existing tables are emptied here, so after every call both filter tables start
            ' empty.
            Database.Execute("DELETE FROM " & Database.FilterTable)
            Database.Execute("DELETE FROM " & Database.FilterTableOrte)
        End Sub

#End Region

#Region "Dispose"

        Private _Disposed As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Disposed Then Return
            ' The flag is set before the work, so a failing dispose is not retried by a second
            ' call.
            _Disposed = True
            ' Failures are swallowed so that disposing never throws; a timer that did not stop
            ' still leaves the connection disposal skipped.
            Try
                _SessionTimer?.Stop()
                _SessionTimer?.Dispose()
                Database.DisposeConnection()
            Catch
            End Try
        End Sub

#End Region

    End Class

End Namespace
