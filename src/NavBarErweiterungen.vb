' Shows eight category toggle buttons that act as one exclusive choice group. A user click raises
' ErweiterungenAction with that button's menu constant, so the host can react. The host calls
' Markieren to check the button that belongs to a constant chosen elsewhere. The constructor wires
' every Click handler and groups every button that Knoepfe returns.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.Controls

Public Class NavBarErweiterungen
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    ''' <summary>
    ''' Carries the menu constant of the clicked button; the Click handlers below are the only
    ''' places shown that raise it.
    ''' </summary>
    Public Event ErweiterungenAction(ByVal nAction As clsEnums.eMenuConstants)
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.LayoutControlGroup1.Text = "Erweiterungen"
        ' Each handler sends one fixed constant, matching the Select Case in Markieren; a new
        ' button needs an entry there, here and in Knoepfe.
        AddHandler cmdBiber.Click, AddressOf Biber_Clicked
        AddHandler cmdFische.Click, AddressOf Fische_Clicked
        AddHandler cmdFischotter.Click, AddressOf Fischotter_Clicked
        AddHandler cmdFledermaeuse.Click, AddressOf Fledermaeuse_Clicked
        AddHandler cmdGewoelle.Click, AddressOf Gewoelle_Clicked
        AddHandler cmdGrossvoegel.Click, AddressOf Grossvoegel_Clicked
        AddHandler cmdHaselmaeuse.Click, AddressOf Haselmaeuse_Clicked
        AddHandler cmdAlleArten.Click, AddressOf AlleArten_Clicked
        ' A shared GroupIndex makes the buttons mutually exclusive, and with AllowAllUnchecked off
        ' a click on the checked button does not clear it, so one stays selected once set.
        For Each btn In Knoepfe()
            btn.GroupIndex = 1
            btn.AllowAllUnchecked = False
        Next
    End Sub
    ''' <summary>
    ''' Used for grouping, so a button left out of this array would toggle on its own.
    ''' </summary>
    Private Function Knoepfe() As DevExpress.XtraEditors.CheckButton()
        Return New DevExpress.XtraEditors.CheckButton() {cmdBiber, cmdFische, cmdFischotter, cmdFledermaeuse, cmdGewoelle, cmdGrossvoegel, cmdHaselmaeuse, cmdAlleArten}
    End Function
    ''' <summary>
    ''' For example, cmdFische checks cmdFische and the group unchecks the rest; constants without a
    ''' button reach Case Else and change nothing, and Markieren itself raises no
    ''' ErweiterungenAction.
    ''' </summary>
    Public Sub Markieren(nAction As clsEnums.eMenuConstants)
        Dim btn As DevExpress.XtraEditors.CheckButton = Nothing
        Select Case nAction
            Case clsEnums.eMenuConstants.cmdBiber
                btn = cmdBiber
            Case clsEnums.eMenuConstants.cmdFische
                btn = cmdFische
            Case clsEnums.eMenuConstants.cmdFischotter
                btn = cmdFischotter
            Case clsEnums.eMenuConstants.cmdFledermaeuse
                btn = cmdFledermaeuse
            Case clsEnums.eMenuConstants.cmdGewoelle
                btn = cmdGewoelle
            Case clsEnums.eMenuConstants.cmdGrossvoegel
                btn = cmdGrossvoegel
            Case clsEnums.eMenuConstants.cmdHaselmaeuse
                btn = cmdHaselmaeuse
            Case clsEnums.eMenuConstants.cmdAlleArten
                btn = cmdAlleArten
            Case Else
                ' nop
        End Select
        If Not btn Is Nothing Then
            ' An already checked button is left alone, so repeated calls with the same constant do
            ' nothing.
            If Not btn.Checked Then
                btn.Checked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sender and arguments are ignored; which button was clicked is known from which handler runs.
    ''' </summary>
    Private Sub Biber_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdBiber)
    End Sub
    Private Sub Fische_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdFische)
    End Sub
    Private Sub Fischotter_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdFischotter)
    End Sub
    Private Sub Fledermaeuse_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdFledermaeuse)
    End Sub
    Private Sub Gewoelle_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdGewoelle)
    End Sub
    Private Sub Grossvoegel_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdGrossvoegel)
    End Sub
    Private Sub Haselmaeuse_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdHaselmaeuse)
    End Sub
    Private Sub AlleArten_Clicked(sender As Object, e As EventArgs)
        RaiseEvent ErweiterungenAction(clsEnums.eMenuConstants.cmdAlleArten)
    End Sub
End Class
