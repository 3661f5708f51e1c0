' Declares the WithEvents fields through which the ribbon form receives events from its embedded
' controls and helper objects: input, labels, file explorer, map export, query builder, FFH
' monitoring, file manager, groups, handover, imports, BirdBase import and overview map. Because
' the fields are WithEvents, any Handles clauses on them follow whichever instance is currently
' assigned. Assigning a new object moves those handlers to it, and while a field is Nothing no
' handler runs.
Imports System.Data.SQLite
Imports System.Device.Location
Imports NORNERIO.Standard.ClassBuilding
Imports NORNERIO.Standard.Formatting
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Controls
Imports NORNERIO.MultiBaseCS.DatenKernel
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.UserControls
Imports DevExpress.XtraBars
Imports NORNERIO.MultiBaseCS.Settings
Imports NORNERIO.Standard.Text
Imports DevExpress.XtraBars.Ribbon
Imports MultiBaseCS.DevEx

Partial Public Class frmRibbon
    Inherits RibbonForm


#Region " received events"

#Region "ctlEingabe"

    ''' <summary>
    ''' Setting this field to Nothing unhooks the form's handlers from the old control.
    ''' </summary>
    Private WithEvents _Eingabe As ctlEingabe

#End Region

#Region "ctlEtiketten"

    Private WithEvents _Etiketten As ctlEtiketten

#End Region

#Region "Explorer"

    Private WithEvents _Explorer As DateiExplorer

#End Region

#Region "Exportmap"

    Private WithEvents _ExportMap As ctlExportMap

#End Region

#Region "Grid"

    Private WithEvents _Abfragegenerator As ctlAbfragegenerator

#End Region

#Region "ctlFFHMonitoring"

    Private WithEvents _FFHMonitoring As ctlFFHMonitoring

#End Region

#Region "FileManager"

    Private WithEvents _FileManager As FileManager

#End Region

#Region "Gruppe"

    Private WithEvents _Gruppe As ctlGruppe

#End Region

#Region "Herausgabe"

    Private WithEvents _Herausgabe As clsHerausgabe

#End Region

#Region "Importe"

    Private WithEvents _Importe As Importe_List

#End Region

#Region "ImportBirdBase"

    Private WithEvents _ImportBirdBase As ctlImportBirdBase

#End Region

#Region "OverviewMap"

    ''' <summary>
    ''' Replacing this instance reattaches the handlers to the new map.
    ''' </summary>
    Private WithEvents _Karte As OverViewMap

#End Region

#End Region

End Class
