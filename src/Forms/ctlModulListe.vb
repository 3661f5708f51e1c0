' Shared plumbing of the module controls: parameterised SQL on the open connection
' and a grid base class for the list-like modules.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms

    ''' <summary>Parameterised SQL on the application's connection; values are bound as @p0, @p1, ...</summary>
    Public NotInheritable Class clsModulDaten
        Private Sub New()
        End Sub

        Public Shared Function Verbunden(App As clsApplication) As Boolean
            Return App IsNot Nothing AndAlso App.Database IsNot Nothing AndAlso App.Database.OLEDBConnection IsNot Nothing
        End Function

        ''' <summary>Rows of a SELECT; at most MaxZeilen rows when MaxZeilen &gt; 0. Columns stay editable.</summary>
        Public Shared Function Tabelle(App As clsApplication, MaxZeilen As Integer, Sql As String, ParamArray Werte() As Object) As DataTable
            ' Without a connection the result is an empty table with no columns, so a grid shows
            ' nothing and NamenSpalte.Setze builds an empty name list.
            If Not Verbunden(App) Then Return New DataTable
            ' The values go through clsAccess.Parameter and run on the open transaction with the
            ' database's timeout; MaxZeilen is passed on unchanged, and the callers shown pass 0.
            Return App.NetObjects.Access.GetDataTable(App.Database.OLEDBConnection, Sql, clsAccess.Parameter(Werte), App.Database.OLEDBTransaction, MaxZeilen, App.Database.CommandTimeOut)
        End Function

        Public Shared Function Ausfuehren(App As clsApplication, Sql As String, ParamArray Werte() As Object) As Integer
            ' Without a connection nothing is executed and 0 is returned as the count.
            If Not Verbunden(App) Then Return 0
            Return App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, Sql, clsAccess.Parameter(Werte), App.Database.OLEDBTransaction, App.Database.CommandTimeOut)
        End Function

        Public Shared Function Wert(App As clsApplication, Sql As String, ParamArray Werte() As Object) As Object
            If Not Verbunden(App) Then Return Nothing
            Return App.NetObjects.Access.ExecuteScalar(App.Database.OLEDBConnection, Sql, clsAccess.Parameter(Werte), App.Database.OLEDBTransaction, App.Database.CommandTimeOut)
        End Function

        ''' <summary>Writes the added, changed and deleted rows of Dt to the table (key column Schluessel).
        ''' Only columns of Dt that are listed in Spalten are written. New rows without a key get a new GUID.</summary>
        Public Shared Function Speichern(App As clsApplication, TabellenName As String, Schluessel As String, Dt As DataTable, ParamArray Spalten() As String) As Boolean
            ' When this returns False the rows keep their pending states, so a later call can
            ' still write them.
            If Dt Is Nothing OrElse Not Verbunden(App) Then Return False
            ' Every row is visited, but Unchanged and Detached rows match no case and are skipped.
            For Each Zeile As DataRow In Dt.Rows
                Select Case Zeile.RowState
                    Case DataRowState.Deleted
                        ' A Deleted row only gives access to its Original values, so the key to
                        ' delete by is read from that version.
                        Ausfuehren(App, "DELETE FROM " & TabellenName & " WHERE " & Schluessel & " = @p0", Zeile(Schluessel, DataRowVersion.Original))
                    Case DataRowState.Added, DataRowState.Modified
                        ' Only Added rows get a key filled in, and only when it is null or empty;
                        ' Modified rows keep their key.
                        If Zeile.RowState = DataRowState.Added AndAlso (Zeile.IsNull(Schluessel) OrElse CStr(Zeile(Schluessel)) = "") Then
                            ' This uses the same brace-enclosed, upper-case format as NeueGUID.
                            Zeile(Schluessel) = Guid.NewGuid().ToString("B").ToUpperInvariant()
                        End If
                        ' Parameter order: the values of Spalten become @p0 to @p(n-1) in list
                        ' order and the key becomes @pn; with the nine columns of cSchreibbar the
                        ' key is @p9.
                        Dim Werte As New List(Of Object)
                        For Each S In Spalten
                            Werte.Add(Zeile(S))
                        Next
                        Werte.Add(Zeile(Schluessel))
                        Dim Sql As String
                        If Zeile.RowState = DataRowState.Added Then
                            ' For nine columns the placeholders run @p0 to @p9, and the key comes
                            ' last in both the column list and the values.
                            Sql = "INSERT INTO " & TabellenName & " (" & String.Join(", ", Spalten) & ", " & Schluessel & ") VALUES (" &
                                  String.Join(", ", Enumerable.Range(0, Spalten.Length + 1).Select(Function(i) "@p" & i)) & ")"
                        Else
                            ' The indexed Select pairs each column with its own placeholder, such
                            ' as "ID_AddIn = @p0, GUID_Group = @p1", and the key is matched as @p9
                            ' when there are nine columns.
                            Sql = "UPDATE " & TabellenName & " SET " & String.Join(", ", Spalten.Select(Function(S, i) S & " = @p" & i)) &
                                  " WHERE " & Schluessel & " = @p" & Spalten.Length
                        End If
                        Ausfuehren(App, Sql, Werte.ToArray())
                End Select
            Next
            ' AcceptChanges runs only after every statement has succeeded. It removes the Deleted
            ' rows and marks the others Unchanged, so the next GetChanges returns Nothing. If a
            ' statement throws, this line is not reached and all pending states stay as they were.
            Dt.AcceptChanges()
            Return True
        End Function

        Public Shared Function NeueGUID() As String
            Return Guid.NewGuid().ToString("B").ToUpperInvariant()
        End Function
    End Class

    ''' <summary>A drop-down column over a key column of the rows: it shows and offers names and writes the key of the name
    ''' chosen (Mono's combo cell maps no key to a name).</summary>
    Public Class NamenSpalte
        Inherits DataGridViewComboBoxColumn

        ''' <summary>
        ''' A NULL Flag_Deleted counts as 0, so only places explicitly flagged are left out; ORDER
        ''' BY 2 sorts by the place name.
        ''' </summary>
        Public Const cOrte As String = "SELECT GUID_Ort, Ortsbezeichnung FROM tblGeometrie WHERE COALESCE(Flag_Deleted, 0) = 0 ORDER BY 2"
        ''' <summary>
        ''' The scientific name is shown only when the German name is NULL.
        ''' </summary>
        Public Const cArten As String = "SELECT ID_Art, COALESCE(Art_Deutsch, Art_Wissenschaftlich) FROM tblArten ORDER BY 2"
        ''' <summary>
        ''' The map goes from key to shown name. It ignores case, so a GUID written in different
        ''' case still finds its name.
        ''' </summary>
        Private ReadOnly _Namen As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Gives the grid its own column for each of the comma-separated fields, in this order (Mono generates its columns
        ''' again, as plain text, whenever the grid is shown); Verborgen: the fields not shown.</summary>
        Public Shared Sub Spalten(Grid As DataGridView, Felder As String, ParamArray Verborgen() As String)
            ' With generation off, binding a DataTable adds no columns; cells bind only through
            ' the DataPropertyName of the columns added here.
            Grid.AutoGenerateColumns = False
            ' For example, "GUID_Daten, ID_AddIn" yields "GUID_Daten" and "ID_AddIn", because the
            ' blanks after each comma are trimmed.
            For Each Feld In Felder.Split(","c).Select(Function(f) f.Trim())
                ' Name equals the field, so Setze and Grid.Columns(name) can find the column
                ' later; hidden columns stay bound.
                Grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = Feld, .DataPropertyName = Feld, .HeaderText = Feld, .Visible = Not Verborgen.Contains(Feld)})
            Next
        End Sub

        ''' <summary>Puts the drop-down in place of the grid's column Spalte.</summary>
        Public Shared Sub Setze(Grid As DataGridView, Spalte As String, Titel As String, Namen As IDictionary(Of String, String))
            Dim Alt = Grid.Columns(Spalte)
            ' A field with no column of that name leaves the grid unchanged.
            If Alt Is Nothing Then Return
            ' The NamenZelle template routes formatting and parsing through _Namen instead of the
            ' combo cell's own mapping.
            Dim Neu As New NamenSpalte With {.Name = Spalte, .DataPropertyName = Spalte, .HeaderText = Titel, .CellTemplate = New NamenZelle}
            ' Keys with an empty name are left out, so they show blank and cannot be chosen.
            For Each N In Namen.Where(Function(kv) kv.Value <> "")
                Neu._Namen(N.Key) = N.Value
            Next
            ' The drop-down offers names only, each once. When two keys share a name, choosing it
            ' writes the first key with that name.
            Neu.Items.AddRange(Neu._Namen.Values.Distinct().ToArray())
            ' The new column is inserted at the old index, so the column order built by Spalten is
            ' kept.
            Dim Index = Alt.Index
            Grid.Columns.Remove(Alt)
            Grid.Columns.Insert(Index, Neu)
        End Sub

        ''' <summary>The same with the keys and names of a SELECT (its first two columns).</summary>
        Public Shared Sub Setze(Grid As DataGridView, Spalte As String, Titel As String, App As clsApplication, Sql As String)
            ' Both columns go through Convert.ToString, so a NULL name becomes "" and Setze drops
            ' it. A key that repeats in the first column makes ToDictionary throw.
            Setze(Grid, Spalte, Titel, clsModulDaten.Tabelle(App, 0, Sql).Rows.Cast(Of DataRow).ToDictionary(Function(r) Convert.ToString(r(0)), Function(r) Convert.ToString(r(1))))
        End Sub

        Friend Class NamenZelle
            Inherits DataGridViewComboBoxCell

            Private ReadOnly Property Namen As Dictionary(Of String, String)
                Get
                    ' The cast assumes the cell belongs to a NamenSpalte, as Setze arranges
                    ' through CellTemplate.
                    Return CType(OwningColumn, NamenSpalte)._Namen
                End Get
            End Property

            Public Overrides ReadOnly Property ValueType As Type
                Get
                    ' Object lets the cell hold the bound key as it is, whether it is an integer
                    ' ID_Art or a string GUID_Ort.
                    Return GetType(Object)
                End Get
            End Property

            Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As ComponentModel.TypeConverter,
                                                           formattedValueTypeConverter As ComponentModel.TypeConverter, context As DataGridViewDataErrorContexts) As Object
                Dim Name As String = ""
                ' A key missing from the map, or a null key, shows as an empty cell rather than
                ' the raw key.
                Return If(Namen.TryGetValue(Convert.ToString(value), Name), Name, "")
            End Function

            Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As ComponentModel.TypeConverter,
                                                          valueTypeConverter As ComponentModel.TypeConverter) As Object
                ' When no name matches, FirstOrDefault returns a default pair whose Key is
                ' Nothing, and that becomes the cell value.
                Return Namen.FirstOrDefault(Function(kv) kv.Value = Convert.ToString(formattedValue)).Key
            End Function
        End Class
    End Class

    ''' <summary>Base of the list-like module controls: a grid, row counts, column fitting and a context menu.</summary>
    Public Class ctlModulListe
        Inherits UserControl

        ''' <summary>
        ''' The grid starts read-only, and users cannot add or delete rows through it. The context
        ''' menu starts empty and is filled by Menue.
        ''' </summary>
        Protected WithEvents Grid As New DataGridView With {
            .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False, .ContextMenuStrip = New ContextMenuStrip()}
        Protected _App As clsApplication

        Public Sub New()
            Controls.Add(Grid)
        End Sub

        Public Overridable Property Application As clsApplication
            Get
                Return _App
            End Get
            Set(value As clsApplication)
                _App = value
            End Set
        End Property

        Public ReadOnly Property NumRows As Integer
            Get
                Return Grid.Rows.Count
            End Get
        End Property

        Public ReadOnly Property NumColumns As Integer
            Get
                Return Grid.Columns.Count
            End Get
        End Property

        Public ReadOnly Property NumSelected As Integer
            Get
                Return Grid.SelectedRows.Count
            End Get
        End Property

        Public Sub SetColumnWidthsResizeToFit(nMaxWidth As Integer, bFast As Boolean)
            ' bFast measures only the displayed rows. The widths are then capped, and nMaxWidth of
            ' 0 or less means no cap.
            Grid.AutoResizeColumns(If(bFast, DataGridViewAutoSizeColumnsMode.DisplayedCells, DataGridViewAutoSizeColumnsMode.AllCells))
            If nMaxWidth <= 0 Then Return
            For Each Spalte As DataGridViewColumn In Grid.Columns
                If Spalte.Width > nMaxWidth Then Spalte.Width = nMaxWidth
            Next
        End Sub

        Protected ReadOnly Property Daten As DataTable
            Get
                ' This is Nothing until Zeige has bound a DataTable, and callers use that to tell
                ' that nothing is loaded.
                Return TryCast(Grid.DataSource, DataTable)
            End Get
        End Property

        Protected Sub Zeige(Dt As DataTable)
            ' Replacing the DataSource keeps the columns built by NamenSpalte.Spalten, because
            ' AutoGenerateColumns is off.
            Grid.DataSource = Dt
        End Sub

        ''' <summary>Distinct non-empty values of a column in the selected rows (optionally only rows where Bedingung holds).</summary>
        Protected Function Auswahl(Spalte As String, Optional Bedingung As Func(Of DataRow, Boolean) = Nothing) As List(Of String)
            Dim Liste As New List(Of String)
            For Each Zeile As DataGridViewRow In Grid.SelectedRows
                Dim R = TryCast(Zeile.DataBoundItem, DataRowView)
                ' Rows with a null value in the column, and rows not bound to a DataRowView, are
                ' skipped.
                If R Is Nothing OrElse R.Row.IsNull(Spalte) Then Continue For
                If Bedingung IsNot Nothing AndAlso Not Bedingung(R.Row) Then Continue For
                Dim S As String = CStr(R.Row(Spalte))
                ' The list keeps the order in which values are first met in SelectedRows, with
                ' each value once.
                If S <> "" AndAlso Not Liste.Contains(S) Then Liste.Add(S)
            Next
            Return Liste
        End Function

        Protected Sub Menue(Text As String, Aktion As Action)
            Grid.ContextMenuStrip.Items.Add(Text, Nothing, Sub() Aktion())
        End Sub

        ''' <summary>Lets the user choose the visible columns.</summary>
        Public Sub ShowSpaltenkonfiguration()
            Using F As New Form With {.Text = "Spaltenkonfiguration", .Width = 320, .Height = 420, .StartPosition = FormStartPosition.CenterParent}
                Dim Liste As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
                ' Columns whose name starts with "_" are never offered, so their visibility cannot
                ' be changed here.
                Dim Spalten = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) Not c.Name.StartsWith("_")).ToList()
                For Each Spalte In Spalten
                    ' Items are added in the order of Spalten, so item i matches Spalten(i) in the
                    ' loop below.
                    Liste.Items.Add(Spalte.HeaderText, Spalte.Visible)
                Next
                Dim Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                F.Controls.Add(Liste)
                F.Controls.Add(Ok)
                ' Closing the dialog any other way leaves every column's visibility as it was.
                If F.ShowDialog(Me) <> DialogResult.OK Then Return
                For i As Integer = 0 To Spalten.Count - 1
                    Spalten(i).Visible = Liste.GetItemChecked(i)
                Next
            End Using
        End Sub

        ''' <summary>Writes the visible columns of the grid to a CSV file (semicolon separated); "" asks for the file.</summary>
        Public Function SaveTable(FileName As String) As Boolean
            If String.IsNullOrEmpty(FileName) Then FileName = Dateiwahl(True, "CSV-Dateien|*.csv", "Liste.csv")
            If FileName = "" OrElse Grid.Columns.Count = 0 Then Return False
            ' Columns are written in the order the user sees, which is DisplayIndex, not
            ' collection order.
            Dim Spalten = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            Dim Zeilen As New List(Of String) From {String.Join(";", Spalten.Select(Function(c) c.HeaderText))}
            For Each Zeile As DataGridViewRow In Grid.Rows
                ' FormattedValue makes drop-down columns export names, not keys. Semicolons inside
                ' values become commas, so every line keeps the same number of fields.
                Zeilen.Add(String.Join(";", Spalten.Select(Function(c) Convert.ToString(Zeile.Cells(c.Index).FormattedValue).Replace(";", ","))))
            Next
            System.IO.File.WriteAllLines(FileName, Zeilen, System.Text.Encoding.UTF8)
            Return True
        End Function

        ''' <summary>File chooser; "" = cancelled.</summary>
        Protected Function Dateiwahl(IsSpeichern As Boolean, Filter As String, Vorschlag As String) As String
            ' Both dialogs share the FileDialog base, so one block serves saving and opening.
            Using D As FileDialog = If(IsSpeichern, CType(New SaveFileDialog, FileDialog), New OpenFileDialog)
                D.Filter = Filter
                D.FileName = Vorschlag
                Return If(D.ShowDialog(Me) = DialogResult.OK, D.FileName, "")
            End Using
        End Function

        ''' <summary>Tells the user that a function has no implementation in this edition.</summary>
        Protected Sub NichtVerfuegbar(Funktion As String)
            ' This needs Application to be set first, because _App is used without a check.
            _App.ShowTaskDialog(Me, Funktion, "«" & Funktion & "» ist in dieser Ausgabe nicht verfügbar.", Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

        Protected Sub Hinweis(Titel As String, Text As String)
            _App.ShowTaskDialog(Me, Titel, Text, Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

        Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs) Handles Grid.SelectionChanged
            ' Every selection change reaches the overridable hook; ctlModulDatensaetze uses it to
            ' raise BeobachtungChanged.
            AuswahlGeaendert()
        End Sub

        Protected Overridable Sub AuswahlGeaendert()
        End Sub
    End Class

End Namespace
