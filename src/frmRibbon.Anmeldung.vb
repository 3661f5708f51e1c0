' Handles the connection and sign-in phase of the ribbon main form. It connects to a database by
' path or by connection string, checks the required indexes, checks licenses by application type,
' logs a user in and then pushes the user's options to the module controls that are open. A failed
' index check, or a declined prompt, restores the previous connection. The splash helpers and
' ZeigeStartdialog keep the splash screen out of the way of modal start dialogs and remember which
' screen the dialog ended on, and HauptfensterAufStartbildschirm later centres the main window on
' that screen. The row-limit menus are built by FillMaxMenu and kept in sync by RefreshMaxCaption
' and TryGetMaxWert through each item's integer Tag.
Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.WebTile


Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.DevEx


Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraNavBar
Imports DevExpress.Utils.Animation

Imports Microsoft.Samples

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


#Region "Konstanten"

#End Region

#Region "Member"



    'Wenn die Anmeldung als Benutzer nicht funktioniert hat, wird dieser Schalter auf TRUE gestellt, damit keine Datei-Fragen mehr kommen.

    ' Ribbonmessage für Anzeige des aktuellen Datenbanknamens

#End Region


#Region "Eigenschaften"

#End Region


#Region "Methoden"

    ''' <summary>
    ''' Prüft, ob in der Datenbank alle notwendigen Indizes vorhanden sind, und erstellt sie nach Rückfrage.
    ''' Kann die Prüfung nicht erfolgreich abgeschlossen werden, wird die vorherige Verbindung wiederhergestellt.
    ''' </summary>
    ''' <param name="DataBasePath"></param>
    ''' <param name="ConnectionOld"></param>
    ''' <returns></returns>
    Private Function CheckDataBaseIndexes(DataBasePath As String, ConnectionOld As String) As Boolean

        ' Holds the schema name of the current connection with a trailing dot, or stays empty when
        ' no schema is returned. It is used as a prefix for the index check.
        Dim SchemaBeforeInDoubleQuotationMarks As String
        ' Added to the test-run abort message only when it is not blank.
        Dim SqlLog As String = ""


        ' When the parameters already report the indexes as present, the method returns True at
        ' once, with no log entry and no prompt.
        If _App.Database.Parameter.HasIndexes Then
            Return True

        Else
            _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Prüfen und ggf. erstellen von Indizes (1)", "")

            ' In a test run no question is asked and the check goes straight on. Otherwise the
            ' splash is hidden and closed and the cursor is reset first, so the question dialog is
            ' not covered or shown under a wait cursor.
            If Not _StarteTestlauf Then
                SplashSetVisible(False)
                SplashClose()
                Cursor.Current = Cursors.Default

                If Not ZeigeFrage("Notwendige Indizes fehlen", "In der angegebenen MultiBaseCS-Datenbank sind nicht alle notwendigen Indizes vorhanden." & vbCrLf &
                                  vbCrLf & "Möchten Sie diese Indizes nun erstellen?",
                                  TaskDialogIcon.Information, False) Then

                    ' Declining returns the caller to the connection given in ConnectionOld, so it
                    ' keeps a working database even though this method returns False.
                    ReconnectVorherigeVerbindung(ConnectionOld)

                    Return False
                End If
            End If


            ' Schemanamen der Verbindung ermitteln
            SchemaBeforeInDoubleQuotationMarks = clsGlobalFunctions.NZ(_App.NetObjects.Access.GetSchemaName(_App.Database.OLEDBConnection, cAppTitle, _App.Database.OLEDBTransaction), "")

            ' A schema named X becomes the prefix "X.". A blank result gets no dot, so unqualified
            ' names are used.
            If SchemaBeforeInDoubleQuotationMarks.Trim <> "" Then
                ' Schemaname mit abschließendem Punkt
                SchemaBeforeInDoubleQuotationMarks &= "."
            End If

            ' CheckIndexes returning False means the indexes are still incomplete after the check.
            If Not _App.Database.Version.CheckIndexes(False, SchemaBeforeInDoubleQuotationMarks) Then
                _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Prüfen und ggf. erstellen von Indizes (2)", "")

                ' A test run writes an abort entry to the text log in place of a dialog, because
                ' no user is there to confirm it.
                If _StarteTestlauf Then
                    _App.AddTextLog("Testlauf", "ABBRUCH: Die notwendigen Indizes konnten nicht erstellt werden." & If(SqlLog.Trim <> "", " " & SqlLog.Trim, ""), "")
                Else
                    Cursor.Current = Cursors.Default

                    ZeigeMeldung("Indizes konnten nicht erstellt werden", cMsgKeineVerbindung,
                                     TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                End If

                ' In both modes the previous connection is restored before failing, just as on the
                ' declined-prompt path.
                ReconnectVorherigeVerbindung(ConnectionOld)

                Return False

            Else
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Ensures the state parameter is never blank by writing the fixed default when it is empty. It
    ''' then copies the stored value into _App.System.Bundesland. Without an application object it
    ''' does nothing.
    ''' </summary>
    Private Sub Application_UpdateConnectionData()

        If _App Is Nothing Then Return

        If _App.Database.Parameter.GetParameter(clsEnums.eParameter.Bundesland).Trim = "" Then
            _App.Database.Parameter.SetParameter(clsEnums.eParameter.Bundesland, "20016")
        End If

        _App.System.Bundesland = _App.Database.Parameter.GetParameter(clsEnums.eParameter.Bundesland)

    End Sub


    ''' <summary>
    ''' Event Handler für das auslösen des entsprechenden Events in der Application Klasse
    ''' </summary>
    ''' <param name="DataBasePath"></param>
    ''' <param name="ErrorMsg"></param>
    ''' <param name="SetOracleToCI"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Application_ConnectDataBase(DataBasePath As String, Optional ByRef ErrorMsg As String = "", Optional SetOracleToCI As Boolean = True) As Boolean

        ' Success is judged only by whether OLEDBConnection is set after the call. Any exception
        ' is turned into a wrapped exception, so callers never get False for a thrown error.
        Try
            _App.AddApplicationLog(cRegistryName, "Application_ConnectDataBase", "Start", DataBasePath)

#Disable Warning BC42016 ' Implizite Konvertierung von "Boolean" in "ByRef ReadOnly As Boolean?".
            With _App
                ' Limits ConnectDataBase to two connection attempts.
                .Database.MaxTryConnectDataBase = 2
                ' ErrorMsg is passed ByRef, so a message set by ConnectDataBase reaches the caller
                ' even when the method returns False.
                .Database.ConnectDataBase(DataBasePath, True, False, ErrorMsg, SetOracleToCI)
                If .Database.OLEDBConnection Is Nothing Then
                    Return False
                End If
            End With
#Enable Warning BC42016 ' Implizite Konvertierung von "Boolean" in "ByRef ReadOnly As Boolean?".

            ' Options are reset only after a connection exists, because the early return above
            ' skips this step.
            ResetOptionen()

            _App.AddApplicationLog(cRegistryName, "Application_ConnectDataBase", "Ende", DataBasePath)

            Return True

        Catch ex As Exception
            ' The message is stored in ErrorMsg before the rethrow, so a caller can read it and
            ' also catch the wrapped exception, which keeps the original as InnerException.
            ErrorMsg = ex.Message

            Throw New Exception("Die Verbindung mit der MultiBaseCS Datenbank konnte nicht hergestellt werden.", ex)
        End Try

    End Function

    ''' <summary>
    ''' Event Handler für das auslösen des entsprechenden Events in der Application Klasse
    ''' </summary>
    ''' <param name="ConnectionString"></param>
    ''' <param name="ErrorMsg"></param>
    ''' <param name="SetOracleToCI"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Application_ConnectDataBase_ConnectionString(ConnectionString As String, Optional ByRef ErrorMsg As String = "", Optional SetOracleToCI As Boolean = True) As Boolean

        Try
            ' The log receives the connection string with its password values masked, or an empty
            ' string if it cannot be parsed.
            _App.AddApplicationLog(cRegistryName, "Application_ConnectDataBase_ConnectionString", "Start", ConnectionStringOhnePasswort(ConnectionString))

            With _App
                .Database.MaxTryConnectDataBase = 2
                ' Note the argument order: ErrorMsg comes second here, unlike ConnectDataBase,
                ' where it comes after the two flags.
                .Database.ConnectDataBaseConnectionString(ConnectionString, ErrorMsg, False, True, SetOracleToCI)
                If .Database.OLEDBConnection Is Nothing Then
                    Return False
                End If
            End With

            ResetOptionen()

            _App.AddApplicationLog(cRegistryName, "Application_ConnectDataBase_ConnectionString", "Ende", ConnectionStringOhnePasswort(ConnectionString))

            Return True

        Catch ex As Exception
            ErrorMsg = ex.Message

            Throw New Exception("Die Verbindung mit der MultiBaseCS Datenbank konnte nicht hergestellt werden.", ex)
        End Try

    End Function

    ''' <summary>
    ''' Liefert den ConnectionString ohne Kennwort für das Protokoll
    ''' </summary>
    Private Shared Function ConnectionStringOhnePasswort(ConnectionString As String) As String

        ' Parses the string with the general DbConnectionStringBuilder and overwrites the values
        ' of the Password and Pwd keys with asterisks. For example, "Data Source=x;Password=abc"
        ' is logged with "*****" in place of abc.
        Try
            Dim oBuilder As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            For Each strKey As String In New String() {"Password", "Pwd"}
                If oBuilder.ContainsKey(strKey) Then oBuilder(strKey) = "*****"
            Next
            Return oBuilder.ConnectionString
        Catch ex As Exception
            ' A string that cannot be parsed yields an empty string, so logging never throws and
            ' the raw text, which may hold a password, is never logged.
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Prüfen, ob ein User angemeldet ist. Wenn keiner angemeldet ist einloggen lassen
    ''' </summary>
    ''' <returns></returns>
    Private Function CheckUserLogin(TryWindowsLogin As Boolean) As Boolean

        ' IsValid = True means no interactive login is needed. Each check below runs only while
        ' IsValid is still False, so the first match decides.
        Dim IsValid As Boolean = False
        Dim bLoginOK As Boolean = False

        ' Enterprise and Terminal versions skip the login here.
        Select Case _App.Version.AppType
            Case eAppType.Enterprise, eAppType.Terminal
                ' Beide haben eigene Logins!
                IsValid = True
            Case Else
                ' Geht weiter 
        End Select

        If Not IsValid Then
            ' SQL Server and both Oracle variants skip the login here.
            Select Case _App.Database.DBMS
                Case eDBMS.SqlangSqlServer, eDBMS.SqlangOracle, eDBMS.SqlangOracleManaged
                    IsValid = True
                Case Else
                    ' Geht weiter!
            End Select
        End If

        If Not IsValid Then
            ' Login is switched off in the user-management options.
            If Optionen.UserManagementSettings.UseLogin = False Then
                ' Es wird keine Anmeldung benötigt.
                IsValid = True
            End If
        End If

        If Not IsValid Then
            ' The presence of either of these two tables also skips the login.
            If _App.NetObjects.Access.ExistTable(_App.Database.OLEDBConnection, "MultiBaseCS_Home", Nothing, False) Then
                ' Es wird keine Anmeldung benötigt, alter Login musste immer passieren!
                IsValid = True
            End If
        End If

        If Not IsValid Then
            If _App.NetObjects.Access.ExistTable(_App.Database.OLEDBConnection, "MultiBaseCS_BirdBaseBeringer", Nothing, False) Then
                ' Es wird keine Anmeldung benötigt, alter Login musste immer passieren!
                IsValid = True
            End If
        End If

        ' This runs on every path before any login, so the start page (no data module) is shown while
        ' the user may change.
        Select_Modul(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Browser, Nothing, "")


        ' A login is required: first Windows credentials if the caller allows it, then the login
        ' dialog.
        If Not IsValid Then

            Dim oWUM As New clsWindowsUserManagement

            If TryWindowsLogin Then
                ' Versuche Login anhand der Windowszugangsdaten
                With _App.User

                    ' Tries the current Windows account name with an empty password and 0 as the
                    ' third argument.
                    If .LoginWindowsUser(oWUM.GetCurrentUserName, "", 0) Then
                        ' Options are applied right after a Windows login and again further down,
                        ' on the shared path.
                        SetOptionenToApplication(False)
                        bLoginOK = True
                    End If

                End With
            End If

            ' In a test run no dialog can be shown, so a failed or skipped Windows login ends the
            ' method with False before anything is logged.
            If Not bLoginOK Then
                If _StarteTestlauf Then
                    ' Kein automatischer Login => Testlauf ist nicht möglich
                    _App.AddTextLog("Testlauf", "ABBRUCH: Die Datenbank verlangt eine Anmeldung, und die Windows-Anmeldung hat nicht gegriffen.", "")
                    Return False
                Else
                    ' Die Prüfung ist aktiv, dann prüfen/anmelden
                    Using dlg As New NORNERIO.MultiBaseCS.Forms.DevEx.frmLogin
                        dlg.Application = _App
                        ' Cancelling the dialog returns False before the login log, the session
                        ' renewal and the filter tables.
                        If ZeigeStartdialog(dlg) <> DialogResult.OK Then
                            Return False
                        End If
                        ' Brings the splash back, because ZeigeStartdialog always hides it.
                        SplashSetVisible(True)
                    End Using
                End If
            End If
        Else
            ' Grundeinstellungen laden (Plus Laden der Filter)
            _App.User.LoadAdmin()
        End If

        ' From here on every successful branch shares the same steps, starting with a login log
        ' entry for User.GUID_User.
        _App.AddUserLoginLog(_App.User.GUID_User, clsApplication.eUserLoginAction.Login)

        ' Renews the session once the user has been settled.
        _App.Session_Renew(False)

        SetOptionenToApplication(False)

        ' Row limits depend on User.MaxListe, so they are set only after the user is known.
        SetMaxCombos()

        'Hier Temptabelle anlegen
        _App.CreateFilterTables()

        ' Prüfen, ob der User sein pWD ändern soll
        If _App.User.ChangePWD AndAlso Not _StarteTestlauf Then
            ' The password-change dialog is skipped in test runs, which cannot answer it.
            ChangeUserPassword()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Initialisieren der Lizenz
    ''' </summary>
    ''' <returns></returns>
    Private Function InitLicense() As Boolean

        Dim ErrorMsg As String = ""
        Dim License As clsUserLicense.udtLicenseData

        ' Only Server and Enterprise/Terminal have checks. Every other application type returns
        ' True.
        Select Case _App.Version.AppType

            Case eAppType.Server

                ' Resetting the session id to 0 means the database license check below runs on
                ' every call.
                _App.System.ID_Session = 0

                ' Nur auf dem Server laufen folgende Tests -----
                If _App.System.ID_Session = 0 Then
                    ' Keine Session, also auch keine Lizenz => Prüfen ob eine Lizenz für den Server vergeben wurde
                    If Not _App.ServerCheckLicenseDataBase(ErrorMsg) Then
                        ' Messages appear only when ErrorMsg is not empty. A test run logs them
                        ' instead of showing them.
                        If _StarteTestlauf Then
                            If ErrorMsg <> "" Then
                                _App.AddTextLog("Testlauf", "Lizenzprüfung (Lizenzdatenbank): " & ErrorMsg, "")
                            End If
                        Else
                            If ErrorMsg <> "" Then
                                SplashSetVisible(False)
                                ZeigeMeldung("Lizenzprüfung nicht erfolgreich", ErrorMsg,
                                     TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                            End If
                        End If

                    End If
                End If

                ' The account check runs only if the session id is still 0 after the database
                ' check.
                If _App.System.ID_Session = 0 Then
                    ' Immer noch keine Session, also auch keine Lizenz => Das Konto prüfen ob eine Lizenz zugeteilt wurde
                    If Not _App.ServerCheckLicenseUserAccount(ErrorMsg) Then
                        If _StarteTestlauf Then
                            If ErrorMsg <> "" Then
                                _App.AddTextLog("Testlauf", "Lizenzprüfung (Benutzerkonto): " & ErrorMsg, "")
                            End If
                        Else
                            If ErrorMsg <> "" Then
                                SplashSetVisible(False)
                                ZeigeMeldung("Lizenzprüfung des Benutzerkontos nicht erfolgreich", ErrorMsg,
                                             TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                            End If
                        End If
                    End If
                End If

                ' Als Ergebnis bleibt die Sessionid die bis dahin gültige!
                If _App.System.ID_Session = 0 Then
                    If _StarteTestlauf Then
                        _App.AddTextLog("Testlauf", "ABBRUCH: Die Lizenzprüfung war nicht erfolgreich, der Testlauf startet nicht.", "")
                    End If
                    ' Wir können die Anwendung sofort beenden, es geht nicht weiter!
                    _NoQueryEndApplication = True
                    Return False
                End If

                ' Shows the splash again, because a warning above may have hidden it.
                SplashSetVisible(True)
                ' Ende der Serverabfragen -----

            Case eAppType.Enterprise, eAppType.Terminal
                ' In dieser Version wird pro User lizenziert, die Lizenz ist dem User zugeordnet

                ' In der Terminal-Version ist automatischer Login gestattet, da bei Terminal der User ausgetauscht werden kann!
                _App.UserRights.AllowOtherSQLConnection = True
                ' Set before the license lookup below.
                _App.License_Account.IsQueryLogin = False

                Dim HasLicense As Boolean = False

                ' Suchen nach einer Lizenz
                Try
                    ' An exception here is logged and treated as "no license", which leads to the
                    ' license assistant.
                    License = _App.License_Account.HasLicense("", "")
                    HasLicense = License.Status = clsUserLicense.eLicenseStatus.Valid
                Catch ex As Exception
                    _App.AddErrorLog(ex.Message, cErrorSource, cErrorModul, "InitLicense", 0, 0, "", False)
                End Try

                If Not HasLicense Then
                    ' Keine gültige Lizenz gefunden

                    Try
                        ' The True argument makes ZeigeStartdialog close the splash for good after
                        ' the assistant.
                        Using dlg As New NORNERIO.MultiBaseCS.Assistents.DevEx.frmAssiLicense(_App)
                            If ZeigeStartdialog(dlg, True) <> DialogResult.OK Then

                                ' Wir können die Anwendung sofort beenden, es geht nicht weiter!
                                _NoQueryEndApplication = True
                                Return False
                            End If
                        End Using
                    Catch ex As Exception
                        ' A failure while showing the assistant is reported and ends the start.
                        ShowErrorMessage(ex, "")
                        ' Wir können die Anwendung sofort beenden, es geht nicht weiter!
                        _NoQueryEndApplication = True
                        Return False
                    End Try

                    Try
                        ' Looks for the license again after the assistant. Unlike the first
                        ' lookup, an exception here is shown to the user and ends the start.
                        License = _App.License_Account.HasLicense("", "")
                    Catch ex As Exception
                        _App.AddErrorLog(ex.Message, cErrorSource, cErrorModul, "InitLicense", 0, 0, "", False)
                        ZeigeMeldung("Die Lizenz konnte nicht geprüft werden", ex.Message, TaskDialogIcon.Error, TaskDialogCommonButtons.Ok)
                        ' Wir können die Anwendung sofort beenden, es geht nicht weiter!
                        _NoQueryEndApplication = True
                        Return False
                    End Try

                    ' Only Valid lets the start continue. Any other status fails.
                    If License.Status = clsUserLicense.eLicenseStatus.Valid Then
                        ' Alles bestens es ist nun wieder eine Lizenz vorhanden!
                    Else
                        ' Wir können die Anwendung sofort beenden, es geht nicht weiter!
                        _NoQueryEndApplication = True
                        Return False
                    End If

                End If

                _App.Version.LicenseInfo = "MultiBaseCS Benutzerkonto: " & _App.License_Account.Username
                ' Ableiten von der Lizenz auf den Account
                _App.AuthServer_UserName = _App.License_Account.Username
                _App.AuthServer_AccessToken = _App.License_Account.AccessToken
                _App.AuthServer_RefreshToken = _App.License_Account.RefreshToken
                ' Sets the expiry two minutes ahead, stored as ticks. For example, a start at
                ' 10:00:00 gives the ticks of 10:02:00.
                _App.AuthServer_AccessTokenExpires = DateAdd(DateInterval.Minute, 2, Now()).Ticks

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Wenn über die Optionen Einstellungen geändert wurden, übernehmen
    ''' Anzeigedesign, Arten, Sessions und Karten können sich geändert haben, auch Namen von Arten und Spalten!
    ''' </summary>
    Private Sub SetOptionenToApplication(bShowWaitBar As Boolean)

        ' The wait bar is optional. CheckUserLogin calls this with False.
        If bShowWaitBar Then ShowWaitBar("Einstellungen werden übernommen. Bitte warten...")

        ' Vorab-Design setzen
        SetRibbonStyle(ErscheinungsbildAusOptionen, True)

        ' ctlEingabe
        If _Eingabe IsNot Nothing Then
            ' The input control refreshes its combos, species list, map and design before its
            ' data, so the data is shown with the new settings.
            With _Eingabe
                ' Das Menü "Kopiervorlagen" muss immer gefüllt sein, auch wenn die Eingabe noch nicht aktiviert ist!
                .ReLoadCombos()
                ' Die Listbox der Stammdatenarten muss immer aktuell gegafaltet sein!
                .RefreshCombo_Arten()
                .RefreshMap()
                .RefreshDesign()
                ' A new observation takes the user's defaults through RefreshDataFundpunkt(0, 0).
                ' An existing one reloads with RefreshData(False).
                If .Beobachtung_IsNew Then
                    ' Bei einer neuen Beobachtung übernehme die Einstellungen des Benutzers
                    .RefreshDataFundpunkt(0, 0)
                Else
                    .RefreshData(False)
                End If
            End With
        End If

        ' ctlGruppe
        If _Gruppe IsNot Nothing Then
            ' Design is refreshed before data, in the same order as the input control.
            _Gruppe.RefreshDesign()
            _Gruppe.RefreshData(False)
        End If

        ' ctlBatBase
        If _BatBase IsNot Nothing Then
            _BatBase.RefreshForm(False)
        End If

        ' ctlKarte
        If _Karte IsNot Nothing Then
            ' Sets the map control's layer limit to 20.
            _Karte.MaxLayers = 20
            Dim correctImport As Boolean = False
        End If

        ' ctlListe
        If _Liste IsNot Nothing Then
            ' Reloads the list with the arguments False, 5, False.
            _Liste.RefreshList(False, 5, False)
        End If

        ' The global map object is disposed and cleared. Any later use has to create a new one.
        If _MapGlobal IsNot Nothing Then
            _MapGlobal.Dispose()
            _MapGlobal = Nothing
        End If

        ' ctlZusatzmodule
        If _Zusatzmodule IsNot Nothing Then
            ' Refreshes which additional modules are enabled.
            _Zusatzmodule.RefreshEnabled()
        End If

        ' Closes the wait bar only when it was opened above.
        If bShowWaitBar Then CloseWaitBar()

    End Sub

    ''' <summary>
    ''' Zeilengrenzen in Listen und Kombos überarbeiten.
    ''' </summary>
    Private Sub SetMaxCombos()

        ' All three limits are reset to 100 before the ribbon check, so they are 100 even when
        ' there is no ribbon.
        _Max_Count_Liste = 100
        _Max_Count_Orte = 100
        _Max_Count_Stammdaten = 100

        If _MainRibbon Is Nothing Then Return

        ' A user limit of 0 means unlimited and is mapped to 1000000. For example, 0 gives all
        ' eight steps plus an "all" item, while 5000 gives 100, 1000, 2000 and 5000 with no "all"
        ' item.
        Dim UserMaxListe As Integer = If(_App.User.MaxListe = 0, 1000000, _App.User.MaxListe)
        Dim AllowBisServerAuth As Boolean = False
        FillMaxMenu(_MainRibbon.Liste_MaxListDropButton, _Max_Count_Liste,
                    UserMaxListe, If(UserMaxListe = 1000000, "Alle Beobachtungen", ""),
                    "Weshalb kann ich nicht mehr Beobachtungen anzeigen?",
                    AddressOf MaxListe_Clicked)
        ' Places and areas use the same per-user upper bound as the observation list.
        FillMaxMenu(_MainRibbon.OrteUndGebiete_MaxOrteDropButton, _Max_Count_Orte,
                    UserMaxListe, If(UserMaxListe = 1000000, "Alle Orte", ""),
                    "Weshalb kann ich nicht mehr Orte anzeigen?",
                    AddressOf MaxOrte_Clicked)
        ' Master data always offers every step plus an "all" item, with no help entry.
        FillMaxMenu(_MainRibbon.Stammdaten_MaxListDropButton, _Max_Count_Stammdaten,
                    1000000, "Alle Einträge", "",
                    AddressOf MaxStammdaten_Clicked)

    End Sub

    ''' <summary>
    ''' Rebuilds a drop menu in this order: an optional "all" item with value 0, the fixed steps up
    ''' to the upper bound, and an optional help item with value -1. The caption is then synced.
    ''' TryGetMaxWert treats the negative value as the help entry.
    ''' </summary>
    Private Sub FillMaxMenu(ByRef DropButton As DevExpress.XtraBars.BarSubItem, AktuellerWert As Integer, Obergrenze As Integer, AlleText As String,
                            HilfeText As String, ClickHandler As DevExpress.XtraBars.ItemClickEventHandler)

        If DropButton Is Nothing Then Return

        _Ribbon.ClearDropMenuItems(DropButton)

        ' The "all" item is marked as current when the current value is 0.
        If AlleText.Trim <> "" Then _Ribbon.AddDropButtonItem(DropButton, AlleText, Nothing, 0, AktuellerWert = 0, ClickHandler, False)
        For Each intZahl As Integer In New Integer() {100, 1000, 2000, 5000, 10000, 25000, 50000, 100000}
            ' Steps equal to the upper bound are included. For example, a bound of 2000 keeps 100,
            ' 1000 and 2000. The labels use the current culture's group separator.
            If Not (Obergrenze < intZahl) Then _Ribbon.AddDropButtonItem(DropButton, intZahl.ToString("#,##0"), Nothing, intZahl, AktuellerWert = intZahl, ClickHandler, False)
        Next

        If HilfeText.Trim <> "" Then _Ribbon.AddDropButtonItem(DropButton, HilfeText, Nothing, -1, False, ClickHandler, False)

        RefreshMaxCaption(DropButton, AktuellerWert)

    End Sub

    ''' <summary>
    ''' Starts from the formatted number and presses down only the button whose integer Tag equals
    ''' the current value. A match replaces the caption text with that button's caption, so 0 shows
    ''' the "all" text rather than "0".
    ''' </summary>
    Private Sub RefreshMaxCaption(ByRef DropButton As DevExpress.XtraBars.BarSubItem, AktuellerWert As Integer)

        If DropButton Is Nothing Then Return

        Dim tmpCaption As String = AktuellerWert.ToString("#,##0")
        For Each Item As DevExpress.XtraBars.BarItemLink In DropButton.ItemLinks
            Dim oButton As DevExpress.XtraBars.BarButtonItem = TryCast(Item.Item, DevExpress.XtraBars.BarButtonItem)
            ' Items without a Tag, or that are not buttons, are skipped and their Down state is
            ' left as it is.
            If oButton Is Nothing OrElse oButton.Tag Is Nothing Then Continue For
            Dim blnAktuellerWert As Boolean = CType(oButton.Tag, Integer) = AktuellerWert
            oButton.Down = blnAktuellerWert
            If blnAktuellerWert Then tmpCaption = oButton.Caption
        Next

        DropButton.Caption = "Zeilenbegrenzung" & ControlChars.NewLine & tmpCaption

    End Sub

    ''' <summary>
    ''' NeuerWert is set to the current value first, so callers can use it whatever the result.
    ''' Returns True only for a different, non-negative value. With a current value of 100: clicking
    ''' 1000 gives True and 1000, clicking 100 gives False, and the help item (-1) opens the help
    ''' and gives False.
    ''' </summary>
    Private Function TryGetMaxWert(e As DevExpress.XtraBars.ItemClickEventArgs, AktuellerWert As Integer, ByRef NeuerWert As Integer) As Boolean

        NeuerWert = AktuellerWert
        If e?.Item Is Nothing OrElse e.Item.Tag Is Nothing Then Return False

        Dim intMax As Integer = CType(e.Item.Tag, Integer)
        If intMax < 0 Then
            ' Hilfestellung aufrufen!
            _App.System.ShowHelp(eHelpContext.Zeilenbegrenzung, "")
            Return False
        End If
        If intMax = AktuellerWert Then Return False

        NeuerWert = intMax

        Return True

    End Function

    ''' <summary>
    ''' Only the reference-maintenance control, if it exists, has its options reset.
    ''' </summary>
    Private Sub ResetOptionen()

        If _Referenzpflege IsNot Nothing Then
            _Referenzpflege.ResetOptionen()
        End If

    End Sub

    ''' <summary>
    ''' Refresh repaints the splash at once, so it shows up even while startup work blocks the UI.
    ''' </summary>
    Public Sub SplashSetVisible(IsVisible As Boolean)

        If frmSplash IsNot Nothing Then
            frmSplash.Visible = IsVisible
            If IsVisible Then
                frmSplash.Refresh()
            End If
        End If

    End Sub

    Public Sub SplashClose()

        If frmSplash IsNot Nothing Then
            ' The image is taken before Close and disposed afterwards. Clearing frmSplash makes
            ' later splash calls do nothing.
            Dim img As Image = frmSplash.Image
            frmSplash.Close()
            frmSplash = Nothing
            If img IsNot Nothing Then
                img.Dispose()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Post-MainForm aufrufen, der nach der Anmeldemaske geladen werden soll 
    ''' </summary>
    ''' <param name="oDialog">Zu ladendes Form</param>
    Private Function ZeigeStartdialog(oDialog As Form, Optional SplashSchliessen As Boolean = False) As DialogResult

        ' Hides a visible splash as soon as the dialog appears, so the splash cannot cover it. The
        ' handler is kept in a variable so it can be removed again.
        Dim StartdialogShownEventMethode As EventHandler =
            Sub(sender As Object, e As EventArgs)
                If frmSplash IsNot Nothing AndAlso frmSplash.Visible Then
                    SplashSetVisible(False)
                End If
            End Sub

        AddHandler oDialog.Shown, StartdialogShownEventMethode

        ' Centres the dialog in the working area of the splash's screen. For example, a 1920x1040
        ' area at 0,0 and a 400x300 dialog give the location 760, 370 by integer division.
        If frmSplash IsNot Nothing AndAlso frmSplash.Visible Then
            Dim arbeitsbereich As Rectangle = System.Windows.Forms.Screen.FromControl(frmSplash).WorkingArea
            oDialog.StartPosition = FormStartPosition.Manual
            oDialog.Location = New Point(arbeitsbereich.Left + (arbeitsbereich.Width - oDialog.Width) \ 2,
                             arbeitsbereich.Top + (arbeitsbereich.Height - oDialog.Height) \ 2)
        End If

        Try
            Return oDialog.ShowDialog(Me)
        Finally
            ' Runs after the dialog closes, however it closes. It removes the handler, stores the
            ' screen holding the dialog's last bounds (so a move by the user counts), hides the
            ' splash and closes it only when asked.
            RemoveHandler oDialog.Shown, StartdialogShownEventMethode
            _StartBildschirm = System.Windows.Forms.Screen.FromRectangle(oDialog.Bounds)
            SplashSetVisible(False)
            If SplashSchliessen Then
                SplashClose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Centres the main window on the screen the start dialog ended on. If there is none it uses
    ''' the splash's screen, and failing that the screen under the cursor.
    ''' </summary>
    Private Sub HauptfensterAufStartbildschirm()

        Try
            Dim oScreen As System.Windows.Forms.Screen = _StartBildschirm
            If oScreen Is Nothing AndAlso frmSplash IsNot Nothing Then
                oScreen = System.Windows.Forms.Screen.FromControl(frmSplash)
            End If
            If oScreen Is Nothing Then
                oScreen = System.Windows.Forms.Screen.FromPoint(Cursor.Position)
            End If

            Dim arbeitsbereich As Rectangle = oScreen.WorkingArea
            ' Width and height are clamped to the working area, so a window larger than the screen
            ' never starts off-screen.
            Dim breite As Integer = Math.Min(Width, arbeitsbereich.Width)
            Dim hoehe As Integer = Math.Min(Height, arbeitsbereich.Height)
            Dim ziel As New Rectangle(
            arbeitsbereich.Left + (arbeitsbereich.Width - breite) \ 2,
            arbeitsbereich.Top + (arbeitsbereich.Height - hoehe) \ 2,
            breite,
            hoehe)

            ' Switches to Normal for a moment so Bounds sets the restored rectangle, then puts
            ' back the old state. A maximized window therefore stays maximized but on the target
            ' screen. Any exception is ignored.
            Dim oldState As FormWindowState = WindowState
            StartPosition = FormStartPosition.Manual
            WindowState = FormWindowState.Normal
            Bounds = ziel
            WindowState = oldState
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Stores the centre point of the current screen's full bounds as "x;y" in invariant culture.
    ''' For example, bounds of 1920,0,1920,1080 give "2880;540".
    ''' </summary>
    Private Sub StartbildschirmSpeichern()

        Try
            Dim bounds As Rectangle = System.Windows.Forms.Screen.FromControl(Me).Bounds
            Dim strInhalt As String = (bounds.Left + bounds.Width \ 2).ToString(System.Globalization.CultureInfo.InvariantCulture) & ";" &
                                      (bounds.Top + bounds.Height \ 2).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim oRegistry As clsRegistry = New clsRegistry
            oRegistry.Save34uAppSetting(cAppTitle, "Fenster", "Startbildschirm", strInhalt)
        Catch ex As Exception

        End Try

    End Sub

    ' Datenbank-Infos an die Ribbon-Gruppe senden. Das Ribbon verwaltet nur die Textanzeige, aber sonst keine Verarbeitung
    Private Sub ShowRibbonMessage()

        ' The arguments are kept in a field so that CloseRibbonMessage can close this same message
        ' later.
        _RibbonMessageArgsDatabase = New RibbonMessageArgs With {
            .Caption = "Datenbankverbindung",
            .Text = _App.Database.DataBaseNameWithInstance,
            .Icon = MessageBoxIcon.Information,
            .Buttons = New DialogResult() {DialogResult.OK}
        }
        RibbonControl.ShowMessage(_RibbonMessageArgsDatabase)

    End Sub

    Private Sub CloseRibbonMessage()

        ' Closes the message only if one was shown before.
        If _RibbonMessageArgsDatabase IsNot Nothing Then
            RibbonControl.CloseMessage(_RibbonMessageArgsDatabase, DialogResult.OK)
        End If

    End Sub


    ''' <summary>
    ''' Creates one transition for PanelModule, with five animation elements and all indicator
    ''' captions and descriptions empty or hidden.
    ''' </summary>
    Private Sub InitTransitionManager()
        Me.transitionManager = New DevExpress.Utils.Animation.TransitionManager(Me.components)
        Me.transition2 = New DevExpress.Utils.Animation.Transition()
        Me.transition2.Control = Me.PanelModule
        Me.transition2.LineWaitingIndicatorProperties.AnimationElementCount = 5
        Me.transition2.LineWaitingIndicatorProperties.Caption = ""
        Me.transition2.LineWaitingIndicatorProperties.Description = ""
        Me.transition2.RingWaitingIndicatorProperties.AnimationElementCount = 5
        Me.transition2.RingWaitingIndicatorProperties.Caption = ""
        Me.transition2.RingWaitingIndicatorProperties.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.transition2.RingWaitingIndicatorProperties.Description = ""
        Me.transition2.WaitingIndicatorProperties.Caption = ""
        Me.transition2.WaitingIndicatorProperties.Description = ""
        Me.transition2.WaitingIndicatorProperties.ShowCaption = False
        Me.transition2.WaitingIndicatorProperties.ShowDescription = False
        Me.transitionManager.Transitions.Add(Me.transition2)
        ' The indexer looks up the transition just added by its control and sets the ring
        ' indicator's alignment again.
        Me.transitionManager.Transitions(Me.PanelModule).RingWaitingIndicatorProperties.ContentAlignment =
            System.Drawing.ContentAlignment.MiddleCenter
    End Sub

#End Region

End Class
