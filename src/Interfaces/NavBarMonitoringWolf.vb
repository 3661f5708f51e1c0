' Navigation-bar panel of the wolf-monitoring module: a button that opens the menu of new observation types.
Public Class NavBarMonitoringWolf
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    ''' <summary>
    ''' The user wants a new observation. X and Y are the screen coordinates of the button's bottom-left corner,
    ''' where the host opens the menu of observation types (context menu MonitoringWolfNeueBeobachtung).
    ''' </summary>
    Public Event ShowNeueBeobachtung(ByVal X As Integer, ByVal Y As Integer)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.cmdNeueBeobachtung.ToolTip = "Zeigt die Arten von Beobachtungen an, die neu erfasst werden können."
        AddHandler cmdNeueBeobachtung.Click, AddressOf NeueBeobachtung_Clicked
    End Sub

    Private Sub NeueBeobachtung_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim ptTemp As Point = Me.cmdNeueBeobachtung.PointToScreen(New Point(0, Me.cmdNeueBeobachtung.Height))
        RaiseEvent ShowNeueBeobachtung(ptTemp.X, ptTemp.Y)
    End Sub

End Class
