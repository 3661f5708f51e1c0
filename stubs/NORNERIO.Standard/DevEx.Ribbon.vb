' Stand-in for the maker's general library: NORNERIO.Standard.DevEx.clsRibbon, the ribbon builder on top of the DevExpress ribbon.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors.Repository
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.Standard.RessourcenFiles

Namespace NORNERIO.Standard.DevEx

    ''' <summary>The Tag of every item clsRibbon creates: the item's menu id.</summary>
    Public Class clsRibbonTag
        Public Property MenuConstants As Integer
    End Class

    ''' <summary>
    ''' Builds tabs, groups, buttons, menus and editors of a RibbonControl and finds the items again by
    ''' their numeric id (several items may share an id; setters change all of them, unknown ids are ignored).
    ''' </summary>
    Public Class clsRibbon

        ''' <summary>Skins: the palettes of the WXI compact skin. Style values are negative, so they can serve as menu ids.</summary>
        Public Enum eStyles
            None = 0
            WXICompact_Default = -10001
            WXICompact_Calmness = -10002
            WXICompact_Clearness = -10003
            WXICompact_Darkness = -10004
            WXICompact_Freshness = -10005
            WXICompact_OfficeBlack = -10006
            WXICompact_OfficeColorful = -10007
            WXICompact_OfficeDarkGray = -10008
            WXICompact_OfficeWhite = -10009
            WXICompact_Sharpness = -10010
        End Enum

        ''' <summary>Name of the skin all styles belong to.</summary>
        Public Const cSkinName As String = "WXI Compact"

        Private Shared ReadOnly _Styles As eStyles() = {
            eStyles.WXICompact_Default, eStyles.WXICompact_Calmness, eStyles.WXICompact_Clearness, eStyles.WXICompact_Darkness,
            eStyles.WXICompact_Freshness, eStyles.WXICompact_OfficeBlack, eStyles.WXICompact_OfficeColorful,
            eStyles.WXICompact_OfficeDarkGray, eStyles.WXICompact_OfficeWhite, eStyles.WXICompact_Sharpness}

        Private ReadOnly _RibbonControl As RibbonControl
        Private ReadOnly _Res As New clsRessourcen
        Private ReadOnly _Items As New Dictionary(Of Integer, List(Of BarItem))
        Private ReadOnly _Groups As New Dictionary(Of Integer, List(Of RibbonPageGroup))
        Private _LastDropDownMenu As PopupMenu

        Public Sub New(RibbonControl As RibbonControl)
            _RibbonControl = RibbonControl
        End Sub

#Region "Styles"

        ''' <summary>Position of the style in the WXI compact list (0..9), or -1 when the value is no such style.</summary>
        Public Shared Function GetWXICompactIndex(Style As Integer) As Integer
            Return Array.IndexOf(_Styles, CType(Style, eStyles))
        End Function

        ''' <summary>The WXI compact style at the position (the first one for positions outside the list).</summary>
        Public Shared Function GetWXICompactStyle(Index As Integer) As eStyles
            If Index < 0 OrElse Index >= _Styles.Length Then Return _Styles(0)
            Return _Styles(Index)
        End Function

        ''' <summary>The palette name of a style ("Default" for values that are no style).</summary>
        Public Shared Function GetPaletteName(Style As eStyles) As String
            If GetWXICompactIndex(Style) < 0 Then Return "Default"
            Return Style.ToString.Substring("WXICompact_".Length)
        End Function

        ''' <summary>The skin name for UserLookAndFeel.SetSkinStyle (every style is a palette of the WXI compact skin).</summary>
        Public Function GetRibbonStyle(Style As eStyles) As String
            Return cSkinName
        End Function

        ''' <summary>Applies a style (its WXI compact palette) to the whole application; values that are no style are ignored.</summary>
        Public Sub SetSkinStyleSVG(Style As Integer)
            If GetWXICompactIndex(Style) < 0 Then Exit Sub
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(cSkinName, GetPaletteName(CType(Style, eStyles)))
        End Sub

#End Region

#Region "Registry of items"

        Private Sub Register(Item As BarItem, ID As Integer)
            Dim l As List(Of BarItem) = Nothing
            If Not _Items.TryGetValue(ID, l) Then
                l = New List(Of BarItem)
                _Items.Add(ID, l)
            End If
            If Not l.Contains(Item) Then l.Add(Item)
        End Sub

        Private Function Found(ID As Integer) As List(Of BarItem)
            Dim l As List(Of BarItem) = Nothing
            If _Items.TryGetValue(ID, l) Then Return l
            ' Items made by another builder on the same ribbon (the main window and clsMainRibbon each wrap it).
            If _RibbonControl IsNot Nothing AndAlso ID <> 0 Then Return _RibbonControl.Items.Where(Function(i) i.Id = ID).ToList()
            Return New List(Of BarItem)
        End Function

        Private Function Gruppen(GroupID As Integer) As List(Of RibbonPageGroup)
            Dim l As List(Of RibbonPageGroup) = Nothing
            If _Groups.TryGetValue(GroupID, l) Then Return l
            If _RibbonControl Is Nothing Then Return New List(Of RibbonPageGroup)
            Return _RibbonControl.Pages.SelectMany(Function(p) p.Groups).Where(Function(g) Equals(g.Tag, GroupID)).ToList()
        End Function

        Public Function GetBarItem(ID As Integer) As BarItem
            Return Found(ID).FirstOrDefault
        End Function

        Public Function GetButton(ID As Integer) As BarButtonItem
            Return Found(ID).OfType(Of BarButtonItem).FirstOrDefault
        End Function

        Public Function GetDropButton(ID As Integer) As BarSubItem
            Return Found(ID).OfType(Of BarSubItem).FirstOrDefault
        End Function

        ''' <summary>Down state of the buttons with this id.</summary>
        Public Property ButtonIsChecked(ID As Integer) As Boolean
            Get
                Dim b As BarButtonItem = GetButton(ID)
                Return b IsNot Nothing AndAlso b.Down
            End Get
            Set(value As Boolean)
                For Each b In Found(ID).OfType(Of BarButtonItem)
                    b.Down = value
                Next
            End Set
        End Property

        Public Property ButtonIsEnabled(ID As Integer) As Boolean
            Get
                Dim b As BarItem = GetBarItem(ID)
                Return b IsNot Nothing AndAlso b.Enabled
            End Get
            Set(value As Boolean)
                For Each b In Found(ID)
                    b.Enabled = value
                Next
            End Set
        End Property

        Public Property ButtonIsVisible(ID As Integer) As Boolean
            Get
                Dim b As BarItem = GetBarItem(ID)
                Return b IsNot Nothing AndAlso b.Visibility <> BarItemVisibility.Never
            End Get
            Set(value As Boolean)
                For Each b In Found(ID)
                    b.Visibility = If(value, BarItemVisibility.Always, BarItemVisibility.Never)
                Next
            End Set
        End Property

        ''' <summary>Visibility of the groups created with this group number.</summary>
        Public Property GroupIsVisible(GroupID As Integer) As Boolean
            Get
                Dim l As List(Of RibbonPageGroup) = Gruppen(GroupID)
                Return l.Count > 0 AndAlso l(0).Visible
            End Get
            Set(value As Boolean)
                For Each g In Gruppen(GroupID)
                    g.Visible = value
                Next
            End Set
        End Property

        ''' <summary>Replaces the large image of the items with this id.</summary>
        Public Sub ButtonLargeImage(ID As Integer, Icon32 As eIcons32)
            For Each b In Found(ID)
                b.ImageOptions.LargeImage = _Res.GetImage(Icon32)
            Next
        End Sub

        ''' <summary>Sets the title of the tooltip of the items with this id.</summary>
        Public WriteOnly Property ButtonToolTipTitle(ID As Integer) As String
            Set(value As String)
                For Each b In Found(ID)
                    Dim text As String = ""
                    If b.SuperTip IsNot Nothing Then
                        text = String.Join(vbCrLf, b.SuperTip.Items.OfType(Of ToolTipItem).Select(Function(t) t.Text))
                    End If
                    b.SuperTip = MakeSuperTip(value, text)
                Next
            End Set
        End Property

#End Region

#Region "Item set-up"

        Private Shared Function MakeSuperTip(Title As String, Text As String) As SuperToolTip
            If String.IsNullOrEmpty(Title) AndAlso String.IsNullOrEmpty(Text) Then Return Nothing
            Dim st As New SuperToolTip
            If Not String.IsNullOrEmpty(Title) Then st.Items.Add(New ToolTipTitleItem With {.Text = Title})
            If Not String.IsNullOrEmpty(Text) Then st.Items.Add(New ToolTipItem With {.Text = Text})
            Return st
        End Function

        ''' <summary>Common set-up: id, caption, tag, images, tooltip, key tip, shortcut, state, click handler; adds it to the ribbon's items and the id registry.</summary>
        Private Sub Prepare(Item As BarItem, Caption As String, ID As Integer, Icon16 As eIcons16, Icon32 As eIcons32,
                            Beschreibung As String, ScreenTip As String, Shortcut As Keys, KeyTip As String,
                            Visibility As BarItemVisibility, Enabled As Boolean, Item_Clicked As ItemClickEventHandler)
            Item.Caption = If(Caption, "")
            Item.Id = ID
            Item.Name = "bbi" & ID.ToString
            Item.Tag = New clsRibbonTag With {.MenuConstants = ID}
            If Icon16 <> 0 Then Item.ImageOptions.Image = _Res.GetImage(Icon16)
            If Icon32 <> 0 Then Item.ImageOptions.LargeImage = _Res.GetImage(Icon32)
            Item.SuperTip = MakeSuperTip(If(String.IsNullOrEmpty(ScreenTip), Item.Caption.Replace(vbCrLf, " ").Replace(vbLf, " "), ScreenTip),
                                         If(Beschreibung, ""))
            Item.KeyTip = If(KeyTip, "")
            If Shortcut <> Keys.None Then Item.ItemShortcut = New BarShortcut(Shortcut)
            Item.Visibility = Visibility
            Item.Enabled = Enabled
            If Item_Clicked IsNot Nothing Then AddHandler Item.ItemClick, Item_Clicked
            If _RibbonControl IsNot Nothing Then _RibbonControl.Items.Add(Item)
            Register(Item, ID)
        End Sub

        Private Shared Sub AddToGroup(Group As RibbonPageGroup, Item As BarItem, BeginGroup As Boolean)
            If Group IsNot Nothing Then Group.ItemLinks.Add(Item, BeginGroup)
        End Sub

        ''' <summary>Links the item into a drop button (BarSubItem) or into the popup of a drop-down button.</summary>
        Private Sub AddToParent(Parent As BarItem, Item As BarItem, BeginGroup As Boolean)
            If TypeOf Parent Is BarSubItem Then
                CType(Parent, BarSubItem).ItemLinks.Add(Item, BeginGroup)
            ElseIf TypeOf Parent Is BarButtonItem Then
                Dim b As BarButtonItem = CType(Parent, BarButtonItem)
                Dim pm As PopupMenu = TryCast(b.DropDownControl, PopupMenu)
                If pm Is Nothing Then
                    pm = New PopupMenu With {.Ribbon = _RibbonControl}
                    b.DropDownControl = pm
                End If
                pm.ItemLinks.Add(Item, BeginGroup)
            End If
        End Sub

        ''' <summary>Reads a Boolean from an optional argument given as Object.</summary>
        Private Shared Function Bool(Value As Object, DefaultValue As Boolean) As Boolean
            If Value Is Nothing OrElse TypeOf Value Is [Delegate] Then Return DefaultValue
            Return CBool(Value)
        End Function

#End Region

#Region "Tabs and groups"

        ''' <summary>Adds a page; Tag is kept unchanged in RibbonPage.Tag.</summary>
        Public Function AddTab(Caption As String, Tag As Object, Name As String, KeyTip As String,
                               Optional Icon16 As eIcons16 = 0, Optional Icon32 As eIcons32 = 0,
                               Optional AccessibleRole As AccessibleRole = AccessibleRole.Default,
                               Optional Visible As Boolean = True) As RibbonPage
            Dim p As New RibbonPage(Caption) With {.Tag = Tag, .Name = If(Name, ""), .KeyTip = If(KeyTip, ""), .Visible = Visible}
            If Icon16 <> 0 Then p.ImageOptions.Image = _Res.GetImage(Icon16)
            If Icon32 <> 0 Then p.ImageOptions.LargeImage = _Res.GetImage(Icon32)
            If _RibbonControl IsNot Nothing Then _RibbonControl.Pages.Add(p)
            Return p
        End Function

        ''' <summary>Adds a group to the page; GroupIsVisible finds it by ID.</summary>
        Public Function AddGroup(Page As RibbonPage, Caption As String, ID As Integer, Optional Modul As Integer = 0,
                                 Optional Icon32 As eIcons32 = 0, Optional Icon32Alternativ As eIcons32 = 0,
                                 Optional Visible As Boolean = True) As RibbonPageGroup
            Dim g As New RibbonPageGroup(Caption) With {.Name = "rpg" & ID.ToString, .Tag = ID, .Visible = Visible}
            Dim icon As eIcons32 = If(Icon32 <> 0, Icon32, Icon32Alternativ)
            If icon <> 0 Then g.ImageOptions.Image = _Res.GetImage(icon)
            If Page IsNot Nothing Then Page.Groups.Add(g)
            Dim l As List(Of RibbonPageGroup) = Nothing
            If Not _Groups.TryGetValue(ID, l) Then
                l = New List(Of RibbonPageGroup)
                _Groups.Add(ID, l)
            End If
            l.Add(g)
            Return g
        End Function

#End Region

#Region "Application menu"

        ''' <summary>Creates the application menu and attaches it to the application button.</summary>
        Public Function AddApplicationMenu(DrawMode As MenuDrawMode) As ApplicationMenu
            Dim m As New ApplicationMenu With {.Ribbon = _RibbonControl, .MenuDrawMode = DrawMode}
            If _RibbonControl IsNot Nothing Then _RibbonControl.ApplicationButtonDropDownControl = m
            Return m
        End Function

        ''' <summary>Adds a heading line to the application menu.</summary>
        Public Function AddApplicationHeader(Menu As ApplicationMenu, Caption As String, ID As Integer) As BarStaticItem
            Dim h As New BarStaticItem
            Prepare(h, Caption, ID, 0, 0, "", Caption, Keys.None, "", BarItemVisibility.Always, True, Nothing)
            h.SuperTip = Nothing
            h.ItemAppearance.Font = New Font(SystemFonts.MenuFont, FontStyle.Bold)
            If Menu IsNot Nothing Then Menu.ItemLinks.Add(h, Menu.ItemLinks.Count > 0)
            Return h
        End Function

        Public Function AddApplicationButton(Menu As ApplicationMenu, Caption As String, ID As Integer, Modul As Integer,
                                             Icon16 As eIcons16, Icon32 As eIcons32, Beschreibung As String, ScreenTip As String,
                                             Shortcut As Keys, KeyTip As String,
                                             Optional Visibility As BarItemVisibility = BarItemVisibility.Always,
                                             Optional Enabled As Boolean = True,
                                             Optional Item_Clicked As ItemClickEventHandler = Nothing) As BarButtonItem
            Dim b As New BarButtonItem
            Prepare(b, Caption, ID, Icon16, Icon32, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Item_Clicked)
            If Menu IsNot Nothing Then Menu.ItemLinks.Add(b)
            Return b
        End Function

#End Region

#Region "Buttons"

        Private Function NewButton(Group As RibbonPageGroup, Large As Boolean, Caption As String, ID As Integer,
                                   Icon16 As eIcons16, Icon32 As eIcons32, Beschreibung As String, ScreenTip As String,
                                   Shortcut As Keys, KeyTip As String, Visibility As BarItemVisibility, Enabled As Boolean,
                                   Item_Clicked As ItemClickEventHandler, BeginGroup As Boolean) As BarButtonItem
            Dim b As New BarButtonItem
            b.RibbonStyle = If(Large, RibbonItemStyles.Large, RibbonItemStyles.SmallWithText)
            Prepare(b, Caption, ID, Icon16, Icon32, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Item_Clicked)
            AddToGroup(Group, b, BeginGroup)
            Return b
        End Function

        Public Function AddBigButton(Group As RibbonPageGroup, Caption As String, ID As Integer,
                                     Optional Modul As Integer = 0, Optional Icon16 As eIcons16 = 0, Optional Icon32 As eIcons32 = 0,
                                     Optional Beschreibung As String = "", Optional ScreenTip As String = "",
                                     Optional Shortcut As Keys = Keys.None, Optional KeyTip As String = "",
                                     Optional Visibility As BarItemVisibility = BarItemVisibility.Always, Optional Enabled As Boolean = True,
                                     Optional Item_Clicked As ItemClickEventHandler = Nothing, Optional BeginGroup As Boolean = False) As BarButtonItem
            Return NewButton(Group, True, Caption, ID, Icon16, Icon32, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Item_Clicked, BeginGroup)
        End Function

        Public Function AddSmallButton(Group As RibbonPageGroup, Caption As String, ID As Integer,
                                       Optional Modul As Integer = 0, Optional Icon16 As eIcons16 = 0, Optional Icon32 As eIcons32 = 0,
                                       Optional Beschreibung As String = "", Optional ScreenTip As String = "",
                                       Optional Shortcut As Keys = Keys.None, Optional KeyTip As String = "",
                                       Optional Visibility As BarItemVisibility = BarItemVisibility.Always, Optional Enabled As Boolean = True,
                                       Optional Item_Clicked As ItemClickEventHandler = Nothing, Optional BeginGroup As Boolean = False) As BarButtonItem
            Return NewButton(Group, False, Caption, ID, Icon16, Icon32, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Item_Clicked, BeginGroup)
        End Function

        ''' <summary>A large button that opens a menu (BarSubItem). Arguments 13 and 14 are the click handler and
        ''' BeginGroup; the older layout "..., True, handler" (BeginGroup first) is accepted too.</summary>
        Public Function AddBigDropButton(Group As RibbonPageGroup, Caption As String, ID As Integer,
                                         Optional Modul As Integer = 0, Optional Icon16 As eIcons16 = 0, Optional Icon32 As eIcons32 = 0,
                                         Optional Beschreibung As String = "", Optional ScreenTip As String = "",
                                         Optional Shortcut As Keys = Keys.None, Optional KeyTip As String = "",
                                         Optional Visibility As BarItemVisibility = BarItemVisibility.Always, Optional Enabled As Boolean = True,
                                         Optional Item_Clicked As Object = Nothing, Optional BeginGroup As Object = Nothing) As BarSubItem
            Dim handler As ItemClickEventHandler = If(TryCast(Item_Clicked, ItemClickEventHandler), TryCast(BeginGroup, ItemClickEventHandler))
            Dim beginG As Boolean = If(TypeOf Item_Clicked Is Boolean, CBool(Item_Clicked), Bool(BeginGroup, False))
            Dim s As New BarSubItem
            s.RibbonStyle = RibbonItemStyles.Large
            Prepare(s, Caption, ID, Icon16, Icon32, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, handler)
            AddToGroup(Group, s, beginG)
            Return s
        End Function

        ''' <summary>A large split button; the caller sets its DropDownControl.</summary>
        Public Function AddBigDropDownButton(Group As RibbonPageGroup, Caption As String, ID As Integer,
                                             Optional Modul As Integer = 0, Optional Icon16 As eIcons16 = 0, Optional Icon32 As eIcons32 = 0,
                                             Optional Beschreibung As String = "", Optional ScreenTip As String = "",
                                             Optional Shortcut As Keys = Keys.None, Optional KeyTip As String = "",
                                             Optional Visibility As BarItemVisibility = BarItemVisibility.Always, Optional Enabled As Boolean = True,
                                             Optional Item_Clicked As ItemClickEventHandler = Nothing, Optional BeginGroup As Boolean = False) As BarButtonItem
            Dim b As BarButtonItem = NewButton(Group, True, Caption, ID, Icon16, Icon32, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Item_Clicked, BeginGroup)
            b.ButtonStyle = BarButtonStyle.DropDown
            Return b
        End Function

        ''' <summary>A small button with a drop-down menu; AddDropMenuItem with this button as parent fills the menu.</summary>
        Public Function AddSmallDropDownButton(Group As RibbonPageGroup, Caption As String, ID As Integer,
                                               Optional Modul As Integer = 0, Optional Icon16 As eIcons16 = 0, Optional Icon32 As eIcons32 = 0,
                                               Optional Beschreibung As String = "", Optional ScreenTip As String = "",
                                               Optional Shortcut As Keys = Keys.None, Optional KeyTip As String = "",
                                               Optional Visibility As BarItemVisibility = BarItemVisibility.Always, Optional Enabled As Boolean = True,
                                               Optional Item_Clicked As ItemClickEventHandler = Nothing) As BarButtonItem
            Dim b As BarButtonItem = NewButton(Group, False, Caption, ID, Icon16, Icon32, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Item_Clicked, False)
            b.ButtonStyle = BarButtonStyle.DropDown
            b.ActAsDropDown = Item_Clicked Is Nothing
            b.DropDownControl = New PopupMenu With {.Ribbon = _RibbonControl}
            Return b
        End Function

#End Region

#Region "Menus"

        ''' <summary>
        ''' Adds an entry to a drop button (BarSubItem) or to the menu of a drop-down button. Arguments 11-14 are
        ''' (unused, BeginGroup, Style, handler); the 16-argument layout "..., Enabled, BeginGroup, Style, handler" at 13-16 is accepted too.
        ''' </summary>
        Public Function AddDropMenuItem(Parent As BarItem, Caption As String, ID As Integer,
                                        Optional Modul As Integer = 0, Optional Icon16 As eIcons16 = 0,
                                        Optional Beschreibung As String = "", Optional Shortcut As Keys = Keys.None,
                                        Optional KeyTip As String = "", Optional Visibility As BarItemVisibility = BarItemVisibility.Always,
                                        Optional Enabled As Boolean = True, Optional Arg11 As Object = Nothing,
                                        Optional BeginGroup As Object = Nothing, Optional Style As Object = Nothing,
                                        Optional Item_Clicked As Object = Nothing, Optional Arg15 As Object = Nothing,
                                        Optional Arg16 As Object = Nothing) As BarButtonItem
            Dim handler As ItemClickEventHandler
            Dim beginG As Boolean
            Dim stil As BarButtonStyle
            If TypeOf Arg16 Is ItemClickEventHandler OrElse Arg15 IsNot Nothing Then
                Enabled = Bool(Style, Enabled)
                beginG = Bool(Item_Clicked, False)
                stil = If(Arg15 Is Nothing, BarButtonStyle.Default, CType(CInt(Arg15), BarButtonStyle))
                handler = TryCast(Arg16, ItemClickEventHandler)
            Else
                beginG = Bool(BeginGroup, False)
                stil = If(Style Is Nothing, BarButtonStyle.Default, CType(CInt(Style), BarButtonStyle))
                handler = TryCast(Item_Clicked, ItemClickEventHandler)
            End If
            Dim b As New BarButtonItem With {.ButtonStyle = stil}
            Prepare(b, Caption, ID, Icon16, 0, Beschreibung, "", Shortcut, KeyTip, Visibility, Enabled, handler)
            AddToParent(Parent, b, beginG)
            Return b
        End Function

        ''' <summary>Creates a popup menu; the following AddDropDownMenuItem calls fill it.</summary>
        Public Function AddDropDownMenu() As PopupMenu
            _LastDropDownMenu = New PopupMenu With {.Ribbon = _RibbonControl}
            Return _LastDropDownMenu
        End Function

        ''' <summary>Adds an entry to the popup menu created last by AddDropDownMenu.</summary>
        Public Function AddDropDownMenuItem(Caption As String, ID As Integer, Modul As Integer, Icon16 As eIcons16, Beschreibung As String,
                                            Shortcut As Keys, KeyTip As String, Visibility As BarItemVisibility, Enabled As Boolean,
                                            Optional Arg10 As Boolean = False, Optional BeginGroup As Boolean = False,
                                            Optional Style As BarButtonStyle = BarButtonStyle.Default,
                                            Optional Item_Clicked As ItemClickEventHandler = Nothing) As BarButtonItem
            If _LastDropDownMenu Is Nothing Then AddDropDownMenu()
            Dim b As New BarButtonItem With {.ButtonStyle = Style}
            Prepare(b, Caption, ID, Icon16, 0, Beschreibung, "", Shortcut, KeyTip, Visibility, Enabled, Item_Clicked)
            _LastDropDownMenu.ItemLinks.Add(b, BeginGroup)
            Return b
        End Function

        ''' <summary>Adds a submenu to a drop button.</summary>
        Public Function AddDropSubMenu(Parent As BarSubItem, Caption As String, Image As Image, Optional BeginGroup As Boolean = False) As BarSubItem
            Dim s As New BarSubItem With {.Caption = If(Caption, "")}
            s.ImageOptions.Image = Image
            If _RibbonControl IsNot Nothing Then _RibbonControl.Items.Add(s)
            If Parent IsNot Nothing Then Parent.ItemLinks.Add(s, BeginGroup)
            Return s
        End Function

        ''' <summary>Adds a check entry with a free Tag (not registered by id) to a drop button.</summary>
        Public Function AddDropButtonItem(Parent As BarSubItem, Caption As String, Image As Image, Tag As Object, Checked As Boolean,
                                          Item_Clicked As ItemClickEventHandler, Optional BeginGroup As Boolean = False) As BarButtonItem
            Dim b As New BarButtonItem With {.Caption = If(Caption, ""), .Tag = Tag, .ButtonStyle = BarButtonStyle.Check}
            b.ImageOptions.Image = Image
            b.Down = Checked
            If Item_Clicked IsNot Nothing Then AddHandler b.ItemClick, Item_Clicked
            If _RibbonControl IsNot Nothing Then _RibbonControl.Items.Add(b)
            If Parent IsNot Nothing Then Parent.ItemLinks.Add(b, BeginGroup)
            Return b
        End Function

        ''' <summary>Removes all entries of a drop button (and their items from the ribbon and the id registry).</summary>
        Public Sub ClearDropMenuItems(Parent As BarSubItem)
            If Parent Is Nothing Then Exit Sub
            For Each l As BarItemLink In Parent.ItemLinks.Cast(Of BarItemLink).ToList
                If TypeOf l.Item Is BarSubItem Then ClearDropMenuItems(CType(l.Item, BarSubItem))
                For Each ids In _Items.Values
                    ids.Remove(l.Item)
                Next
                If _RibbonControl IsNot Nothing Then _RibbonControl.Items.Remove(l.Item)
            Next
            Parent.ItemLinks.Clear()
        End Sub

        ''' <summary>A drop button with one check entry per style (id = style value); clicks go to Item_Clicked.</summary>
        Public Function AddStyleMenu(Group As RibbonPageGroup, BigButton As Boolean, Item_Clicked As ItemClickEventHandler) As BarSubItem
            Dim s As New BarSubItem
            s.RibbonStyle = If(BigButton, RibbonItemStyles.Large, RibbonItemStyles.SmallWithText)
            Prepare(s, "Erscheinungsbild", 0, eIcons16.None, eIcons32.None, "Wählt das Erscheinungsbild des Programms.", "Erscheinungsbild", Keys.None, "", BarItemVisibility.Always, True, Nothing)
            AddToGroup(Group, s, False)
            For Each st In _Styles
                Dim b As New BarButtonItem With {.ButtonStyle = BarButtonStyle.Check}
                Prepare(b, GetPaletteName(st), CInt(st), 0, 0, "", "", Keys.None, "", BarItemVisibility.Always, True, Item_Clicked)
                s.ItemLinks.Add(b)
            Next
            Return s
        End Function

#End Region

#Region "Captions, editors, tooltips"

        Public Function AddCaption(Group As RibbonPageGroup, Caption As String, ID As Integer, Modul As Integer, Icon32 As eIcons32,
                                   Width As Integer, Beschreibung As String, ScreenTip As String, Shortcut As Keys, KeyTip As String,
                                   Visibility As BarItemVisibility, Enabled As Boolean) As BarStaticItem
            Dim s As New BarStaticItem With {.Width = Width}
            Prepare(s, Caption, ID, 0, 0, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Nothing)
            AddToGroup(Group, s, False)
            Return s
        End Function

        Private Function NewEditItem(Group As RibbonPageGroup, Caption As String, ID As Integer, Edit As RepositoryItem, Width As Integer,
                                     Beschreibung As String, ScreenTip As String, Shortcut As Keys, KeyTip As String,
                                     Visibility As BarItemVisibility, Enabled As Boolean) As BarEditItem
            Dim e As New BarEditItem With {.Edit = Edit}
            If Width > 0 Then e.EditWidth = Width
            If _RibbonControl IsNot Nothing Then _RibbonControl.RepositoryItems.Add(Edit)
            Prepare(e, Caption, ID, 0, 0, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled, Nothing)
            AddToGroup(Group, e, False)
            Return e
        End Function

        ''' <summary>A combo box; ComboBoxAddItem fills it with (id, text) entries, ComboBoxValue reads and selects by id.</summary>
        Public Function AddComboBoxEx(Group As RibbonPageGroup, Caption As String, ID As Integer, Modul As Integer,
                                      Optional Icon32 As eIcons32 = 0, Optional Width As Integer = 150,
                                      Optional Beschreibung As String = "", Optional ScreenTip As String = "",
                                      Optional Visibility As BarItemVisibility = BarItemVisibility.Always,
                                      Optional Enabled As Boolean = True) As BarEditItem
            Dim r As New RepositoryItemComboBox
            r.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            Return NewEditItem(Group, Caption, ID, r, Width, Beschreibung, ScreenTip, Keys.None, "", Visibility, Enabled)
        End Function

        Public Sub ComboBoxClear(Combo As BarEditItem)
            Dim r As RepositoryItemComboBox = TryCast(Combo?.Edit, RepositoryItemComboBox)
            If r Is Nothing Then Exit Sub
            r.Items.Clear()
            Combo.EditValue = Nothing
        End Sub

        Public Sub ComboBoxAddItem(Combo As BarEditItem, ID As Integer, Text As String)
            Dim r As RepositoryItemComboBox = TryCast(Combo?.Edit, RepositoryItemComboBox)
            If r Is Nothing Then Exit Sub
            r.Items.Add(New ComboBoxItem(Text, ID.ToString))
        End Sub

        ''' <summary>The id of the selected entry (0 when none); setting selects the entry with that id (none if absent).</summary>
        Public Property ComboBoxValue(Combo As BarEditItem) As Integer
            Get
                Dim c As ComboBoxItem = TryCast(Combo?.EditValue, ComboBoxItem)
                If c Is Nothing Then Return 0
                Return CInt(Val(c.Value))
            End Get
            Set(value As Integer)
                Dim r As RepositoryItemComboBox = TryCast(Combo?.Edit, RepositoryItemComboBox)
                If r Is Nothing Then Exit Property
                Combo.EditValue = r.Items.OfType(Of ComboBoxItem).FirstOrDefault(Function(c) CInt(Val(c.Value)) = value)
            End Set
        End Property

        ''' <summary>A colour picker with a start colour (EditValue is a Color).</summary>
        Public Function AddColorButtonCombo(Group As RibbonPageGroup, Caption As String, ID As Integer, Modul As Integer, Color As Color,
                                            Icon32 As eIcons32, Beschreibung As String, KeyTip As String, Shortcut As Keys, ScreenTip As String,
                                            Visibility As BarItemVisibility, Enabled As Boolean, Optional Width As Integer = 140) As BarEditItem
            Dim e As BarEditItem = NewEditItem(Group, Caption, ID, New RepositoryItemColorPickEdit, Width, Beschreibung, ScreenTip, Shortcut, KeyTip, Visibility, Enabled)
            e.EditValue = Color
            Return e
        End Function

        Public Function AddColorButton(Group As RibbonPageGroup, Caption As String, ID As Integer, Modul As Integer, Color As Color,
                                       Icon32 As eIcons32, Beschreibung As String, KeyTip As String, Shortcut As Keys, ScreenTip As String,
                                       Visibility As BarItemVisibility, Enabled As Boolean) As BarEditItem
            Return AddColorButtonCombo(Group, Caption, ID, Modul, Color, Icon32, Beschreibung, KeyTip, Shortcut, ScreenTip, Visibility, Enabled, 0)
        End Function

        ''' <summary>Sets the tooltip (title, text, shortcut) of an item.</summary>
        Public Sub AddToolTip(Item As BarItem, Title As String, Modul As Integer, Icon32 As eIcons32, Beschreibung As String,
                              Optional Fusszeile As String = "", Optional Shortcut As Keys = Keys.None)
            If Item Is Nothing Then Exit Sub
            Dim text As String = If(Beschreibung, "")
            If Shortcut <> Keys.None Then text &= If(text = "", "", vbCrLf) & "(" & New BarShortcut(Shortcut).ToString & ")"
            If Not String.IsNullOrEmpty(Fusszeile) Then text &= If(text = "", "", vbCrLf) & Fusszeile
            Item.SuperTip = MakeSuperTip(Title, text)
            If Icon32 <> 0 AndAlso Item.SuperTip IsNot Nothing Then
                Dim t = Item.SuperTip.Items.OfType(Of ToolTipItem).FirstOrDefault
                If t IsNot Nothing Then t.Image = _Res.GetImage(Icon32)
            End If
        End Sub

        ''' <summary>Replaces the tooltip of a status-bar cell by one with the text.</summary>
        Public Sub AddTooltipToStatusBarItem(Item As BarStaticItem, Text As String)
            If Item Is Nothing Then Exit Sub
            Item.SuperTip = MakeSuperTip("", Text)
        End Sub

#End Region

    End Class

End Namespace
