' Navigation-bar panel of the fish-register module: starts a new survey.
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Public Class NavBarFischkataster
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    ''' <summary>A button request of the panel; the host tells them apart by the eMenuConstants value.</summary>
    Public Event FischkatasterAction(ByVal nAction As eMenuConstants)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.cmdNeueAufnahme.ToolTip = "Legt eine neue Aufnahme im Fischkataster an."
        AddHandler cmdNeueAufnahme.Click, AddressOf NeueAufnahme_Clicked
    End Sub

    Private Sub NeueAufnahme_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent FischkatasterAction(eMenuConstants.Fischkataster_NeueAufnahme)
    End Sub

End Class
