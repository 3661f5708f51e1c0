' Dialog of the main window: edits one place of tblGeometrie
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

Public Class frmEditOrt
    Inherits Form

    Private ReadOnly _App As clsApplication
    Private ReadOnly _GUID_Ort As String
    Private ReadOnly txtName As New TextBox With {.Width = 300}
    Private ReadOnly numOrtstyp As New NumericUpDown With {.Maximum = 100000, .Width = 100}
    Private ReadOnly txtX As New TextBox With {.Width = 140}
    Private ReadOnly txtY As New TextBox With {.Width = 140}
    Private ReadOnly cboRegion As New ComboBox With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "Region", .ValueMember = "GUID_Region"}
    Private ReadOnly txtBemerkung As New TextBox With {.Width = 300, .Height = 60, .Multiline = True}
    Private WithEvents btnOK As New Button With {.Text = "Speichern", .AutoSize = True}

    Public Sub New(app As clsApplication, GUID_Ort As String)
        _App = app
        _GUID_Ort = GUID_Ort
        Text = "Ort bearbeiten"
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True : AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim p As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8), .Dock = DockStyle.Fill}
        ' Each pair adds a label and then a control, so the two-column table fills row by row. The
        ' empty label puts the button in the control column.
        For Each item In {("Bezeichnung *", CType(txtName, Control)), ("Ortstyp", numOrtstyp), ("X (WGS84)", txtX), ("Y (WGS84)", txtY), ("Region", cboRegion), ("Bemerkung", txtBemerkung), ("", btnOK)}
            p.Controls.Add(New Label With {.Text = item.Item1, .AutoSize = True, .Anchor = AnchorStyles.Left})
            p.Controls.Add(item.Item2)
        Next
        Controls.Add(p)
        AcceptButton = btnOK
        ' The first row, with an empty key, lets the user choose no region. Regions marked deleted
        ' are left out, and the list is sorted by name.
        cboRegion.DataSource = GetTable(app, "SELECT '' AS GUID_Region, '' AS Region UNION ALL SELECT GUID_Region, Region FROM tblRegionen WHERE Flag_Deleted = 0 ORDER BY 2")
        Dim dt = GetTable(app, "SELECT Ortsbezeichnung, ID_Ortstyp, xWGS84, yWGS84, Bemerkung, GUID_Region FROM tblGeometrie WHERE GUID_Ort = @p0", GUID_Ort)
        ' For an unknown place the fields stay empty, and saving matches no row.
        If dt.Rows.Count = 0 Then Return
        Dim r = dt.Rows(0)
        txtName.Text = r(0).ToString
        ' A NULL place type shows as 0.
        numOrtstyp.Value = If(r(1) Is DBNull.Value, 0, CDec(r(1)))
        ' The invariant culture writes a point as the decimal separator, which Koordinate reads
        ' back.
        txtX.Text = If(r(2) Is DBNull.Value, "", CDbl(r(2)).ToString(Globalization.CultureInfo.InvariantCulture))
        txtY.Text = If(r(3) Is DBNull.Value, "", CDbl(r(3)).ToString(Globalization.CultureInfo.InvariantCulture))
        txtBemerkung.Text = r(4).ToString
        ' A NULL region becomes "", which selects the empty first entry.
        cboRegion.SelectedValue = r(5).ToString
    End Sub

    Private Shared Function Koordinate(s As String) As Object
        Dim d As Double
        ' The comma is turned into a point, so "8,5" and "8.5" both give 8.5.
        If Double.TryParse(s.Replace(","c, "."c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        ' Empty or unreadable text gives Nothing, which then counts as no coordinate.
        Return Nothing
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If txtName.Text.Trim = "" Then
            _App.ShowTaskDialog(Me, Text, "Bitte eine Bezeichnung eingeben.", Microsoft.Samples.TaskDialogIcon.Information)
            Return
        End If
        ' A place with coordinates (0/0: none) is a point (Geometrietyp 1, its WKT the geometry read); lines (3) and areas (5) keep theirs.
        Dim x = Koordinate(txtX.Text), y = Koordinate(txtY.Text)
        ' For example, x = 8.5 and y = 47.1 give "POINT (8.5 47.1)". A missing value or 0/0 gives
        ' Nothing and Geometrietyp 0.
        Dim Punkt = If(x Is Nothing OrElse y Is Nothing OrElse x = 0 AndAlso y = 0, Nothing, String.Format(Globalization.CultureInfo.InvariantCulture, "POINT ({0} {1})", x, y))
        ' NULLIF stores the empty region choice as NULL. @p5 is the key, and @p6 to @p8 follow it
        ' in the argument list.
        ExecSQL(_App, "UPDATE tblGeometrie SET Ortsbezeichnung = @p0, ID_Ortstyp = @p1, xWGS84 = @p2, yWGS84 = @p3, Bemerkung = @p4, GUID_Region = NULLIF(@p6, ''), " &
                "ID_Geometrietyp = CASE WHEN ID_Geometrietyp > 1 THEN ID_Geometrietyp ELSE @p7 END, Geometrie = CASE WHEN ID_Geometrietyp > 1 THEN Geometrie ELSE @p8 END WHERE GUID_Ort = @p5",
                txtName.Text.Trim, CInt(numOrtstyp.Value), x, y, txtBemerkung.Text, _GUID_Ort, cboRegion.SelectedValue, If(Punkt Is Nothing, 0, 1), Punkt)
        DialogResult = DialogResult.OK
    End Sub

End Class

End Namespace
