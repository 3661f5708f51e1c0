' The map dialog of the main window: shows a find point with place geometries and lets the user set it
Imports NORNERIO.MultiBaseCS.Forms.DevEx

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

Public Class clsMap
    Implements IDisposable

    Public Enum eGeometrieTypes
        TGGeo
        OrteAA
        OrtePunkte
        LocationGeo
    End Enum

    Public Property Application As clsApplication
    ''' <summary>True: a click in the dialog moves the find point.</summary>
    Public Property AllowEdit As Boolean
    Public Property Fundpunkt_X As Double
    Public Property Fundpunkt_Y As Double
    Private _HasFundpunkt As Boolean
    Private ReadOnly _Geometrien As New List(Of NetTopologySuite.Geometries.Geometry)

    Public Sub ClearGeometries(Typ As eGeometrieTypes)
        _Geometrien.Clear()
        _HasFundpunkt = False
    End Sub

    ''' <summary>Sets the find point; coordinates of another EPSG system are converted to WGS84 (EPSG 4326).</summary>
    Public Sub SetFundpunkt(X As Double, Y As Double, EPSG As Integer)
        Dim w = NORNERIO.Standard.GIS.clsCoordinateSystems.Transform(X, Y, EPSG, 4326)
        Fundpunkt_X = w(0) : Fundpunkt_Y = w(1) : _HasFundpunkt = True
    End Sub

    ''' <summary>Adds a place geometry (WGS84) to be drawn as lines.</summary>
    Public Sub AddGeometrie(Geometrie As NetTopologySuite.Geometries.Geometry, Transparenz As Integer, ZoomTo As Boolean, Editierbar As Boolean)
        If Geometrie IsNot Nothing Then _Geometrien.Add(Geometrie)
    End Sub

    ''' <summary>Shows the map; True when the user confirmed (and, with AllowEdit, Fundpunkt_X/Y hold the chosen point).</summary>
    Public Function ShowDialog(Owner As IWin32Window) As Boolean
        Using f As New Form With {.Text = "Fundpunkt" & If(AllowEdit, " (Klick setzt den Punkt)", ""), .Width = 700, .Height = 550, .StartPosition = FormStartPosition.CenterParent}
            Dim map As New MapView With {.Dock = DockStyle.Fill, .Application = Application}
            Dim lbl As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Dim x = Fundpunkt_X, y = Fundpunkt_Y, has = _HasFundpunkt
            Dim show = Sub()
                           map.ClearOverlay("Fundpunkt")
                           If has Then map.LayerProperties("Fundpunkt").Points.Add(New clsMapLayerData.clsPoint With {.Key = "", .X = x, .Y = y})
                           lbl.Text = If(has, String.Format(Globalization.CultureInfo.InvariantCulture, "X {0:0.000000}  Y {1:0.000000}", x, y), "kein Fundpunkt")
                           map.Invalidate()
                       End Sub
            For Each g In _Geometrien
                map.Add_Geometry("Orte", g, 4326, Nothing, "")
            Next
            show()
            AddHandler map.MapClicked, Sub(cx, cy)
                                           If Not AllowEdit Then Return
                                           x = cx : y = cy : has = True
                                           show()
                                       End Sub
            f.Controls.AddRange({map, lbl, ok})
            If f.ShowDialog(Owner) <> DialogResult.OK Then Return False
            If AllowEdit AndAlso has Then Fundpunkt_X = x : Fundpunkt_Y = y : _HasFundpunkt = True
            Return True
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Geometrien.Clear()
    End Sub

End Class

End Namespace
