' A user control that shows five fixed favourite links, each tagged with a menu constant, and
' passes clicks, hovering and leaving on them on as events carrying that constant. The constructor
' sets texts and tags, wires all five links to three shared handlers and sets their spacing.
' Assigning Application re-evaluates the edition and decides through a layout helper whether the
' fifth link's row is shown. Hover tracking remembers the link under the mouse so that
' BrowserLinkOver is raised once per entry rather than on every movement.
Imports DevExpress.XtraEditors
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.MultiBaseCS.BaseClasses

Public Class NavBarBrowser
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    ' Ereignisse
    Public Event BrowserLinkClicked(MenuID As clsEnums.eMenuConstants)
    ''' <summary>
    ''' Raised once when the pointer enters a link, not on each mouse movement over it.
    ''' </summary>
    Public Event BrowserLinkOver(MenuID As clsEnums.eMenuConstants)
    Public Event BrowserLinkLeave(MenuID As clsEnums.eMenuConstants)

    ' Eigenschaften
    Dim _App As clsApplication
    ''' <summary>
    ''' The setter calls ApplyEdition at once, so the fifth row follows the edition as soon as an
    ''' application is assigned. Assigning Nothing leaves the layout as it was.
    ''' </summary>
    Public Property Application() As clsApplication
        Get
            Return _App
        End Get
        Set(ByVal value As clsApplication)
            _App = value
            ApplyEdition()
        End Set
    End Property

    ' Interne Variablen
    Dim _LinkUnterMaus As HyperlinkLabelControl = Nothing

    ' Konstruktor
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LayoutControlGroup1.Text = "Favoriten"
        HyperlinkLabelControl1.Text = "Herzlich willkommen"
        ' The handlers cast this Tag back to the menu constant they raise. A link without a Tag
        ' raises nothing.
        HyperlinkLabelControl1.Tag = clsEnums.eMenuConstants.Menu_OeffentlicheNeuigkeiten
        HyperlinkLabelControl2.Text = "MultiBaseCS"
        HyperlinkLabelControl2.Tag = clsEnums.eMenuConstants.Menu_WasIstMBK
        HyperlinkLabelControl3.Text = "Artensteckbrief"
        HyperlinkLabelControl3.Tag = clsEnums.eMenuConstants.Menu_Artinfo
        HyperlinkLabelControl4.Text = "Online-Hilfe"
        HyperlinkLabelControl4.Tag = clsEnums.eMenuConstants.Menu_HilfeOnline
        HyperlinkLabelControl5.Text = "Beringungszentrale Hiddensee"
        HyperlinkLabelControl5.Tag = clsEnums.eMenuConstants.Menu_BirdBase

        ' Until an application is assigned, the fifth row is treated as not BirdBase.
        SchaltflaechenZeigen(False)

        ' Verknüpfungen herstellen
        AddHandler HyperlinkLabelControl1.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl2.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl3.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl4.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl5.Click, AddressOf Browser_LinkClicked
        ' MouseMove fires repeatedly while the pointer stays on a link, so Browser_LinkOver
        ' filters out the repeats.
        AddHandler HyperlinkLabelControl1.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl2.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl3.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl4.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl5.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl1.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl2.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl3.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl4.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl5.MouseLeave, AddressOf Browser_LinkLeave

        ' Abstand zwischen den Einträgen
        LayoutControlItem1.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        LayoutControlItem2.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        LayoutControlItem3.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        LayoutControlItem4.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        LayoutControlItem5.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
    End Sub

    Private Sub ApplyEdition()
        If _App Is Nothing Then Exit Sub
        ' Only the BirdBase edition passes True. Every other edition passes False.
        SchaltflaechenZeigen(_App.Version.AppEdition = clsEnums.eAppEdition.BirdBase)
    End Sub

    Private Sub SchaltflaechenZeigen(isBirdBase As Boolean)
        Dim dummyEmptySpace As DevExpress.XtraLayout.BaseLayoutItem = EmptySpaceItem1

        ' Batching between BeginUpdate and EndUpdate lets the layout apply the row change in one
        ' pass.
        LayoutControl1.BeginUpdate()

        ' Favoriten-Schaltflächen einblenden (oder nicht)
        clsLayoutZeilen.ZeileZeigen(LayoutControlItem5, isBirdBase, dummyEmptySpace)

        LayoutControl1.EndUpdate()
    End Sub

    ' BrowserLinkClicked
    Private Sub Browser_LinkClicked(sender As Object, e As EventArgs)
        ' Sender zuweisen
        Dim aLink As HyperlinkLabelControl = TryCast(sender, HyperlinkLabelControl)
        ' TryCast yields Nothing for any sender that is not a hyperlink label, so such events are
        ' ignored.
        If aLink IsNot Nothing AndAlso Not aLink.Tag Is Nothing Then
            RaiseEvent BrowserLinkClicked(CType(aLink.Tag, clsEnums.eMenuConstants))
        End If
    End Sub

    ' BrowserLinkOver
    Private Sub Browser_LinkOver(sender As Object, e As EventArgs)
        ' Sender zuweisen
        Dim aLink As HyperlinkLabelControl = TryCast(sender, HyperlinkLabelControl)
        If aLink IsNot Nothing AndAlso Not aLink.Tag Is Nothing Then
            ' For example, ten MouseMove events on link 3 raise BrowserLinkOver only on the first
            ' one. The later nine find link 3 already stored and exit.
            If aLink Is _LinkUnterMaus Then Exit Sub
            _LinkUnterMaus = aLink
            RaiseEvent BrowserLinkOver(CType(aLink.Tag, clsEnums.eMenuConstants))
        End If
    End Sub

    ' BrowserLinkLeave
    Private Sub Browser_LinkLeave(sender As Object, e As EventArgs)
        ' Sender zuweisen
        Dim aLink As HyperlinkLabelControl = TryCast(sender, HyperlinkLabelControl)
        If aLink IsNot Nothing AndAlso Not aLink.Tag Is Nothing Then
            ' The stored link is cleared only when that same link is left, so the next entry into
            ' it raises BrowserLinkOver again. BrowserLinkLeave is raised either way.
            If aLink Is _LinkUnterMaus Then _LinkUnterMaus = Nothing
            RaiseEvent BrowserLinkLeave(CType(aLink.Tag, clsEnums.eMenuConstants))
        End If
    End Sub
End Class
