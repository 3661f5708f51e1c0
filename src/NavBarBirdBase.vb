' Navigation-bar panel whose four buttons start new ringing or recovery entries. Each click only
' raises BirdBaseAction with its own menu constant, so the listener decides what to open.
' Assigning Application shows or hides two of the four layout rows based on the user's right to
' edit BirdBase locations. Until an Application is assigned, the rows stay as designed.
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.MultiBaseCS.BaseClasses

Public Class NavBarBirdBase

    Public Event BirdBaseAction(nAction As clsEnums.eMenuConstants)

    Sub New()

        InitializeComponent()
        LayoutControlGroup1.Text = "Neue Beringung anlegen"

        cmdNeueBeringung.ToolTip = "Legt eine neue Beringung an (F3)."
        cmdNeueBeringungAusland.ToolTip = "Legt eine neue Beringung (Ausland) an (F7)."
        cmdNeuerWiederfund.ToolTip = "Legt einen neuen Wiederfund an (F4)."
        cmdNeuerWiederfundAusland.ToolTip = "Legt einen neuen Wiederfund (Ausland) an (F8)."

        ' Each button gets its own handler, and each handler raises a different menu constant.
        AddHandler cmdNeueBeringung.Click, AddressOf NeueBeringung_Clicked
        AddHandler cmdNeueBeringungAusland.Click, AddressOf NeueBeringungAusland_Clicked
        AddHandler cmdNeuerWiederfund.Click, AddressOf NeuerWiederfund_Clicked
        AddHandler cmdNeuerWiederfundAusland.Click, AddressOf NeuerWiederfundAusland_Clicked

    End Sub

    Private _App As clsApplication

    Public Property Application() As clsApplication
        Get
            Return _App
        End Get
        Set(ByVal Value As clsApplication)
            ' Nothing is ignored, so the previously assigned application and the current row
            ' visibility stay in place.
            If Value Is Nothing Then Return
            _App = Value
            RefreshButtons()
        End Set
    End Property

    Private Sub RefreshButtons()
        If _App Is Nothing Then Return
        SchaltflaechenZeigen(_App.UserRights.AllowEditBirdBaseOrte)
    End Sub

    Private Sub SchaltflaechenZeigen(showAusland As Boolean)
        Dim lastItem As DevExpress.XtraLayout.BaseLayoutItem = EmptySpaceItem1
        ' BeginUpdate and EndUpdate batch the row changes. The Finally block makes EndUpdate run
        ' even if a row call throws, so the layout is not left locked.
        LayoutControl1.BeginUpdate()
        Try
            ' Rows 4 and 2 follow showAusland, while rows 3 and 1 are always shown.
            clsLayoutZeilen.ZeileZeigen(LayoutControlItem4, showAusland, lastItem)
            clsLayoutZeilen.ZeileZeigen(LayoutControlItem3, True, lastItem)
            clsLayoutZeilen.ZeileZeigen(LayoutControlItem2, showAusland, lastItem)
            clsLayoutZeilen.ZeileZeigen(LayoutControlItem1, True, lastItem)
        Finally
            LayoutControl1.EndUpdate()
        End Try
    End Sub

    'Aktions-Button:

    Private Sub NeueBeringung_Clicked(sender As System.Object, e As EventArgs)
        ' Raising the event is the only action here; this control opens nothing itself.
        RaiseEvent BirdBaseAction(clsEnums.eMenuConstants.VoegelBase_Eingabe_New_Beringung_Vogel)
    End Sub
    Private Sub NeueBeringungAusland_Clicked(sender As System.Object, e As EventArgs)
        RaiseEvent BirdBaseAction(clsEnums.eMenuConstants.VoegelBase_Eingabe_New_Beringung_Kontrolle)
    End Sub
    Private Sub NeuerWiederfund_Clicked(sender As System.Object, e As EventArgs)
        RaiseEvent BirdBaseAction(clsEnums.eMenuConstants.VoegelBase_Eingabe_New_Wiederfund_Vogel)
    End Sub
    Private Sub NeuerWiederfundAusland_Clicked(sender As System.Object, e As EventArgs)
        RaiseEvent BirdBaseAction(clsEnums.eMenuConstants.VoegelBase_Eingabe_New_Wiederfund_Kontrolle)
    End Sub

End Class
