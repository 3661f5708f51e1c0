' Shows the layers of a clsMapLayers collection as a flat tree list with check boxes, and turns
' user actions into events without changing the layers itself. RefreshGrid builds one node per
' layer and stores the layer key in the node Tag. Every handler maps nodes back to keys through
' NodeKey. Check boxes, the context menu, double-click and drag-and-drop raise Layer_SetVisible,
' Layer_ChangePosition, Layer_Remove and the other events. The order and list of rows only change
' when RefreshGrid runs again. Application must be set before a context menu exists, and
' _IsLoading mutes the tree handlers while the grid is rebuilt.
Imports System.Collections.Generic

Partial Public Class NavBarKarte
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

#Region "Eigenschaften"
    ''' <summary>
    ''' Supplies the icons for the menu, the fallback node image and the AppType value that gates
    ''' reordering. CreateMenuItem, ShowContextMenu and RefreshGrid (for layers without an image)
    ''' use it without a null check.
    ''' </summary>
    Private _App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication
    ''' <summary>
    ''' Source of all rows. RefreshGrid, ShowContextMenu and DragDrop return early while it is
    ''' Nothing, and IstDatenlayer then answers False.
    ''' </summary>
    Private _MapLayers As NORNERIO.MultiBaseCS.BaseClasses.clsMapLayers

    ''' <summary>
    ''' When False, the zoom item is hidden. The attribute-table item is then hidden too, whatever
    ''' the AppType.
    ''' </summary>
    Public Property IsForWebTileMap As Boolean

    ''' <summary>
    ''' Assigning does not redraw the tree; RefreshGrid has to be called afterwards.
    ''' </summary>
    Public Property MapLayers As NORNERIO.MultiBaseCS.BaseClasses.clsMapLayers
        Get
            Return _MapLayers
        End Get
        Set(ByVal value As NORNERIO.MultiBaseCS.BaseClasses.clsMapLayers)
            _MapLayers = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is ignored and keeps the previous application. Each non-null assignment builds a new
    ''' menu, because the item icons come from this application's resources.
    ''' </summary>
    Public Property Application As NORNERIO.MultiBaseCS.BaseClasses.clsApplication
        Get
            Return _App
        End Get
        Set(ByVal value As NORNERIO.MultiBaseCS.BaseClasses.clsApplication)
            If value Is Nothing Then Return
            _App = value
            BuildContextMenu()
        End Set
    End Property

    Public ReadOnly Property SelectedLayerCount As Integer
        Get
            Return treeLayers.Selection.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns "" when no row or several rows are selected, so callers needing all keys must use
    ''' SelectedLayers.
    ''' </summary>
    Public ReadOnly Property SelectedLayer As String
        Get
            If treeLayers.Selection.Count <> 1 Then Return ""
            Return NodeKey(treeLayers.Selection(0))
        End Get
    End Property

    ''' <summary>
    ''' Keys in the order of the tree's Selection collection. A new list is built on every read, so
    ''' changing it does not affect the tree.
    ''' </summary>
    Public ReadOnly Property SelectedLayers As List(Of String)
        Get
            Dim lst As New List(Of String)
            For Each nd As DevExpress.XtraTreeList.Nodes.TreeListNode In treeLayers.Selection
                lst.Add(NodeKey(nd))
            Next
            Return lst
        End Get
    End Property
#End Region

#Region "Initialisierung"
    ''' <summary>
    ''' True while RefreshGrid sets Checked and the selection on new nodes, so those changes raise
    ''' neither Layer_SetVisible nor Layer_SelectionChanged.
    ''' </summary>
    Private _IsLoading As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard. Selection.Add inside the SelectionChanged handler fires SelectionChanged
    ''' again, and this flag stops the nested call from reselecting once more.
    ''' </summary>
    Private _AuswahlWirdNachgezogen As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' Each check box mirrors a layer's IsVisible. Editing is off so a click on a caption opens
        ' no editor. Multi-select lets visibility and removal act on several rows. AllowDrop is
        ' needed for the DragOver/DragDrop reordering below.
        With treeLayers
            .OptionsView.ShowCheckBoxes = True
            .OptionsBehavior.Editable = False
            .OptionsSelection.MultiSelect = True
            .AllowDrop = True
            .OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.RowFullFocus
            .OptionsSelection.EnableAppearanceFocusedCell = False
        End With

        AddHandler treeLayers.CustomDrawNodeCheckBox, AddressOf treeLayers_CustomDrawNodeCheckBox
        AddHandler treeLayers.AfterCheckNode, AddressOf treeLayers_AfterCheckNode
        AddHandler treeLayers.SelectionChanged, AddressOf treeLayers_SelectionChanged
        AddHandler treeLayers.DoubleClick, AddressOf treeLayers_DoubleClick
        AddHandler treeLayers.MouseDown, AddressOf treeLayers_MouseDown
        AddHandler treeLayers.MouseMove, AddressOf treeLayers_MouseMove
        AddHandler treeLayers.MouseUp, AddressOf treeLayers_MouseUp
        AddHandler treeLayers.DragOver, AddressOf treeLayers_DragOver
        AddHandler treeLayers.DragDrop, AddressOf treeLayers_DragDrop
    End Sub

    ''' <summary>
    ''' The Tag holds the layer key written by RefreshGrid. A missing node or Tag yields "", so
    ''' callers test for "" rather than Nothing.
    ''' </summary>
    Private Function NodeKey(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode) As String
        If node Is Nothing OrElse node.Tag Is Nothing Then Return ""
        Return CStr(NORNERIO.Standard.Components.clsGlobalFunctions.NZ(node.Tag.ToString, ""))
    End Function

    ''' <summary>
    ''' True only for an existing layer flagged IsWMS. Such rows cannot be dragged or opened by
    ''' double-click, get no single-layer menu commands, and bound how far a row may move up.
    ''' </summary>
    Private Function IstDatenlayer(ByVal LayerKey As String) As Boolean
        If _MapLayers Is Nothing OrElse String.IsNullOrWhiteSpace(LayerKey) Then Return False
        Dim lay As NORNERIO.MultiBaseCS.BaseClasses.clsMapLayer = _MapLayers.Layer(LayerKey)
        Return lay IsNot Nothing AndAlso lay.IsWMS
    End Function

    ''' <summary>
    ''' Rebuilds nodes and images in collection order, so tree row i, image index i and
    ''' _MapLayers.Layer(i) coincide; for example, the third layer becomes row 2 with image index 2.
    ''' BeginUnboundLoad/EndUnboundLoad batch the node creation.
    ''' </summary>
    Public Sub RefreshGrid()
        If _MapLayers Is Nothing Then Return
        _IsLoading = True

        treeLayers.BeginUnboundLoad()
        treeLayers.ClearNodes()
        imgLayers.Images.Clear()

        For i = 0 To _MapLayers.Count - 1
            Dim lay As NORNERIO.MultiBaseCS.BaseClasses.clsMapLayer = _MapLayers.Layer(i)

            Dim nd As DevExpress.XtraTreeList.Nodes.TreeListNode = treeLayers.AppendNode(New Object() {lay.Caption}, Nothing)
            nd.Tag = lay.Key
            nd.Checked = lay.IsVisible
            Dim img = lay.Image
            ' A layer without its own image gets a generic icon from _App, so Application must be
            ' set before refreshing whenever any layer lacks an image.
            If img Is Nothing Then
                img = _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.eImWMSNone)
            End If
            imgLayers.Images.Add(img)
            nd.ImageIndex = imgLayers.Images.Count - 1
            nd.SelectImageIndex = nd.ImageIndex
        Next
        treeLayers.EndUnboundLoad()

        ' ClearNodes dropped the old selection, and the nodes are new objects, so the selection is
        ' restored by key. If that does not leave exactly one row selected, row 0 is selected
        ' instead.
        SetSelectedLayer(_LastSelectedLayerKey)
        If treeLayers.Nodes.Count > 0 AndAlso SelectedLayer = "" Then
            treeLayers.FocusedNode = treeLayers.Nodes(0)
            treeLayers.Selection.Clear()
            treeLayers.Selection.Add(treeLayers.Nodes(0))
        End If
        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Compares trimmed, lower-cased keys, so "Roads " matches "roads". The first match wins, and
    ''' an unknown key leaves the current selection untouched.
    ''' </summary>
    Public Sub SetSelectedLayer(ByVal LayerKey As String)
        If treeLayers.Nodes.Count = 0 Then Return
        For Each nd As DevExpress.XtraTreeList.Nodes.TreeListNode In treeLayers.Nodes
            If NodeKey(nd).Trim.ToLower = LayerKey.Trim.ToLower Then
                treeLayers.FocusedNode = nd
                treeLayers.Selection.Clear()
                treeLayers.Selection.Add(nd)
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "Kontextmenü Unterstützung"
    ''' <summary>
    ''' Stored in DXMenuItem.Tag. Menu_Clicked dispatches on these values and MenuItem looks items
    ''' up by them, so each must be unique.
    ''' </summary>
    Private Const cMenu_Layer_Visible_On As Integer = 2001
    Private Const cMenu_Layer_Visible_Off As Integer = 2002
    Private Const cMenu_Layer_Remove As Integer = 2003
    Private Const cMenu_Layer_Properties As Integer = 2004
    Private Const cMenu_Layer_Top As Integer = 2005
    Private Const cMenu_Layer_Up As Integer = 2006
    Private Const cMenu_Layer_Down As Integer = 2007
    Private Const cMenu_Layer_Bottom As Integer = 2008
    Private Const cMenu_Layer_Zoom As Integer = 2010
    Private Const cMenu_Layer_ShowTable As Integer = 2011

    Private _ctxMenu As DevExpress.Utils.Menu.DXPopupMenu
    ''' <summary>
    ''' Key of the row under the last right-click, or "" when empty space was clicked. Single-layer
    ''' commands act on this key, not on whatever is selected at click time.
    ''' </summary>
    Private _ContextMenuLayerKey As String = ""
    ''' <summary>
    ''' First selected key from the last SelectionChanged; RefreshGrid uses it to restore the
    ''' selection after a rebuild.
    ''' </summary>
    Private _LastSelectedLayerKey As String = ""
    ''' <summary>
    ''' Set on a left MouseDown, consumed by the first MouseMove with the left button held, and
    ''' cleared on MouseUp. Nothing means no drag is pending.
    ''' </summary>
    Private _DragNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing

    ''' <summary>
    ''' Only creates the items. Their Visible and Enabled states are set before each popup in
    ''' ShowContextMenu. The True beginGroup flags start new groups at top, zoom, table and
    ''' properties.
    ''' </summary>
    Private Sub BuildContextMenu()
        If _App Is Nothing Then Return
        _ctxMenu = New DevExpress.Utils.Menu.DXPopupMenu
        _ctxMenu.Items.Add(CreateMenuItem("Layer einschalten", cMenu_Layer_Visible_On, NORNERIO.Standard.RessourcenFiles.eIcons16.eImLayerEin, False, "Zeigt die markierten Layer in der Karte."))
        _ctxMenu.Items.Add(CreateMenuItem("Layer ausschalten", cMenu_Layer_Visible_Off, NORNERIO.Standard.RessourcenFiles.eIcons16.eImLayerAus, False, "Blendet die markierten Layer aus; sie bleiben in der Liste."))
        _ctxMenu.Items.Add(CreateMenuItem("Layer nach ganz oben", cMenu_Layer_Top, NORNERIO.Standard.RessourcenFiles.eIcons16.eImLayerLiSeitSchnell, True, "Zeichnet den Layer über allen anderen."))
        _ctxMenu.Items.Add(CreateMenuItem("Layer nach oben", cMenu_Layer_Up, NORNERIO.Standard.RessourcenFiles.eIcons16.eImLayerLiSeitLangsam, False, "Rückt den Layer eine Stufe nach oben."))
        _ctxMenu.Items.Add(CreateMenuItem("Layer nach unten", cMenu_Layer_Down, NORNERIO.Standard.RessourcenFiles.eIcons16.eImLayerRechtsSeitLangsam, False, "Rückt den Layer eine Stufe nach unten."))
        _ctxMenu.Items.Add(CreateMenuItem("Layer nach ganz unten", cMenu_Layer_Bottom, NORNERIO.Standard.RessourcenFiles.eIcons16.eImLayerRechtsSeitSchnell, False, "Zeichnet den Layer unter allen anderen."))
        _ctxMenu.Items.Add(CreateMenuItem("Auf Layer zoomen", cMenu_Layer_Zoom, NORNERIO.Standard.RessourcenFiles.eIcons16.eImZoomLayer, True, "Zeigt den ganzen Layer im Kartenausschnitt."))
        _ctxMenu.Items.Add(CreateMenuItem("Layer entfernen", cMenu_Layer_Remove, NORNERIO.Standard.RessourcenFiles.eIcons16.eImLayerEntfernen, False, "Nimmt die markierten Layer aus der Karte - nach einer Rückfrage."))
        _ctxMenu.Items.Add(CreateMenuItem("Attributtabelle anzeigen", cMenu_Layer_ShowTable, NORNERIO.Standard.RessourcenFiles.eIcons16.eImTabelle, True, "Zeigt die Sachdaten der Objekte des Layers als Tabelle."))
        _ctxMenu.Items.Add(CreateMenuItem("Eigenschaften", cMenu_Layer_Properties, NORNERIO.Standard.RessourcenFiles.eIcons16.eImEigenschaftenBlatt, True, "Farben, Symbole und Transparenz des Layers."))
    End Sub

    ''' <summary>
    ''' All items share Menu_Clicked; the integer tag tells the commands apart. A tooltip is
    ''' attached only when the hint text is non-empty.
    ''' </summary>
    Private Function CreateMenuItem(ByVal caption As String, ByVal tag As Integer, ByVal image As NORNERIO.Standard.RessourcenFiles.eIcons16, ByVal beginGroup As Boolean, ByVal hinweis As String) As DevExpress.Utils.Menu.DXMenuItem
        Dim mi As New DevExpress.Utils.Menu.DXMenuItem(caption, AddressOf Menu_Clicked)
        mi.Tag = tag
        mi.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(image)
        mi.BeginGroup = beginGroup
        If hinweis <> "" Then
            mi.SuperTip = New DevExpress.Utils.SuperToolTip
            mi.SuperTip.Items.Add(hinweis)
        End If
        Return mi
    End Function

    ''' <summary>
    ''' Linear search by tag that returns Nothing when absent. ShowContextMenu dereferences the
    ''' result directly, so every tag it uses must have been added by BuildContextMenu.
    ''' </summary>
    Private Function MenuItem(ByVal tag As Integer) As DevExpress.Utils.Menu.DXMenuItem
        For Each item In _ctxMenu.Items
            Dim mi = TryCast(item, DevExpress.Utils.Menu.DXMenuItem)
            If mi IsNot Nothing AndAlso mi.Tag IsNot Nothing AndAlso CInt(mi.Tag) = tag Then Return mi
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Recomputes visibility and enabled state before every popup from the current selection and
    ''' _ContextMenuLayerKey.
    ''' </summary>
    Private Sub ShowContextMenu(ByVal location As Point)
        If _ctxMenu Is Nothing OrElse _MapLayers Is Nothing Then Return
        Dim IsAdmin As Boolean = _App.Version.AppType > 200
        ' A layer counts as known only if a row was hit and exactly one row is selected. IsWMS
        ' layers count as unknown, which disables properties, zoom, table and all four move
        ' commands.
        Dim LayerKnown As Boolean = _ContextMenuLayerKey.Trim <> "" AndAlso SelectedLayerCount = 1
        If IstDatenlayer(_ContextMenuLayerKey) Then LayerKnown = False
        ' With one layer or none there is nothing to reorder.
        Dim isNotWeightedLayer = If(_MapLayers.Count <= 1, False, LayerKnown)
        Dim tlPosCurrent As Integer = -1
        Dim tlPosFirstDataLayer As Integer = -1
        ' Example: rows 0 and 1 are IsWMS and rows 2 to 4 are not, so tlPosFirstDataLayer is 2. A
        ' right-click on row 3 allows both up (3 > 2) and down (3 < 4). On row 2, up is disabled,
        ' so no row moves above the leading IsWMS rows.
        For i = 0 To treeLayers.Nodes.Count - 1
            If tlPosFirstDataLayer < 0 AndAlso Not IstDatenlayer(NodeKey(treeLayers.Nodes(i))) Then tlPosFirstDataLayer = i
            If NodeKey(treeLayers.Nodes(i)).Trim.ToLower = _ContextMenuLayerKey.Trim.ToLower Then tlPosCurrent = i
        Next

        Dim kannHoehergestellt As Boolean = isNotWeightedLayer AndAlso tlPosCurrent > tlPosFirstDataLayer
        Dim kannTieferGestellt As Boolean = isNotWeightedLayer AndAlso tlPosCurrent >= 0 AndAlso tlPosCurrent < treeLayers.Nodes.Count - 1
        Dim hatAusgeblendete As Boolean = False
        Dim hatEingeblendete As Boolean = False

        ' A mixed selection sets both flags and enables both show and hide.
        For Each nd As DevExpress.XtraTreeList.Nodes.TreeListNode In treeLayers.Selection
            If nd.Checked Then
                hatEingeblendete = True
            Else
                hatAusgeblendete = True
            End If
        Next

        ' The four move items appear only when AppType exceeds 200, the same threshold MouseDown
        ' uses to allow dragging.
        MenuItem(cMenu_Layer_Top).Visible = IsAdmin
        MenuItem(cMenu_Layer_Up).Visible = IsAdmin
        MenuItem(cMenu_Layer_Down).Visible = IsAdmin
        MenuItem(cMenu_Layer_Bottom).Visible = IsAdmin
        MenuItem(cMenu_Layer_ShowTable).Visible = IsAdmin AndAlso IsForWebTileMap
        MenuItem(cMenu_Layer_Zoom).Visible = IsForWebTileMap

        MenuItem(cMenu_Layer_Top).Enabled = kannHoehergestellt
        MenuItem(cMenu_Layer_Up).Enabled = kannHoehergestellt
        MenuItem(cMenu_Layer_Down).Enabled = kannTieferGestellt
        MenuItem(cMenu_Layer_Bottom).Enabled = kannTieferGestellt

        MenuItem(cMenu_Layer_Properties).Enabled = LayerKnown
        MenuItem(cMenu_Layer_Zoom).Enabled = LayerKnown
        MenuItem(cMenu_Layer_ShowTable).Enabled = LayerKnown
        ' Removal works on the whole selection and, unlike the single-layer commands, also accepts
        ' IsWMS rows.
        MenuItem(cMenu_Layer_Remove).Enabled = SelectedLayerCount > 0

        MenuItem(cMenu_Layer_Visible_Off).Enabled = hatEingeblendete
        MenuItem(cMenu_Layer_Visible_On).Enabled = hatAusgeblendete

        _ctxMenu.ShowPopup(treeLayers, location)
    End Sub

    ''' <summary>
    ''' Tree row 0 is the top layer. Moves are raised as positions on the collection scale, where 0
    ''' is the bottom (last row) and Count-1 the top (row 0).
    ''' </summary>
    Private Sub Menu_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim clickedItem = TryCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        If clickedItem Is Nothing OrElse clickedItem.Tag Is Nothing Then Return

        Select Case CInt(clickedItem.Tag)
            Case cMenu_Layer_Bottom
                If _ContextMenuLayerKey.Trim = "" Then Return
                RaiseEvent Layer_ChangePosition(_ContextMenuLayerKey, 0)
            Case cMenu_Layer_Top
                If _ContextMenuLayerKey.Trim = "" Then Return
                RaiseEvent Layer_ChangePosition(_ContextMenuLayerKey, _MapLayers.Count - 1)
            Case cMenu_Layer_Down
                If _ContextMenuLayerKey.Trim = "" Then Return
                ' Example: with Count 5 and PositionIndex 1, i is 3, so Down raises 2 and Up
                ' raises 4.
                Dim i = _MapLayers.Count - 1 - _MapLayers.PositionIndex(_ContextMenuLayerKey)
                RaiseEvent Layer_ChangePosition(_ContextMenuLayerKey, i - 1)
            Case cMenu_Layer_Up
                If _ContextMenuLayerKey.Trim = "" Then Return
                Dim i = _MapLayers.Count - 1 - _MapLayers.PositionIndex(_ContextMenuLayerKey)
                RaiseEvent Layer_ChangePosition(_ContextMenuLayerKey, i + 1)
            Case cMenu_Layer_Properties
                If _ContextMenuLayerKey.Trim = "" Then Return
                RaiseEvent Layer_OpenProperties(_ContextMenuLayerKey)
            Case cMenu_Layer_Remove
                ' Removal and visibility use SelectedLayers at click time. After a right-click on
                ' a row, that is the clicked row only.
                If Not EntfernenBestaetigt() Then Return
                RaiseEvent Layer_Remove(SelectedLayers)
            Case cMenu_Layer_Visible_Off
                RaiseEvent Layer_SetVisible(SelectedLayers, False)
            Case cMenu_Layer_Visible_On
                RaiseEvent Layer_SetVisible(SelectedLayers, True)
            Case cMenu_Layer_Zoom
                If _ContextMenuLayerKey.Trim = "" Then Return
                RaiseEvent Layer_Zoom(_ContextMenuLayerKey)
            Case cMenu_Layer_ShowTable
                If _ContextMenuLayerKey.Trim = "" Then Return
                RaiseEvent Layer_ShowTable(_ContextMenuLayerKey)
        End Select
    End Sub

    ''' <summary>
    ''' The second button (No) is the default, so Enter declines, and only Yes returns True. One
    ''' selected row shows its caption in German quotation marks; several show the count, for
    ''' example "3 Layer aus der Karte entfernen?".
    ''' </summary>
    Private Function EntfernenBestaetigt() As Boolean
        Dim Text As String
        If treeLayers.Selection.Count = 1 Then
            Text = "Layer „" & treeLayers.Selection(0).GetDisplayText(0) & ChrW(&H201C) & " aus der Karte entfernen?"
        Else
            Text = treeLayers.Selection.Count & " Layer aus der Karte entfernen?"
        End If

        Return NORNERIO.Standard.Controls.DevEx.clsTaskDialog.ZeigeMeldung(Me, "Layer entfernen?", Text, _App.Version.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes
    End Function
#End Region

#Region "TreeList Ereignisse"
    ''' <summary>
    ''' Raised per user toggle with the state read from CheckState, and muted while RefreshGrid sets
    ''' the initial checks.
    ''' </summary>
    Private Sub treeLayers_AfterCheckNode(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.NodeEventArgs)
        If _IsLoading Then Return
        Dim lk = NodeKey(e.Node)
        If lk = "" Then Return
        RaiseEvent Layer_SetVisible(New List(Of String) From {lk}, e.Node.CheckState = CheckState.Checked)
    End Sub

    Private Sub treeLayers_CustomDrawNodeCheckBox(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.CustomDrawNodeCheckBoxEventArgs)
        e.Info.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center
    End Sub

    ''' <summary>
    ''' Keeps at least one row selected. If the selection empties, the focused row, or else row 0,
    ''' is reselected under the re-entrancy guard.
    ''' </summary>
    Private Sub treeLayers_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _IsLoading Then Return
        If treeLayers.Selection.Count = 0 AndAlso Not _AuswahlWirdNachgezogen Then
            Dim fokusiert = treeLayers.FocusedNode
            If fokusiert Is Nothing AndAlso treeLayers.Nodes.Count > 0 Then fokusiert = treeLayers.Nodes(0)
            If fokusiert IsNot Nothing Then
                Try
                    _AuswahlWirdNachgezogen = True
                    treeLayers.FocusedNode = fokusiert
                    treeLayers.Selection.Add(fokusiert)
                Finally
                    _AuswahlWirdNachgezogen = False
                End Try
            End If
        End If

        ' Records the first selected key, so RefreshGrid can restore it after the next rebuild.
        If SelectedLayers.Count > 0 Then _LastSelectedLayerKey = SelectedLayers(0)
        RaiseEvent Layer_SelectionChanged()
    End Sub

    ''' <summary>
    ''' Opens properties for the row under the pointer. Empty space and IsWMS rows are ignored. When
    ''' the arguments carry no mouse position, the current cursor position is used.
    ''' </summary>
    Private Sub treeLayers_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim margs = TryCast(e, MouseEventArgs)
        Dim location = If(margs IsNot Nothing, margs.Location, treeLayers.PointToClient(Cursor.Position))
        Dim hit = treeLayers.CalcHitInfo(location)
        If hit.Node Is Nothing Then Return
        Dim lk = NodeKey(hit.Node)
        If lk = "" OrElse IstDatenlayer(lk) Then Return
        RaiseEvent Layer_OpenProperties(lk)
    End Sub

    ''' <summary>
    ''' Dragging is armed only when AppType exceeds 200 or no application is set, and never for
    ''' IsWMS rows.
    ''' </summary>
    Private Sub treeLayers_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If _App IsNot Nothing AndAlso _App.Version.AppType <= 200 Then Return
            Dim hit = treeLayers.CalcHitInfo(e.Location)
            _DragNode = hit.Node
            If IstDatenlayer(NodeKey(_DragNode)) Then _DragNode = Nothing
        End If
    End Sub

    ''' <summary>
    ''' DoDragDrop blocks until the drop or cancel completes. Clearing _DragNode afterwards stops a
    ''' second drag from starting during the same press.
    ''' </summary>
    Private Sub treeLayers_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _DragNode IsNot Nothing Then
            treeLayers.DoDragDrop(_DragNode, DragDropEffects.Move)
            _DragNode = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A right-click selects the hit row alone, so SelectedLayers and _ContextMenuLayerKey agree.
    ''' On empty space the selection is kept, the key stays "", and the menu still opens.
    ''' </summary>
    Private Sub treeLayers_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        _DragNode = Nothing
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim hit = treeLayers.CalcHitInfo(e.Location)
            _ContextMenuLayerKey = ""
            If hit.Node IsNot Nothing Then
                treeLayers.FocusedNode = hit.Node
                treeLayers.Selection.Clear()
                treeLayers.Selection.Add(hit.Node)
                _ContextMenuLayerKey = NodeKey(hit.Node)
            End If
            ShowContextMenu(e.Location)
        End If
    End Sub

    ''' <summary>
    ''' Only payloads carrying a TreeListNode are accepted as a move.
    ''' </summary>
    Private Sub treeLayers_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        If e.Data.GetDataPresent(GetType(DevExpress.XtraTreeList.Nodes.TreeListNode)) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' The dragged node carries the source key. The drop target's row index is mirrored into the
    ''' collection scale: with Count 5, a drop on row 1 raises 3. A drop below the last row targets
    ''' the last row and raises 0 when the tree and the collection have the same size.
    ''' </summary>
    Private Sub treeLayers_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim quelle = TryCast(e.Data.GetData(GetType(DevExpress.XtraTreeList.Nodes.TreeListNode)), DevExpress.XtraTreeList.Nodes.TreeListNode)
        If quelle Is Nothing Then Return
        Dim lk = NodeKey(quelle)
        If lk = "" OrElse _MapLayers Is Nothing Then Return

        Dim pt = treeLayers.PointToClient(New Point(e.X, e.Y))
        Dim hit = treeLayers.CalcHitInfo(pt)
        Dim tlPos As Integer
        If hit.Node IsNot Nothing Then
            tlPos = treeLayers.Nodes.IndexOf(hit.Node)
        Else
            tlPos = treeLayers.Nodes.Count - 1
        End If
        If tlPos < 0 Then Return
        RaiseEvent Layer_ChangePosition(lk, _MapLayers.Count - 1 - tlPos)
    End Sub
#End Region

#Region "Ereignisse"
    Public Event Layer_SelectionChanged()
    Public Event Layer_OpenProperties(ByVal LayerKey As String)
    Public Event Layer_Remove(ByVal LayerKeys As List(Of String))
    Public Event Layer_SetVisible(ByVal LayerKeys As List(Of String), ByVal NewVisibleStatus As Boolean)
    ''' <summary>
    ''' NewPosition is on the collection scale, where 0 is the bottom row and Count-1 the top row.
    ''' Menu_Clicked and DragDrop both convert tree rows into this scale before raising.
    ''' </summary>
    Public Event Layer_ChangePosition(ByVal LayerKey As String, ByVal NewPosition As Integer)
    Public Event Layer_Zoom(ByVal LayerKey As String)
    Public Event Layer_ShowTable(ByVal LayerKey As String)
#End Region

End Class
