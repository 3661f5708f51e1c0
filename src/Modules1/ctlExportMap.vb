' Module control of the main window: map of observations for export as an image
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

Public Class ctlExportMap
    Inherits MapViewer

    Public Event GUIDsDatenSet()

    Private ReadOnly _Daten As New clsMapLayerData With {.Key = "Beobachtungen"}
    Private _Count As Integer
    Private WithEvents btnSave As New Button With {.Text = "Als Bild speichern...", .AutoSize = True, .Dock = DockStyle.Bottom}

    Public Sub New(app As clsApplication)
        Application = app
        Layers.Add(_Daten)
        Controls.Add(btnSave)
    End Sub

    Public ReadOnly Property GUIDs_Daten_Count As Integer
        Get
            Return _Count
        End Get
    End Property

    ''' <summary>Takes the observations for the map; ID_Art gets the species ID when all are of one species.</summary>
    Public Function Add_Beobachtungen(Daten As List(Of clsBeobachtungData), ByRef ID_Art As Integer) As Boolean
        _Daten.Points.Clear()
        If Not LoadBeobachtungen(_Daten, Daten, ID_Art) Then Return False
        _Count = Daten.Count
        RaiseEvent GUIDsDatenSet()
        Return True
    End Function

    Public Sub ClearData()
        _Daten.Points.Clear()
        _Count = 0
        Caption_Text = ""
        Invalidate()
        RaiseEvent GUIDsDatenSet()
    End Sub

    Public Sub CreateMap(ZoomToData As Boolean)
        If ZoomToData Then ZoomToExtent()
        Invalidate()
    End Sub

    Public Sub SaveMap()
        SaveImageDialog()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveImageDialog()
    End Sub

End Class

End Namespace
