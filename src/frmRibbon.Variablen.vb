Imports System.Security.Cryptography
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraNavBar

Partial Public Class frmRibbon

  Inherits RibbonForm

#Region "Variables"

  ''' <summary>
  ''' The main <see cref="ctlListe"/>
  ''' </summary>
  Private WithEvents _Liste As ctlListe

  ''' <summary>
  ''' The <see cref="clsMap"/> that hols the map.
  ''' </summary>
  Private WithEvents _MapGlobal As clsMap

  ''' <summary>
  ''' The Control for showing Monitoring Observations.
  ''' </summary>
  Private WithEvents _MonitoringWolf As ctlMonitoring

  ''' <summary>
  ''' Module for selecting and showing of <see cref="clsOrt"/>.
  ''' </summary>
  Private WithEvents _OrteUndGebiete As ctlOrteUndGebiete

  ''' <summary>
  ''' Module for editing the <see cref="clsReferenz"/>.
  ''' </summary>
  Private WithEvents _Referenzpflege As ctlReferenzEditor

  ''' <summary>
  ''' Module for selecting and showing of regions.
  ''' </summary>
  Private WithEvents _Regionen As ctlRegionen

  ''' <summary>
  ''' The Control for editing the master data.
  ''' </summary>
  Private WithEvents _Stammdaten As ctlMasterData

  ''' <summary>
  ''' The Control for editing the <see cref="clsOrt"/>.
  ''' This is a map.
  ''' </summary>
  Private WithEvents _WebTileKarte As MapView

  ''' <summary>
  ''' The add-ins module. It is declared WithEvents so that Handles clauses in this partial class
  ''' can bind to its events. Assigning a new instance moves those handlers to that instance.
  ''' Setting the field to Nothing detaches them.
  ''' </summary>
  Private WithEvents _Zusatzmodule As ctlZusatzmodule

  ''' <summary>
  ''' The Testcode. 
  ''' </summary>
  Private WithEvents _Testlauf As clsTestKlasse

#End Region

End Class
