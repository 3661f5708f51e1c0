' Dialog that edits name and remark of the given files in tblFilesMapping.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    Public Class frmEditDataFile
        Inherits Form

        Public Event DataSaved()

        Public Property Application As clsApplication
        ''' <summary>
        ''' With an empty or Nothing list, OnLoad loads nothing and the grid stays empty.
        ''' </summary>
        Public Property GUIDs_File As New List(Of String)

        Private ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
        ''' <summary>
        ''' This table is both the grid's data source and what DatenSpeichern saves, so it must stay
        ''' the same instance.
        ''' </summary>
        Private ReadOnly Daten As New DataTable

        Public Sub New()
            Text = "Dateien bearbeiten"
            Size = New Size(700, 400)
            StartPosition = FormStartPosition.CenterParent
            Dim Leiste As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim Schliessen As New Button With {.Text = "Schließen", .DialogResult = DialogResult.Cancel}
            Dim Speichern As New Button With {.Text = "Speichern"}
            AddHandler Speichern.Click, Sub() DatenSpeichern()
            Leiste.Controls.AddRange({Schliessen, Speichern})
            Controls.Add(Grid)
            Controls.Add(Leiste)
            CancelButton = Schliessen
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If GUIDs_File Is Nothing OrElse GUIDs_File.Count = 0 Then Return
            ' Three keys give "@p0, @p1, @p2", which match the array of values in the same order.
            Dim Marken = String.Join(", ", Enumerable.Range(0, GUIDs_File.Count).Select(Function(i) "@p" & i))
            ' DISTINCT shows a file mapped several times only once.
            Dim Dt = clsModulDaten.Tabelle(Application, 0, "SELECT DISTINCT GUID_File, Dateiname, Bemerkung FROM tblFilesMapping WHERE GUID_File IN (" & Marken & ")",
                                           GUIDs_File.Cast(Of Object).ToArray())
            ' Merge fills the table that is already held instead of replacing it, so the binding
            ' and saving keep using Daten.
            Daten.Merge(Dt)
            Grid.DataSource = Daten
            ' The key is locked because it identifies the row when saving.
            If Grid.Columns.Contains("GUID_File") Then Grid.Columns("GUID_File").ReadOnly = True
        End Sub

        Private Sub DatenSpeichern()
            Grid.EndEdit()
            Grid.BindingContext(Daten).EndCurrentEdit() ' the row being edited is written to Daten only now
            ' Only Dateiname and Bemerkung are written. DataSaved is raised only on success, and
            ' the dialog stays open.
            If clsModulDaten.Speichern(Application, "tblFilesMapping", "GUID_File", Daten, "Dateiname", "Bemerkung") Then RaiseEvent DataSaved()
        End Sub
    End Class

End Namespace
