' Holds the state of the main ribbon window, which is a DevExpress ribbon form built partly by the
' Windows Forms designer. It declares designer controls and private fields for the ribbon instance
' and its style, maximum counts, search field layout and search state, test run settings, progress
' reporting and the window transition animation. Constants fix the edition, application type,
' error source, registry key, import file filter and user messages. A Win32 import allows window
' redrawing to be suspended. The Dispose override releases the designer's component container
' before the base form is disposed.
Imports System.Security.Policy
Imports System.Threading
Imports System.Windows.Forms
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.Ribbon.ViewInfo
Imports DevExpress.XtraBars.Styles
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraNavBar
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Win32
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Forms.BatBase.DevEx
Imports NORNERIO.MultiBaseCS.Forms.BirdBase.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls through Handles clauses, and assigning a
    ''' new control to one of these fields moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents lblAppMenuRecentHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents appMenuMain As DevExpress.XtraBars.Ribbon.ApplicationMenu
    Friend WithEvents PanelModuleCard As DevExpress.XtraEditors.RoundedSkinPanel
    Friend WithEvents PanelModule As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelNavBar As DevExpress.XtraEditors.RoundedSkinPanel

#Region "Ribbon-Instanz"

    ''' <summary>
    ''' Holds no ribbon until one is assigned, while the style enum starts at its zero value until
    ''' then.
    ''' </summary>
    Private _Ribbon As clsRibbon
    Private _RibbonStyle As clsRibbon.eStyles
#End Region

#Region "Globale Variablen"

    Private _Res As clsRessourcen
    ''' <summary>
    ''' Declared without New, so this dictionary is Nothing until one is assigned, unlike the status
    ''' image dictionary below, which exists from construction.
    ''' </summary>
    Private _Controls As Dictionary(Of String, Control)
#End Region

    Private _WarteBeschreibung As String
    Private _EditOrt As frmEditOrt

    Private _Max_Count_Liste As Integer
    Private _Max_Count_Orte As Integer
    Private _Max_Count_Stammdaten As Integer
    Private _KategorieArtensucheReferenzPflege As eKategorie
    Private _ChartSerie As Integer
    Private _RefreshFundpunkte As Boolean

    Private _DrawOnlyMarkierte As Boolean
    Private _UserMaps As String

    ''' <summary>
    ''' Two fixed marker strings: one is the display text for "no selection", and the other is a
    ''' reset marker for user maps.
    ''' </summary>
    Private Const cKeineAuswahl As String = "- Keine Auswahl -"
    Private Const cUserMapReset As String = "#UserMapReset#"

    Private _BackCommand As String = ""
    Private _BackButton As GroupBoxButton
    Private _CloseButton As GroupBoxButton
    Private _OrtsfehlerButton As GroupBoxButton

    Private _SuchfeldPlatzhalter As GroupBoxButton
    Private _SuchfeldPlatzhalterBild As Bitmap
    Private _SuchfeldBereich As Rectangle
    Private _SuchfeldHoeheBemessen As Integer
    Private _SuchfeldAusrichtenAngefordert As Boolean
    Private _ModulRueckfall As Boolean
    Private _SuchfeldModul As ShortcutBar.eModule
    Private _SucheLaeuft As Boolean
    Private _SuchfeldTreffertext As String
    ''' <summary>
    ''' The delay before the search field is cleared, in milliseconds: 1500 ms is one and a half
    ''' seconds.
    ''' </summary>
    Private Const cSuchfeldLeerenMs As Integer = 1500
    Private Const cSuchfeldMuster As String = "{DDDDDDDD-DDDD-DDDD-DDDD-DDDDDDDDDDDD}"
    Private _ConnectionDataBase As String = ""
    Private _StartBildschirm As System.Windows.Forms.Screen  'Bildschirm, auf dem das Programm gestartet wird
    Private _NoQueryEndApplication As Boolean  'Wird verwendet, um die Nachfrage beim Schließen des Programms zu unterdrücken
    Private _DisableRefreshStatusbar As Boolean  'Wird verwendet, um das Aktuallisieren der Statusleiste zu verhindern
    Private _NoIsBusyInfo As Boolean  'Wird verwendet, um keine Busy-Info für die Haupt-Statusleiste zu übernehmen

    Private _HelpContext As eHelpContext

#Region "Testläufe"

    Private _StarteTestlauf As Boolean
    Private _ImporttestDatei As String = ""
    Private _ImporttestMinuten As Integer
    Private _ImporttestOhneFortschritt As Boolean
    Private _ImporttestZiel As String = ""
    Private _ImporttestGeaendert As Boolean
    Private _ImporttestOhneBulk As Boolean

    Private _ChecktestDatei As String = ""
    Private _ExporttestDatei As String = ""
    Private _BatchtestDatei As String = ""
    Private _BirdbasetestDatei As String = ""
    Private _BirdbasetestModus As String
    Private _BirdbasetestName As String
    Private _ExporttestTyp As String
    Private _OrtetestSzenario As String = ""
    Private _OrtetestAnzahl As Integer
    Private _OrtetestSchreiben As Boolean
    Private _OrtetestHerkunft As Boolean

#End Region

    Private _NewProgress As Boolean
    Private _RibbonMessageArgsDatabase As RibbonMessageArgs

#Region "Unterformulare"
    Private _FilterHinweisOffen As Boolean

#End Region

#Region "Fortschrittsanzeige"
    Private _ProgressBar As NORNERIO.Standard.BaseClasses.IProgressTask
    Private _ProgressSink As clsProgressSinkRibbon
#End Region

#Region "Deklaration Fensteranimation"
    Private transitionManager As DevExpress.Utils.Animation.TransitionManager
    Private transition2 As DevExpress.Utils.Animation.Transition
    Private pictureEdit As PictureEdit
#End Region

#Region "Konstantendeklarationen"

    ''' <summary>
    ''' These constants are fixed at compile time, so any branch on the edition, the application
    ''' type or the nightly build flag always takes the same path in one build.
    ''' </summary>
    Private Const cAppEdition As eAppEdition = eAppEdition.MultiBaseCSProX64
    Private Const cAppType As clsEnums.eAppType = clsEnums.eAppType.MultiBaseCS
    Private Const cHelpPathWeb As String = "https://hilfe.example/professional/"
    Private Const cAppTitle As String = "MultiBaseCS"
    Private Const cIsNightyBuild As Boolean = True

    Private Const cRegistryName As String = "MultiBaseCS.frmMain"
    Private Const cTeamViewer As String = "TeamViewerQS.exe"
    Private Const cErrorSource As String = "MultiBaseCS.Application"
    Private Const cErrorModul As String = "frmMain"

    ''' <summary>
    ''' Uses the file dialog filter format of a description, a pipe, and then patterns separated by
    ''' semicolons, so this single pair makes one dialog entry that matches all five database
    ''' extensions.
    ''' </summary>
    Private Const cImportFilterMBCS As String = "MultiBaseCS Datenbanken (*.mbs;*.udl;*.xml;*.mbce;*.mbcex)|*.mbs;*.udl;*.xml;*.mbce;*.mbcex"

    'Zusatztext behandlung für Version vorbeugen
    Private Const cWindowsExtraTextVersion As String = ""


    Private Const cMsgProgressHinweis As String = "Bitte beenden Sie erst den laufenden Prozess."
    Private Const cMsgNoDataForExport As String = "Es sind keine Daten für den Export vorhanden."
    Private Const cMsgNoDataForFilter As String = "Es sind keine Daten für die Filterung vorhanden."
    Private Const cMsgExportErfolgreich As String = "Der Export wurde erfolgreich abgeschlossen."
    Private Const cMsgKeineVerbindung As String = "Es konnte keine Verbindung mit der angegebenen MultiBaseCS-Datenbank hergestellt werden."

    Private Const cSetOracleToCI As Boolean = False

    Private Const cCommandTimeOutVorgabe As Integer = 300

#End Region

    ''' <summary>
    ''' ReadOnly with New, so the image cache exists from construction and the field can never be
    ''' replaced, although entries can still be added or removed.
    ''' </summary>
    Private ReadOnly _StatusBilder As New Dictionary(Of eIcons16, Image)
    ''' <summary>
    ''' Nullable so that "no crest set yet" (HasValue False) is different from the enum's zero
    ''' value.
    ''' </summary>
    Private _WappenGesetzt As eIcons32?
    ''' <summary>
    ''' Stays Nothing until update preparation starts, and awaiting it gives the prepared update
    ''' object.
    ''' </summary>
    Private _UpdateVorbereitung As Task(Of clsUpdate)
    Private _WaitBarOverlay As DevExpress.XtraSplashScreen.IOverlaySplashScreenHandle
    Private _WaitBarText As DevExpress.XtraSplashScreen.OverlayTextPainter
    Private _ReferenzComboUpdating As Boolean

    ''' <summary>
    ''' Passing a window handle stops Windows from redrawing that window, and passing IntPtr.Zero
    ''' lifts the lock. Only one window in the system can be locked at a time.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="LockWindowUpdate")>
    Private Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' disposing is True when called through Dispose and False from the finalizer. The component
    ''' container is released only in the first case, and only if the designer created one.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so that the base form is still disposed if releasing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
