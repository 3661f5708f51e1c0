Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses
Imports Microsoft.Data.SqlClient
Imports System.Console
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.BaseClasses.General
Imports NORNERIO.Standard.GIS.Core
Imports System.Text.Json.Nodes

''' <summary>
''' Declares only run switches and events. RaiseEvent does nothing unless a handler is attached
''' through WithEvents or AddHandler.
''' </summary>
Friend Class clsTestKlasse
    Sub New()
    End Sub

#Region "Einstellungen"
    ''' <summary>
    ''' These switches are Private Const, so a change takes effect only after recompiling and cannot
    ''' be set at run time.
    ''' </summary>
    Private Const cImportReferenzData As Boolean = True
    Private Const cExportReferenzData As Boolean = False
    Private Const cShowAllModule As Boolean = True
    Private Const cTestFunctions_Projektion As Boolean = True

    Private Const cImportNaturgucker As Boolean = True
    Private Const cImportOrnitho As Boolean = True

    Private Const cTestCRUD_Beobachtung As Boolean = True
    Private Const cTestListeSuche As Boolean = False
    Private Const cTestMBCSService As Boolean = True
    Private Const cSQLServer As Boolean = True
    Private Const cSQLServerLocalDB As Boolean = True
    Private Const cOracle As Boolean = True
    Private Const cPostgreSQL As Boolean = True
    Private Const cSQLite As Boolean = True

    Private Const cImportDataFromRestArtenfinder As Boolean = True

#End Region


#Region "Events"
    Public Event ShowWaitBar(ByVal Caption As String)
    Public Event CloseWaitBar()
    Public Event SetFilter(ByVal FilterText As String, ByVal NoMessage As Boolean)
    Public Event InitProgressBar(ByVal IsWithMaster As Boolean, ByVal MaxValueMaster As Integer, ByVal IncrementMaster As Integer, ByVal IsShowStatusImage As Boolean, ByVal AllowCancel As Boolean, ByVal IsWithLogs As Boolean, ByVal IsShowMarquee As Boolean, ByVal CancelClick_Message As String)
    Public Event AddLogText(ByVal LogText As String, ByVal Type As eProgressLogType)
    ''' <summary>
    ''' Cancel is passed ByVal, so a handler that changes it does not reach the code that raised the
    ''' event.
    ''' </summary>
    Public Event PerformStep(ByVal Cancel As Boolean)
    Public Event PerformStepMaster(ByVal Cancel As Boolean)
    Public Event Select_Modul(ByVal Modul As ShortcutBar.eModule)
    Public Event ResetProgressBar()

#End Region

End Class
