' Holds the ribbon form's control and component fields: the layout host, an embedded WebView2
' browser, the application object, several UI timers, the main ribbon and navigation bar, a search
' box with its own timer, and the analysis, BatBase, BirdBase and letters controls. Every field is
' Private WithEvents, so handlers elsewhere in the partial class can attach through Handles
' clauses. Assigning a new instance to a field moves those handlers to the new object.
Imports Microsoft.Web.WebView2.Core
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.BaseFormFunctions
Imports NORNERIO.Standard.BaseClasses.DateTimeFunctions
Imports NORNERIO.Standard.BaseClasses.GuiFunctions
Imports NORNERIO.Standard.BaseClasses.IO
Imports NORNERIO.Standard.BaseClasses.Text
Imports NORNERIO.Standard.BaseClasses.MathGeozFunctions
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.WebTile
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.GIS.ArcGIS
Imports NORNERIO.MultiBaseCS.Tables
Imports TaskDialogInterop
Imports NORNERIO.MultiBaseCS.Forms.BatBase
Imports NORNERIO.MultiBaseCS.Forms.BirdBase
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses.Windows
Imports System.ServiceProcess
Imports NORNERIO.MultiBaseCS.Core.ConfigEntries
Imports NORNERIO.MultiBaseCS.Core.Klassentypen
Imports NORNERIO.MultiBaseCS.Assistents.ctlSqlManager
Imports NORNERIO.MultiBaseCS.Forms.WindowModule
Imports NORNERIO.MultiBaseCS.UserControls.Briefe
Imports DevExpress.XtraEditors
Imports NORNERIO.Standard.GIS.TileSourceBase
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Interfaces.AnalysisListing
Imports NORNERIO.MultiBaseCS.Interfaces.Core.Schnittstellen
Imports NORNERIO.MultiBaseCS.Forms.ctlAnalysis
Imports System.Threading
Imports NORNERIO.Standard.Components

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private WithEvents layoutControlModule As DevExpress.XtraLayout.LayoutControl

    ''' <summary>
    ''' The WebView2's CoreWebView2 object exists only after its asynchronous initialization has
    ''' finished, so calls that need it must wait for that.
    ''' </summary>
    Private WithEvents _Browser As Microsoft.Web.WebView2.WinForms.WebView2

    Private WithEvents _App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication
#Region "Timer"

    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so handlers can touch controls directly,
    ''' but a slow handler freezes the form.
    ''' </summary>
    Private WithEvents _Timer_Connect_Database As System.Windows.Forms.Timer
    Private WithEvents _Timer_Start As System.Windows.Forms.Timer
    Private WithEvents _Timer_Background As System.Windows.Forms.Timer
    Private WithEvents _Timer_Description As System.Windows.Forms.Timer
#End Region
#Region "Module"

    Private WithEvents _MainRibbon As clsMainRibbon
    ''' <summary>
    ''' Global. makes MultiBaseCS resolve from the root namespace, not against an enclosing or
    ''' imported namespace of the same name.
    ''' </summary>
    Private WithEvents NavBarControlEx As Global.MultiBaseCS.DevEx.NavBar

#End Region

#Region "Suchfeld"

    Private WithEvents _Suchfeld As DevExpress.XtraEditors.ButtonEdit
    Private WithEvents _Timer_Suchfeld As System.Windows.Forms.Timer

#End Region


#Region "Auswertungen"

    Private WithEvents _Auswertungen As NORNERIO.MultiBaseCS.Forms.ctlAnalysis

#End Region

#Region "BatBase"
    Private WithEvents _BatBase As NORNERIO.MultiBaseCS.Forms.BatBase.DevEx.ctlBatBase

#End Region

#Region "BirdBase"
    Private WithEvents _BirdBase As NORNERIO.MultiBaseCS.Forms.BirdBase.DevEx.ctlBirdBase

#End Region


#Region "Briefe"
    ''' <summary>
    ''' The full type path fixes which Briefe_List is meant, whatever the many Imports above bring
    ''' into scope.
    ''' </summary>
    Private WithEvents _Briefe As NORNERIO.MultiBaseCS.UserControls.DevEx.Briefe_List

#End Region


End Class
