' A navigation panel control that turns clicks on its five buttons into events for whatever hosts
' it. Three buttons raise BatBaseAction with a fixed menu constant. The two action buttons raise
' their own events carrying the screen point just below the button, so the host can open a context
' menu there. The constructor sets the tooltips and wires the handlers after InitializeComponent
' has created the buttons.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Resources
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Public Class NavBarBatBase
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    ''' <summary>
    ''' The new ringing, new recovery and literature buttons each pass their own constant; the
    ''' receiver decides what each constant does.
    ''' </summary>
    Public Event [BatBaseAction](ByVal nAction As eMenuConstants)
    ''' <summary>
    ''' X and Y are screen coordinates, not coordinates within this control.
    ''' </summary>
    Public Event [AktionenBeringung](ByVal X As Integer, ByVal Y As Integer)
    Public Event [AktionenWiederfund](ByVal X As Integer, ByVal Y As Integer)


    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        'Das Formular wird initialisiert.
        Me.LayoutControlGroup1.Text = "Neue Beringung anlegen"
        Me.cmdNeueBeringung.ToolTip = "Erstellt eine neue Beringung."
        Me.cmdNeuerWiederfund.ToolTip = "Erstellt zur aktuellen Beringung einen neuen Wiederfund."
        Me.cmdAktionenBeringung.ToolTip = "Zeigt das Kontextmenü für Aktionen zur Beringung an."
        Me.cmdAktionenWiederfund.ToolTip = "Zeigt das Kontextmenü für Aktionen zum ausgewählten Wiederfund an."
        Me.cmdLiteratur.ToolTip = "Zeigt die Literaturzitate zur aktuellen Beringung an."

        ' The buttons only exist after InitializeComponent, so this wiring must stay below that
        ' call.
        AddHandler cmdNeueBeringung.Click, AddressOf NeueBeringung_Clicked
        AddHandler cmdNeuerWiederfund.Click, AddressOf NeuerWiederfund_Clicked
        AddHandler cmdLiteratur.Click, AddressOf Literatur_Clicked
        AddHandler cmdAktionenBeringung.Click, AddressOf AktionenBeringung_Clicked
        AddHandler cmdAktionenWiederfund.Click, AddressOf AktionenWiederfund_Clicked

    End Sub


    Private Sub NeueBeringung_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        RaiseEvent BatBaseAction(eMenuConstants.BatBase_Eingabe_New_Beringung)

    End Sub

    Private Sub NeuerWiederfund_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        RaiseEvent BatBaseAction(eMenuConstants.BatBase_Eingabe_New_Wiederfund)

    End Sub

    Private Sub Literatur_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        RaiseEvent BatBaseAction(eMenuConstants.BatBase_Literaturzitate)

    End Sub

    Private Sub AktionenBeringung_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        Dim ptTemp As Point

        ' Point (0, Height) in button coordinates is the bottom-left corner. For example, a
        ' 24-pixel-tall button whose top-left corner is at screen (100, 200) yields (100, 224).
        ptTemp = Me.cmdAktionenBeringung.PointToScreen(New Point(0, Me.cmdAktionenBeringung.Height))
        RaiseEvent AktionenBeringung(ptTemp.X, ptTemp.Y)

    End Sub


    Private Sub AktionenWiederfund_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        Dim ptTemp As Point

        ' Same calculation as for the ringing actions, applied to the recovery button.
        ptTemp = Me.cmdAktionenWiederfund.PointToScreen(New Point(0, Me.cmdAktionenWiederfund.Height))
        RaiseEvent AktionenWiederfund(ptTemp.X, ptTemp.Y)

    End Sub

End Class
