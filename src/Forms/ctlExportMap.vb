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

    ''' <summary>Draws the map of the observations given (Gefiltert: ShowFundPunkte has loaded them) or of all observations of the database.</summary>
    Public Sub CreateMap(Gefiltert As Boolean)
        If Not Gefiltert Then Add_Beobachtungen(GetTable(Application, "SELECT GUID_Daten, ID_Daten FROM tblDaten WHERE Flag_Deleted = 0").Rows.Cast(Of DataRow).Select(Function(r) New clsBeobachtungData(CStr(r(0)), CInt(r(1)))).ToList, 0)
        ZoomToExtent()
        Invalidate()
    End Sub

    Public Sub SaveMap()
        SaveImageDialog()
    End Sub

    ''' <summary>Folder of the map templates: XML files holding the export settings (title, TK25 grid, visible layers).</summary>
    Public ReadOnly Property VorlagenOrdner As String
        Get
            Return IO.Directory.CreateDirectory(IO.Path.Combine(Application.System.PublicUsersMBCSFolder, "Kartenvorlagen")).FullName
        End Get
    End Property

    Private Const VorlagenFilter As String = "Kartenvorlagen (*.xml)|*.xml"
    ''' <summary>File name of the template last created or loaded; offered when creating the next one.</summary>
    Private _Vorlage As String = "Kartenvorlage.xml"

    Public Sub OpenVorlagenOrdner()
        Global.NORNERIO.Standard.Components.clsProzess.Oeffnen("explorer.exe", VorlagenOrdner)
    End Sub

    ''' <summary>Copies a template chosen by the user from an XML file into the templates folder.</summary>
    Public Sub AddVorlage()
        Using d As New OpenFileDialog With {.Filter = VorlagenFilter, .Title = "Kartenvorlage hinzufügen"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            LeseVorlage(d.FileName)
            IO.File.Copy(d.FileName, IO.Path.Combine(VorlagenOrdner, IO.Path.GetFileName(d.FileName)), True)
        End Using
    End Sub

    ''' <summary>Saves the current export settings as a template in the templates folder.</summary>
    Public Sub CreateVorlage()
        Using d As New SaveFileDialog With {.Filter = VorlagenFilter, .InitialDirectory = VorlagenOrdner, .FileName = _Vorlage, .Title = "Kartenvorlage erstellen"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim x = <Kartenvorlage Titel=<%= Caption_Text %> Raster=<%= IsShowRaster %>>
                        <%= From l In Layers Select <Layer Key=<%= l.Key %> Sichtbar=<%= l.Visible %>/> %>
                    </Kartenvorlage>
            x.Save(d.FileName)
            _Vorlage = IO.Path.GetFileName(d.FileName)
        End Using
    End Sub

    ''' <summary>Loads a template of the templates folder into the export page, to be changed and saved again with CreateVorlage.</summary>
    Public Sub EditVorlage()
        Using d As New OpenFileDialog With {.Filter = VorlagenFilter, .InitialDirectory = VorlagenOrdner, .Title = "Kartenvorlage bearbeiten"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim x = LeseVorlage(d.FileName)
            Caption_Text = If(x.@Titel, "")
            IsShowRaster = CBool(If(x.@Raster, "false"))
            For Each l In x.<Layer>
                LayerVisible(l.@Key) = CBool(l.@Sichtbar)
            Next
            _Vorlage = IO.Path.GetFileName(d.FileName)
            Invalidate()
        End Using
    End Sub

    Private Shared Function LeseVorlage(Datei As String) As System.Xml.Linq.XElement
        Dim x = System.Xml.Linq.XElement.Load(Datei)
        If x.Name.LocalName <> "Kartenvorlage" Then Throw New IO.InvalidDataException(IO.Path.GetFileName(Datei) & " ist keine Kartenvorlage.")
        Return x
    End Function

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveImageDialog()
    End Sub

End Class

End Namespace
