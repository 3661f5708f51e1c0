' Input form: the panes of "Ansicht Zusatzfelder" (ribbon 30401-30408), each showing what the database holds about the observation
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

Partial Public Class ctlEingabe

    ''' <summary>
    ''' All options start False, so no pane is built or shown until one is chosen.
    ''' </summary>
    Private _IsShowAdditionalFields, _IsShowDetails, _IsShowGeographischeElemente, _IsShowMap, _IsShowFiles, _IsShowKorrekturElemente, _IsShowInfoArt, _IsShowInfoBeobachtung As Boolean

    ' Each pane option: the ribbon's IsShowPropertiesChanged handler calls Daten_Details_RefreshDesign, which shows the panes.
    Public Property IsShowAdditionalFields As Boolean
        Get
            Return _IsShowAdditionalFields
        End Get
        Set(value As Boolean)
            ' The event is raised on every set, even when the value does not change.
            _IsShowAdditionalFields = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    Public Property IsShowDetails As Boolean
        Get
            Return _IsShowDetails
        End Get
        Set(value As Boolean)
            _IsShowDetails = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    Public Property IsShowGeographischeElemente As Boolean
        Get
            Return _IsShowGeographischeElemente
        End Get
        Set(value As Boolean)
            _IsShowGeographischeElemente = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    Public Property IsShowMap As Boolean
        Get
            Return _IsShowMap
        End Get
        Set(value As Boolean)
            _IsShowMap = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    Public Property IsShowFiles As Boolean
        Get
            Return _IsShowFiles
        End Get
        Set(value As Boolean)
            _IsShowFiles = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    Public Property IsShowKorrekturElemente As Boolean
        Get
            Return _IsShowKorrekturElemente
        End Get
        Set(value As Boolean)
            _IsShowKorrekturElemente = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    Public Property IsShowInfoArt As Boolean
        Get
            Return _IsShowInfoArt
        End Get
        Set(value As Boolean)
            _IsShowInfoArt = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    Public Property IsShowInfoBeobachtung As Boolean
        Get
            Return _IsShowInfoBeobachtung
        End Get
        Set(value As Boolean)
            _IsShowInfoBeobachtung = value : RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property

    ''' <summary>One pane: its box, when it is shown, its list and the query of its rows (@p0 = GUID_Daten, @p1 = ID_Art;
    ''' Quer: the one row as field/value lines; a GUID_ column is the row's key, not shown).</summary>
    Private Class clsBereich
        ''' <summary>
        ''' Zeigen is evaluated again on every refresh. An empty Sql means the pane runs no query,
        ''' which is the case for the map pane.
        ''' </summary>
        Public Box As GroupBox, Zeigen As Func(Of Boolean), Liste As ListView, Sql As String, Quer As Boolean
    End Class

    ''' <summary>
    ''' The container for every pane; it stays hidden until at least one option is chosen and
    ''' scrolls vertically when the panes do not fit.
    ''' </summary>
    Private ReadOnly _Bereiche As New FlowLayoutPanel With {.Dock = DockStyle.Right, .Width = 370, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .Visible = False}
    Private ReadOnly _BereichListe As New List(Of clsBereich)
    ''' <summary>
    ''' _Karte also serves as the flag that the panes exist; Bereiche_Aktualisieren builds them only
    ''' while it is Nothing.
    ''' </summary>
    Private _Karte As OverViewMap, _Dateien As clsBereich
    Private ReadOnly txtDateiname As New TextBox With {.Width = 210}
    Private ReadOnly txtDateiBemerkung As New TextBox With {.Width = 210}
    Private WithEvents btnDateiWaehlen As New Button With {.Text = "...", .Width = 30}
    Private WithEvents btnDateiHinzufuegen As New Button With {.Text = "Hinzufügen", .AutoSize = True}
    Private WithEvents btnDateiEntfernen As New Button With {.Text = "Entfernen", .AutoSize = True}

    ''' <summary>
    ''' Registers the pane both in the panel and in _BereichListe, so the order of calls decides the
    ''' display order and the refresh order.
    ''' </summary>
    Private Function Bereich(Titel As String, Zeigen As Func(Of Boolean), Sql As String, Quer As Boolean, Optional Inhalt As Control = Nothing) As clsBereich
        Dim b As New clsBereich With {.Box = New GroupBox With {.Text = Titel, .Width = 345, .Height = 160, .Visible = False}, .Zeigen = Zeigen, .Sql = Sql, .Quer = Quer,
            .Liste = New ListView With {.View = View.Details, .FullRowSelect = True, .HideSelection = False}}
        ' When Inhalt is given, it fills the box instead of the list; the list is still created
        ' but never shown.
        Dim c = If(Inhalt, b.Liste)
        c.Dock = DockStyle.Fill
        b.Box.Controls.Add(c)
        _Bereiche.Controls.Add(b.Box)
        _BereichListe.Add(b)
        Return b
    End Function

    ''' <summary>Builds the panes in the order of the ribbon's menu.</summary>
    Private Sub Bereiche_Anlegen()
        Bereich("Informationen zur Art", Function() IsShowInfoArt, "SELECT a.Art_Deutsch AS Name, a.Art_Wissenschaftlich AS Wissenschaftlich, a.Art_Wissenschaftlich_Autor AS Autor, a.Familie, " &
                "g.Artengruppe, k.Kategorie FROM tblArten a LEFT JOIN tblArtengruppen g ON g.ID_Gruppe = a.ID_Gruppe LEFT JOIN tblKategorien k ON k.ID_Kategorie = a.ID_Kategorie WHERE a.ID_Art = @p1", True)
        Bereich("Informationen zur Beobachtung", Function() IsShowInfoBeobachtung, "SELECT d.ID_Daten, d.Erstellt_Am AS Erstellt, d.Geaendert_Am AS Geändert, i.DateImport AS Import, i.FileName AS Importdatei, " &
                "COALESCE(b.UserName, b.Login) AS Besitzer, COALESCE(e.UserName, e.Login) AS Ersteller FROM tblDaten d LEFT JOIN tblImporte i ON i.GUID_Import = d.GUID_Import " &
                "LEFT JOIN tblUser b ON b.GUID_User = d.GUID_Besitzer LEFT JOIN tblUser e ON e.GUID_User = d.GUID_Ersteller WHERE d.GUID_Daten = @p0", True)
        Bereich("Geographische Elemente", Function() IsShowGeographischeElemente, "SELECT d.MTB, d.MTBQ, d.Raster, r.Region, g.Ortsbezeichnung AS Ort FROM tblDaten d " &
                "LEFT JOIN tblGeometrie g ON g.GUID_Ort = d.GUID_Ort LEFT JOIN tblRegionen r ON r.GUID_Region = g.GUID_Region WHERE d.GUID_Daten = @p0", True)
        Bereich("Weitere Eingabefelder", Function() IsShowAdditionalFields, "SELECT DatumWiedervorlage AS Wiedervorlage FROM tblDatenZusatz WHERE GUID_Daten = @p0", True)
        Bereich("Zusatzfelder", Function() IsShowDetails, "SELECT COALESCE(z.Zusatzfeld, d.ID_UF) AS Feld, d.Wert FROM tblDetails d LEFT JOIN tblZusatzfelder z ON z.ID_UF = d.ID_UF WHERE d.GUID_Daten = @p0 ORDER BY d.ID_UF", False)
        Bereich("Korrekturliste", Function() IsShowKorrekturElemente, "SELECT Datum, CASE ID_Status WHEN 0 THEN 'Offen' WHEN 1 THEN 'Bearbeitet' WHEN 2 THEN 'Abgeschlossen' END AS Status, Bemerkung FROM tblKorrekturElemente WHERE GUID_Parent = @p0 ORDER BY Datum DESC", False)
        ' The files pane is kept because its buttons and its selection are used by the click
        ' handlers below.
        _Dateien = Bereich("Bilder und Dokumente", Function() IsShowFiles, "SELECT GUID_File, Dateiname, Bemerkung FROM tblFilesMapping WHERE GUID_Parent = @p0 ORDER BY Dateiname", False)
        Dim Neu As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        Neu.Controls.AddRange({New Label With {.Text = "Datei", .Width = 70}, txtDateiname, btnDateiWaehlen, New Label With {.Text = "Bemerkung", .Width = 70}, txtDateiBemerkung, btnDateiHinzufuegen, btnDateiEntfernen})
        _Dateien.Box.Height = 260
        _Dateien.Box.Controls.Add(Neu)
        ' WinForms docks controls from the back of the z-order, so bringing the Fill list to the
        ' front lets the bottom panel take its height first and the list fill the rest.
        _Dateien.Liste.BringToFront()
        ' Needs Application, which Bereiche_Aktualisieren has already checked before calling
        ' Bereiche_Anlegen.
        _Karte = New OverViewMap(Application) With {.IsShowRaster = True, .Genauigkeit = eToleranz_Fundpunktkarte.ZweiMeter}
        Bereich("Karte", Function() IsShowMap, "", False, _Karte).Box.Height = 260
        Controls.Add(_Bereiche)
    End Sub

    ''' <summary>Shows the panes chosen on the ribbon and fills the shown ones with the data of the observation.</summary>
    Private Sub Bereiche_Aktualisieren() Handles Me.BeobachtungChanged, Me.BeobachtungStored, Me.LockStatusChanged
        Dim Gewaehlt = {IsShowAdditionalFields, IsShowDetails, IsShowGeographischeElemente, IsShowMap, IsShowFiles, IsShowKorrekturElemente, IsShowInfoArt, IsShowInfoBeobachtung}.Contains(True)
        ' Returns when nothing was built and nothing is chosen. Once the panes exist, the refresh
        ' always continues, so switching all options off hides them again.
        If Application Is Nothing OrElse (_Karte Is Nothing AndAlso Not Gewaehlt) Then Return
        If _Karte Is Nothing Then Bereiche_Anlegen()
        _Bereiche.Visible = Gewaehlt
        For Each b In _BereichListe
            b.Box.Visible = b.Zeigen()
            ' Only visible panes with a query are filled, using the current GUID_Daten as @p0 and
            ' ID_Art as @p1.
            If b.Zeigen() AndAlso b.Sql <> "" Then Fuellen(b.Liste, GetTable(Application, b.Sql, _GUID_Daten, ID_Art), b.Quer)
        Next
        ' Files can be linked only to a stored observation on a writable database, since the
        ' INSERT needs its GUID_Daten.
        btnDateiHinzufuegen.Enabled = Not Beobachtung_IsNew AndAlso Not IsWriteProtected
        btnDateiEntfernen.Enabled = btnDateiHinzufuegen.Enabled
        If Not IsShowMap Then Return
        ' the find point in its TK25 sheet (10' x 6', counted from 5°50' E / 55°54' N)
        Dim l = _Karte.LayerProperties("Fundpunkt"), x, y As Double
        ' Old marks are cleared first, so a text that does not parse leaves an empty map instead
        ' of the previous point.
        l.Points.Clear() : l.Lines.Clear()
        If ParseD(txtX.Text, x) AndAlso ParseD(txtY.Text, y) Then
            l.Points.Add(New clsMapLayerData.clsPoint With {.X = x, .Y = y})
            ' For x 9.2 and y 51.23: floor((9.2 − 5.8333) × 6) = 20 gives x0 = 9.1667 and x1 =
            ' 9.3333; ceil((55.9 − 51.23) × 10) = 47 gives y0 = 51.2 and y1 = 51.3.
            Dim x0 = CSng(Math.Floor((x - 35 / 6) * 6) / 6 + 35 / 6), y0 = CSng(55.9 - Math.Ceiling((55.9 - y) * 10) / 10), x1 = x0 + 1 / 6.0F, y1 = y0 + 0.1F
            ' Five points that end at the start, drawing the closed sheet outline.
            l.Lines.Add({New PointF(x0, y0), New PointF(x1, y0), New PointF(x1, y1), New PointF(x0, y1), New PointF(x0, y0)})
        End If
        ' The caption shows the raw text even when it could not be parsed.
        _Karte.Caption_Text = txtX.Text & " / " & txtY.Text
        _Karte.RefreshMap(True)
    End Sub

    Private Shared Sub Fuellen(lv As ListView, dt As DataTable, Quer As Boolean)
        ' GUID_ columns are hidden from view, but in list mode the row's first column still
        ' becomes the item's Tag.
        Dim Spalten = dt.Columns.Cast(Of DataColumn).Where(Function(c) Not c.ColumnName.StartsWith("GUID_")).ToList
        lv.BeginUpdate()
        lv.Clear()
        If Quer Then
            ' Field/value mode shows one line per column, taken from the first row only, with
            ' empty values when there is no row.
            lv.Columns.Add("Feld", 110) : lv.Columns.Add("Wert", 200)
            For Each c In Spalten
                lv.Items.Add(New ListViewItem({c.ColumnName, If(dt.Rows.Count = 0, "", dt.Rows(0)(c).ToString)}))
            Next
        Else
            For Each c In Spalten
                ' Integer division shares 320 px between the columns, so three columns get 106 px
                ' each; with no columns the loop does not run.
                lv.Columns.Add(c.ColumnName, 320 \ Spalten.Count)
            Next
            For Each r As DataRow In dt.Rows
                ' For the files pane the first column is GUID_File, which btnDateiEntfernen_Click
                ' reads back from Tag.
                lv.Items.Add(New ListViewItem(Spalten.Select(Function(c) r(c).ToString).ToArray) With {.Tag = r(0)})
            Next
        End If
        lv.EndUpdate()
    End Sub

    Private Sub btnDateiWaehlen_Click(sender As Object, e As EventArgs) Handles btnDateiWaehlen.Click
        Using d As New OpenFileDialog With {.Title = "Bild oder Dokument"}
            If d.ShowDialog(Me) = DialogResult.OK Then txtDateiname.Text = d.FileName
        End Using
    End Sub

    ''' <summary>Links a file to the stored observation (tblFilesMapping, as the module "Bilder und Dokumente" lists it).</summary>
    Private Sub btnDateiHinzufuegen_Click(sender As Object, e As EventArgs) Handles btnDateiHinzufuegen.Click
        ' A file name is required; the remark may stay empty.
        If txtDateiname.Text.Trim = "" Then Return
        ' Stores the path text exactly as entered, under a new GUID, linked to the current
        ' observation.
        ExecSQL(Application, "INSERT INTO tblFilesMapping (GUID_File, GUID_Parent, Dateiname, Bemerkung) VALUES (@p0, @p1, @p2, @p3)", NewGUID(), _GUID_Daten, txtDateiname.Text.Trim, txtDateiBemerkung.Text)
        txtDateiname.Text = "" : txtDateiBemerkung.Text = ""
        ' Re-reads every shown pane, so the new link appears in the list.
        Bereiche_Aktualisieren()
    End Sub

    Private Sub btnDateiEntfernen_Click(sender As Object, e As EventArgs) Handles btnDateiEntfernen.Click
        For Each i As ListViewItem In _Dateien.Liste.SelectedItems
            ' Deletes by the GUID_File held in Tag, limited to the current observation.
            ExecSQL(Application, "DELETE FROM tblFilesMapping WHERE GUID_File = @p0 AND GUID_Parent = @p1", i.Tag, _GUID_Daten)
        Next
        Bereiche_Aktualisieren()
    End Sub

End Class

End Namespace
