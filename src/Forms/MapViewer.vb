' Map drawing shared by OverViewMap, MapView and ctlExportMap: point and line layers in WGS84 on a panel
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.RessourcenFiles

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

''' <summary>One drawn layer: points (observations or places) and lines (geometries) in WGS84.</summary>
Public Class clsMapLayerData
    ''' <summary>
    ''' A single drawn point: X and Y are WGS84 degrees with Y growing upwards on screen, Jahr is
    ''' handed to the layer's PointStyle, Key is what PointClicked reports, and Label is drawn
    ''' beside the point only while the layer's IsLabelFeatures is set.
    ''' </summary>
    Public Class clsPoint
        Public X As Double, Y As Double, Jahr As Integer, Key As String, Label As String
    End Class
    ''' <summary>
    ''' Layer lookups by this key ignore case, so "Arten" and "arten" name the same layer; it is
    ''' also the Title when nothing else is set.
    ''' </summary>
    Public Property Key As String = ""
    Public Property Visible As Boolean = True
    ''' <summary>Draw the labels of the points / a dot at the centre of each geometry.</summary>
    Public Property IsLabelFeatures As Boolean
    Public Property IsShowCenterPoints As Boolean
    Public Property LabelFontSize As Single = 8
    ''' <summary>
    ''' Points are drawn in list order, so later points cover earlier ones; the click test in
    ''' OnMouseUp walks the same order and the first hit wins.
    ''' </summary>
    Public ReadOnly Property Points As New List(Of clsPoint)
    ''' <summary>
    ''' Each array is one polyline in degrees. An array with a single point is not drawn as a line,
    ''' but it still counts towards the extent and can get a centre dot.
    ''' </summary>
    Public ReadOnly Property Lines As New List(Of PointF())
    ''' <summary>
    ''' This is the text listed by MapLayers; subclasses may replace it.
    ''' </summary>
    Public Overridable ReadOnly Property Title As String
        Get
            Return Key
        End Get
    End Property
    ''' <summary>Colour and size (pixels) of a point of this year.</summary>
    Public Overridable Function PointStyle(Jahr As Integer) As (Farbe As Color, Groesse As Integer)
        Return (Color.Red, 10)
    End Function
    ''' <summary>
    ''' Polylines are drawn with a 2 pixel pen in this colour.
    ''' </summary>
    Public Property LineColor As Color = Color.Blue

    ''' <summary>
    ''' An enum value missing from this table is drawn red, because ToColor falls back to red.
    ''' </summary>
    Private Shared ReadOnly Farben As New Dictionary(Of eFundpunkte, Color) From {
        {eFundpunkte.Blau_dunkel, Color.DarkBlue}, {eFundpunkte.Blau_hell, Color.DeepSkyBlue}, {eFundpunkte.Rot_hell, Color.Red},
        {eFundpunkte.Schwarz, Color.Black}, {eFundpunkte.Grau_dunkel, Color.DimGray}, {eFundpunkte.Gruen, Color.Green},
        {eFundpunkte.Orange, Color.Orange}, {eFundpunkte.Rot_dunkel, Color.DarkRed}, {eFundpunkte.Violett, Color.Violet},
        {eFundpunkte.Grau_hell, Color.LightGray}, {eFundpunkte.Saxony_green, Color.ForestGreen}}

    Public Shared Function ToColor(f As eFundpunkte) As Color
        Return If(Farben.ContainsKey(f), Farben(f), Color.Red)
    End Function

    ''' <summary>
    ''' The enum value is used as an index into the pixel table. For example, 0 gives 8 px, 3 gives
    ''' 14 px and 10 gives 36 px, while any value outside 0 to 10 gives 10 px.
    ''' </summary>
    Public Shared Function ToPixel(s As eFundpunkteSize) As Integer
        Dim px = {8, 10, 12, 14, 16, 18, 20, 24, 28, 32, 36}
        Return If(s >= 0 AndAlso s <= 10, px(s), 10)
    End Function
End Class

''' <summary>Panel drawing the visible layers, fitted to their extent; wheel zooms, dragging pans, a click on a point raises PointClicked.</summary>
Public Class MapViewer
    Inherits UserControl

    Public Enum eMapFunction
        MapFunction_Select
        MapFunction_Zoom
        MapFunction_ZoomInCover
        MapFunction_Pan
        MapFunction_DrawRectangle
        MapFunction_DrawPolygon
    End Enum

    ''' <summary>
    ''' Raised on a short click (under 4 px of movement) within 6 px of a drawn point. MapClicked is
    ''' then not raised.
    ''' </summary>
    Public Event PointClicked(Key As String)
    ''' <summary>A click beside the points, in WGS84 degrees.</summary>
    Public Event MapClicked(X As Double, Y As Double)

    ''' <summary>
    ''' List order is drawing order: index 0 is painted first and lies underneath. The click test
    ''' walks the list backwards, so the topmost layer wins. Subclasses add to the list directly.
    ''' </summary>
    Protected ReadOnly Layers As New List(Of clsMapLayerData)
    Public Property Application As clsApplication
    Public Property IsShowRaster As Boolean
    Public Property MapFunction As eMapFunction = eMapFunction.MapFunction_Select
    Public Property Caption_Text As String = ""
    ''' <summary>
    ''' _Zoom multiplies the scale that fits the extent, _Offset is a pan in pixels, _DragStart
    ''' holds the mouse-down position until mouse-up, and _Mouse is the last mouse position in
    ''' degrees.
    ''' </summary>
    Private _Zoom As Double = 1, _Offset As PointF, _DragStart As Point?, _Mouse As PointF?
    ''' <summary>Shows the WGS84 coordinates under the mouse.</summary>
    Public Property IsShowKoordinate As Boolean
    ''' <summary>Mouse button of the click that raised PointClicked or MapClicked.</summary>
    Protected Property ClickButton As MouseButtons

    Public Sub New()
        ' Double buffering paints into an off-screen buffer. This matters because every mouse move
        ' repaints the whole map while coordinates are shown.
        DoubleBuffered = True
        BackColor = Color.White
    End Sub

    Protected Function GetLayer(Key As String) As clsMapLayerData
        ' Returns the first layer whose key matches without regard to case. It returns Nothing for
        ' an unknown key, and ExistLayer and LayerVisible rely on that.
        Return Layers.FirstOrDefault(Function(l) String.Equals(l.Key, Key, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function ExistLayer(Key As String) As Boolean
        Return GetLayer(Key) IsNot Nothing
    End Function

    Public ReadOnly Property LayerCount As Integer
        Get
            Return Layers.Count
        End Get
    End Property

    Public Property LayerVisible(Key As String) As Boolean
        Get
            ' An unknown key reads as hidden.
            Return If(GetLayer(Key)?.Visible, False)
        End Get
        Set(value As Boolean)
            Dim l = GetLayer(Key)
            ' Both statements belong to the single-line If, so setting the value for an unknown
            ' key neither changes anything nor repaints.
            If l IsNot Nothing Then l.Visible = value : Invalidate()
        End Set
    End Property

    ''' <summary>Moves a layer to a drawing position (0 = drawn first).</summary>
    Public Sub SetLayerPositionIndex(Key As String, Position As Integer)
        Dim l = GetLayer(Key)
        If l Is Nothing Then Return
        ' The layer is removed first, so Count in the next line excludes it. Position is then
        ' clamped: with three other layers, 99 becomes 3 (drawn last) and -1 becomes 0.
        Layers.Remove(l)
        Layers.Insert(Math.Max(0, Math.Min(Position, Layers.Count)), l)
        Invalidate()
    End Sub

    Public ReadOnly Property MapLayers As clsMapLayers
        Get
            Dim m As New clsMapLayers
            ' The background picture is listed first under a fixed key, and only when Hintergrund
            ' returns one. The other entries follow Layers order.
            If Hintergrund().HasValue Then m.Add("Hintergrundkarte", IO.Path.GetFileName(Application.Map.OverviewMap_ImageFile), True) ' the user's map picture, drawn first
            For Each l In Layers
                m.Add(l.Key, l.Title, l.Visible)
            Next
            Return m
        End Get
    End Property

    ''' <summary>Reads the coordinates (and years) of observations into a layer; SingleID_Art gets the species ID when all are of one species, else 0.</summary>
    Protected Function LoadBeobachtungen(l As clsMapLayerData, Daten As List(Of clsBeobachtungData), ByRef SingleID_Art As Integer) As Boolean
        ' The value is reset before the early return, so a caller never keeps a species ID from an
        ' earlier call.
        SingleID_Art = 0
        If Application Is Nothing OrElse Daten Is Nothing Then Return False
        Dim arten As New HashSet(Of String)
        ' Records are queried in batches of 500 parameters, for example 1200 records as 500, 500
        ' and 200. The parameter names @p0 and up restart in each batch and match the index of the
        ' value in part.
        For i = 0 To Daten.Count - 1 Step 500
            Dim part = Daten.Skip(i).Take(500).Select(Function(d) CObj(d.ToString)).ToArray
            ' Records whose two coordinates are both 0 are left out and never become points.
            ' Unknown GUIDs simply add nothing.
            Dim sql = "SELECT GUID_Daten, xWGS84, yWGS84, Jahr, ID_Art FROM tblDaten WHERE (xWGS84 <> 0 OR yWGS84 <> 0) AND GUID_Daten IN (" &
                      String.Join(",", part.Select(Function(p, n) "@p" & n)) & ")"
            For Each r As DataRow In GetTable(Application, sql, part).Rows
                ' A null year becomes 0 for the style and an empty label. The label shown next to
                ' a point is therefore the year's text.
                l.Points.Add(New clsMapLayerData.clsPoint With {.Key = CStr(r(0)), .X = CDbl(r(1)), .Y = CDbl(r(2)), .Jahr = If(r(3) Is DBNull.Value, 0, CInt(r(3))), .Label = r(3).ToString})
                ' Species are collected as text, so a null species becomes "" and counts as its
                ' own value.
                arten.Add(r(4).ToString)
            Next
        Next
        ' SingleID_Art is set only when exactly one distinct, numeric species was found. Two
        ' species, or no rows at all, leave it at 0, and True is still returned.
        If arten.Count = 1 AndAlso IsNumeric(arten.First) Then SingleID_Art = CInt(arten.First)
        Return True
    End Function

    ''' <summary>A picture drawn under the layers at its WGS84 bounds (Nothing: none); its bounds count to the map's extent.</summary>
    Protected Overridable Function Hintergrund() As (Bild As Image, Lage As RectangleF)?
        ' The base viewer has no background picture.
        Return Nothing
    End Function

    ''' <summary>Where a point is drawn (WGS84); the overview map puts it in the middle of its grid cell.</summary>
    Protected Overridable Function Zeichenlage(p As clsMapLayerData.clsPoint) As (X As Double, Y As Double)
        ' Extent, DrawMap and the click test all go through this method, so fitting, drawing and
        ' hitting agree with whatever position a subclass returns.
        Return (p.X, p.Y)
    End Function

    ''' <summary>Bounds of all visible points (where they are drawn) and lines and of the background picture (degrees), with a margin.</summary>
    Private Function Extent() As RectangleF
        ' The extent is recomputed on every call (by Transform, ToWGS84 and the raster), so the
        ' view refits as layers change. _Zoom and _Offset are always relative to it.
        Dim xs As New List(Of Double), ys As New List(Of Double)
        Dim hg = Hintergrund()
        If hg.HasValue Then xs.AddRange({hg.Value.Lage.Left, hg.Value.Lage.Right}) : ys.AddRange({hg.Value.Lage.Top, hg.Value.Lage.Bottom})
        For Each l In Layers.Where(Function(x) x.Visible)
            For Each p In l.Points
                Dim z = Zeichenlage(p)
                xs.Add(z.X) : ys.Add(z.Y)
            Next
            For Each ln In l.Lines
                xs.AddRange(ln.Select(Function(p) CDbl(p.X))) : ys.AddRange(ln.Select(Function(p) CDbl(p.Y)))
            Next
        Next
        ' With nothing visible and no picture, a fixed box 10 wide and 8 high is used.
        If xs.Count = 0 Then Return New RectangleF(5.5F, 47, 10, 8) ' Germany
        ' The minimum of 0.01 keeps a single point from giving a zero size, which would make the
        ' scale infinite. Worked example: x from 10 to 12 and y from 50 to 51 give w = 2.4 and h =
        ' 1.2, so the box starts at (9.8, 49.9), centred on the data with 20% margin.
        Dim w = Math.Max(xs.Max - xs.Min, 0.01) * 1.2, h = Math.Max(ys.Max - ys.Min, 0.01) * 1.2
        Return New RectangleF(CSng((xs.Min + xs.Max - w) / 2), CSng((ys.Min + ys.Max - h) / 2), CSng(w), CSng(h))
    End Function

    Public Sub ZoomToExtent()
        ' Only zoom and pan are reset; the extent itself is fitted again on the next paint.
        _Zoom = 1 : _Offset = PointF.Empty
        Invalidate()
    End Sub

    ''' <summary>
    ''' The scale in pixels per degree is the smaller of the two fits, so the whole extent is
    ''' visible, times _Zoom. The extent centre maps to the panel centre plus _Offset, and y is
    ''' flipped because screen y grows downwards. Example: an 800 x 600 panel and a 2.4 x 1.2 extent
    ''' give min(333.3, 500) = 333.3 px per degree.
    ''' </summary>
    Private Function Transform(w As Integer, h As Integer) As Func(Of Double, Double, PointF)
        Dim e = Extent()
        Dim s = Math.Min(w / e.Width, h / e.Height) * _Zoom
        Dim cx = e.X + e.Width / 2, cy = e.Y + e.Height / 2
        Return Function(x, y) New PointF(CSng(w / 2 + (x - cx) * s + _Offset.X), CSng(h / 2 - (y - cy) * s + _Offset.Y))
    End Function

    ''' <summary>Draws the map into a graphics of the given size (used for the panel and for image export).</summary>
    Public Sub DrawMap(g As Graphics, w As Integer, h As Integer)
        g.Clear(Color.White)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim t = Transform(w, h)
        Dim hg = Hintergrund()
        If hg.HasValue Then
            ' Bottom is the larger latitude, so the flipped transform turns (Left, Bottom) into
            ' the upper-left screen corner and (Right, Top) into the lower-right.
            Dim a = t(hg.Value.Lage.Left, hg.Value.Lage.Bottom), b = t(hg.Value.Lage.Right, hg.Value.Lage.Top)
            g.DrawImage(hg.Value.Bild, RectangleF.FromLTRB(a.X, a.Y, b.X, b.Y))
        End If
        If IsShowRaster Then ' TK25 sheets: 10' longitude x 6' latitude
            Dim e = Extent()
            Using pen As New Pen(Color.Gainsboro)
                ' Vertical lines run every 1/6 degree and horizontal lines every 0.1 degree,
                ' starting at the grid line at or below the extent edge. For example, a left edge
                ' of 9.8 starts at floor(58.8)/6 = 9.667.
                For x = Math.Floor(e.Left * 6) / 6 To e.Right + 0.2 Step 1 / 6
                    g.DrawLine(pen, t(x, e.Top - 1), t(x, e.Bottom + 1))
                Next
                For y = Math.Floor(e.Top * 10) / 10 To e.Bottom + 0.2 Step 0.1
                    g.DrawLine(pen, t(e.Left - 1, y), t(e.Right + 1, y))
                Next
            End Using
        End If
        ' Within each layer, lines are drawn first, then points on top of them, then centre dots.
        ' Layers are drawn in list order.
        For Each l In Layers.Where(Function(x) x.Visible)
            Using pen As New Pen(l.LineColor, 2)
                For Each ln In l.Lines
                    ' DrawLines needs at least two points, so single-point arrays are skipped
                    ' here.
                    If ln.Length > 1 Then g.DrawLines(pen, ln.Select(Function(p) t(p.X, p.Y)).ToArray)
                Next
            End Using
            For Each p In l.Points
                ' The point is moved by Zeichenlage before it is transformed, so a subclass's grid
                ' snapping also applies to drawing.
                Dim st = l.PointStyle(p.Jahr), z = Zeichenlage(p), c = t(z.X, z.Y)
                Using b As New SolidBrush(st.Farbe)
                    g.FillEllipse(b, c.X - st.Groesse / 2.0F, c.Y - st.Groesse / 2.0F, st.Groesse, st.Groesse)
                End Using
                g.DrawEllipse(Pens.Black, c.X - st.Groesse / 2.0F, c.Y - st.Groesse / 2.0F, st.Groesse, st.Groesse)
                If l.IsLabelFeatures AndAlso p.Label <> "" Then
                    ' A font is created per label from the control's font family at the layer's
                    ' size, and it is disposed right after drawing.
                    Using f As New Font(Font.FontFamily, l.LabelFontSize)
                        ' The text starts at the circle's right edge, with its top at the point's
                        ' centre height.
                        g.DrawString(p.Label, f, Brushes.Black, c.X + st.Groesse / 2.0F, c.Y)
                    End Using
                End If
            Next
            If l.IsShowCenterPoints Then
                For Each ln In l.Lines.Where(Function(x) x.Length > 0)
                    ' The dot sits at the plain average of the vertices (not an area centroid) and
                    ' is drawn as a black 6 px dot.
                    Dim c = t(ln.Average(Function(p) p.X), ln.Average(Function(p) p.Y))
                    g.FillEllipse(Brushes.Black, c.X - 3, c.Y - 3, 6, 6)
                Next
            End If
        Next
        If Caption_Text <> "" Then g.DrawString(Caption_Text, Font, Brushes.Black, 4, 4)
        ' Invariant culture always gives a decimal point and five decimals. _Mouse is only updated
        ' while IsShowKoordinate is set, and an image export shows the last value.
        If IsShowKoordinate AndAlso _Mouse.HasValue Then g.DrawString(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00000} / {1:0.00000}", _Mouse.Value.X, _Mouse.Value.Y), Font, Brushes.Black, 4, h - 18)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' The panel and SaveImage share DrawMap, so what is painted here is what gets exported.
        DrawMap(e.Graphics, ClientSize.Width, ClientSize.Height)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        ' Each wheel notch multiplies the zoom by 1.25 or 0.8, never going below 0.2. For example,
        ' 1 becomes 1.25 and then 1.5625, and 0.2 stays 0.2. The zoom is about the extent centre
        ' shifted by _Offset, not about the mouse.
        _Zoom = Math.Max(0.2, _Zoom * If(e.Delta > 0, 1.25, 0.8))
        Invalidate()
    End Sub

    ''' <summary>
    ''' This is the inverse of Transform and must be changed together with it, or the shown
    ''' coordinates and MapClicked values drift from the drawing.
    ''' </summary>
    Private Function ToWGS84(p As Point) As PointF
        Dim e0 = Extent(), sc = Math.Min(ClientSize.Width / e0.Width, ClientSize.Height / e0.Height) * _Zoom
        Return New PointF(CSng(e0.X + e0.Width / 2 + (p.X - ClientSize.Width / 2 - _Offset.X) / sc), CSng(e0.Y + e0.Height / 2 - (p.Y - ClientSize.Height / 2 - _Offset.Y) / sc))
    End Function

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        ' Without the coordinate display, mouse moves cause no repaint.
        If Not IsShowKoordinate Then Return
        _Mouse = ToWGS84(e.Location)
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        ' Any button starts a possible click or drag.
        _DragStart = e.Location
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        ClickButton = e.Button
        ' A movement under 4 px (x plus y) counts as a click. For example, 2 right and 1 down is
        ' 3, a click; 3 and 2 is 5, a pan.
        If _DragStart.HasValue AndAlso Math.Abs(e.X - _DragStart.Value.X) + Math.Abs(e.Y - _DragStart.Value.Y) < 4 Then
            Dim t = Transform(ClientSize.Width, ClientSize.Height)
            ' Hidden layers are skipped. The hit box is a 13 x 13 px square around the drawn
            ' position whatever the point size, and the topmost layer is tested first.
            For Each l In Enumerable.Reverse(Layers).Where(Function(x) x.Visible)
                For Each p In l.Points
                    Dim z = Zeichenlage(p), c = t(z.X, z.Y)
                    If Math.Abs(c.X - e.X) <= 6 AndAlso Math.Abs(c.Y - e.Y) <= 6 Then RaiseEvent PointClicked(p.Key) : _DragStart = Nothing : Return
                Next
            Next
            Dim w = ToWGS84(e.Location)
            ' A click with no point near it reports its position in degrees.
            RaiseEvent MapClicked(w.X, w.Y)
        ElseIf _DragStart.HasValue Then
            ' The whole drag distance in pixels is added on release. The map does not move while
            ' dragging.
            _Offset = New PointF(_Offset.X + e.X - _DragStart.Value.X, _Offset.Y + e.Y - _DragStart.Value.Y)
            Invalidate()
        End If
        ' Clearing the start point makes the next mouse-up without a matching mouse-down do
        ' nothing.
        _DragStart = Nothing
    End Sub

    ''' <summary>Asks for a file name and saves the map as a PNG image (1600 x 1200).</summary>
    Public Sub SaveImageDialog()
        Using d As New SaveFileDialog With {.Filter = "PNG-Bild (*.png)|*.png", .FileName = "Karte.png"}
            ' The export is always 1600 x 1200 whatever the panel size. _Zoom carries over as a
            ' factor and _Offset as the same number of pixels.
            If d.ShowDialog(Me) = DialogResult.OK Then SaveImage(d.FileName, 1600, 1200)
        End Using
    End Sub

    ''' <summary>Saves the map as a PNG image of the given size.</summary>
    Public Sub SaveImage(FileName As String, w As Integer, h As Integer)
        ' The bitmap is saved before the Using block disposes it and its graphics.
        Using bmp As New Bitmap(w, h), g = Graphics.FromImage(bmp)
            DrawMap(g, w, h)
            bmp.Save(FileName, Imaging.ImageFormat.Png)
        End Using
    End Sub

End Class

End Namespace
