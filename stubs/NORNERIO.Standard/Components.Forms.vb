' Stand-in for the maker's general library: dialogs of NORNERIO.Standard.Components.Forms.DevEx (list search, window size).
Namespace NORNERIO.Standard.Components.Forms.DevEx

    ''' <summary>
    ''' Lets the user pick one row (or several, with MultiSelect) of a table. A search box filters the rows by
    ''' every shown text column except ExcludeSearchColumns. SelectedValue returns the IndexColumn value (or the
    ''' value of another column) of the chosen row.
    ''' </summary>
    Public Class frmListSearch
        Inherits NORNERIO.Standard.Controls.DevEx.frmBase

        ' One shared font: fonts left to the finalizer race libgdiplus/fontconfig under Mono.
        Private Shared ReadOnly _HeaderFont As New Font(SystemFonts.DefaultFont.FontFamily, 10, FontStyle.Bold)
        Private ReadOnly _Header As New Label With {.Dock = DockStyle.Top, .Height = 26, .Font = _HeaderFont, .Name = "lblHeader"}
        Private ReadOnly _Suche As New TextBox With {.Dock = DockStyle.Top, .Name = "txtSuche"}
        Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False,
                                                        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .Name = "grdListe"}
        Private ReadOnly _Option As New CheckBox With {.Dock = DockStyle.Bottom, .Visible = False, .Name = "chkOption", .Height = 24}
        Private ReadOnly _OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Name = "btnOK"}
        Private ReadOnly _Abbrechen As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Name = "btnAbbrechen"}
        Private _View As DataView
        Private _OptionCaption As String = ""
        Private _OptionTextTrue As String = ""
        Private _OptionTextFalse As String = ""

        Public Sub New(Titel As String, Ueberschrift As String)
            Text = If(Titel, "")
            HeaderTitle = Ueberschrift
            Size = New Size(520, 480)
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            ShowInTaskbar = False
            Dim knoepfe As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            knoepfe.Controls.AddRange(New Control() {_Abbrechen, _OK})
            Controls.Add(_Grid)
            Controls.Add(_Option)
            Controls.Add(knoepfe)
            Controls.Add(_Suche)
            Controls.Add(_Header)
            AcceptButton = _OK
            CancelButton = _Abbrechen
            AddHandler _Suche.TextChanged, Sub() Filtern()
            AddHandler _Grid.CellDoubleClick, Sub(s, e)
                                                  If e.RowIndex >= 0 Then DialogResult = DialogResult.OK
                                              End Sub
            AddHandler _Option.CheckedChanged, Sub() OptionText()
            AddHandler Shown, Sub() Anzeigen()
        End Sub

        Public Property HeaderTitle As String
            Get
                Return _Header.Text
            End Get
            Set(value As String)
                _Header.Text = If(value, "")
                _Header.Visible = _Header.Text <> ""
            End Set
        End Property

        Public Property Datatable As DataTable
        Public Property IndexColumn As String = ""
        Public Property ShowIndexColumn As Boolean = True
        Public Property VisibleColumns As New List(Of String)
        Public Property ExcludeSearchColumns As New List(Of String)
        Public ReadOnly Property ColumnCaptions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Property MultiSelect As Boolean
            Get
                Return _Grid.MultiSelect
            End Get
            Set(value As Boolean)
                _Grid.MultiSelect = value
            End Set
        End Property

        Public Property IsOptionVisible As Boolean
            Get
                Return _Option.Visible
            End Get
            Set(value As Boolean)
                _Option.Visible = value
            End Set
        End Property

        Public Property OptionCaption As String
            Get
                Return _OptionCaption
            End Get
            Set(value As String)
                _OptionCaption = If(value, "") : OptionText()
            End Set
        End Property

        Public Property OptionTextTrue As String
            Get
                Return _OptionTextTrue
            End Get
            Set(value As String)
                _OptionTextTrue = If(value, "") : OptionText()
            End Set
        End Property

        Public Property OptionTextFalse As String
            Get
                Return _OptionTextFalse
            End Get
            Set(value As String)
                _OptionTextFalse = If(value, "") : OptionText()
            End Set
        End Property

        Public Property OptionChecked As Boolean
            Get
                Return _Option.Checked
            End Get
            Set(value As Boolean)
                _Option.Checked = value
            End Set
        End Property

        Private Sub OptionText()
            Dim zusatz As String = If(_Option.Checked, _OptionTextTrue, _OptionTextFalse)
            _Option.Text = _OptionCaption & If(zusatz <> "", " (" & zusatz & ")", "")
        End Sub

        Private Sub Anzeigen()
            If Datatable Is Nothing Then Exit Sub
            _View = New DataView(Datatable)
            _Grid.DataSource = _View
            For Each col As DataGridViewColumn In _Grid.Columns
                Dim sichtbar As Boolean = If(VisibleColumns IsNot Nothing AndAlso VisibleColumns.Count > 0,
                                             VisibleColumns.Contains(col.DataPropertyName, StringComparer.OrdinalIgnoreCase), True)
                If String.Equals(col.DataPropertyName, IndexColumn, StringComparison.OrdinalIgnoreCase) Then sichtbar = ShowIndexColumn OrElse (VisibleColumns IsNot Nothing AndAlso VisibleColumns.Contains(IndexColumn))
                col.Visible = sichtbar
                Dim caption As String = Nothing
                If ColumnCaptions.TryGetValue(col.DataPropertyName, caption) Then col.HeaderText = caption
            Next
            _Suche.Focus()
        End Sub

        Private Sub Filtern()
            If _View Is Nothing Then Exit Sub
            Dim s As String = _Suche.Text.Trim.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
            If s = "" Then
                _View.RowFilter = ""
                Exit Sub
            End If
            Dim teile As New List(Of String)
            For Each c As DataColumn In Datatable.Columns
                If ExcludeSearchColumns IsNot Nothing AndAlso ExcludeSearchColumns.Contains(c.ColumnName, StringComparer.OrdinalIgnoreCase) Then Continue For
                If VisibleColumns IsNot Nothing AndAlso VisibleColumns.Count > 0 AndAlso Not VisibleColumns.Contains(c.ColumnName, StringComparer.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(c.ColumnName, IndexColumn, StringComparison.OrdinalIgnoreCase) Then Continue For
                teile.Add("CONVERT([" & c.ColumnName.Replace("]", "\]") & "], System.String) LIKE '%" & s & "%'")
            Next
            _View.RowFilter = String.Join(" OR ", teile)
        End Sub

        Private Function Zeilen() As List(Of DataRowView)
            Dim l As New List(Of DataRowView)
            For Each r As DataGridViewRow In _Grid.SelectedRows
                Dim v As DataRowView = TryCast(r.DataBoundItem, DataRowView)
                If v IsNot Nothing Then l.Add(v)
            Next
            If l.Count = 0 AndAlso _Grid.CurrentRow IsNot Nothing AndAlso TypeOf _Grid.CurrentRow.DataBoundItem Is DataRowView Then l.Add(CType(_Grid.CurrentRow.DataBoundItem, DataRowView))
            Return l
        End Function

        ''' <summary>The value of the column (IndexColumn when omitted) in the chosen row; Nothing when no row is chosen.</summary>
        Public ReadOnly Property SelectedValue(Optional Spalte As String = "") As Object
            Get
                Dim l = Zeilen()
                If l.Count = 0 Then Return Nothing
                Dim c As String = If(String.IsNullOrEmpty(Spalte), IndexColumn, Spalte)
                If Not l(0).Row.Table.Columns.Contains(c) Then Return Nothing
                Return l(0)(c)
            End Get
        End Property

        ''' <summary>The IndexColumn values of all chosen rows, as text.</summary>
        Public ReadOnly Property SelectedValues As List(Of String)
            Get
                Return Zeilen().Where(Function(v) v.Row.Table.Columns.Contains(IndexColumn)).Select(Function(v) CStr(If(TypeOf v(IndexColumn) Is DBNull, "", v(IndexColumn)))).ToList
            End Get
        End Property

    End Class

    ''' <summary>Lets the user choose a fixed window size for the form; OK resizes the form (the caller places it).</summary>
    Public Class frmFormSize
        Inherits NORNERIO.Standard.Controls.DevEx.frmBase

        Private ReadOnly _Ziel As Form
        Private ReadOnly _Liste As New ListBox With {.Dock = DockStyle.Fill, .Name = "lstGroessen"}
        Private Shared ReadOnly _Groessen As Size() = {New Size(1024, 768), New Size(1280, 720), New Size(1280, 800), New Size(1280, 1024),
                                                       New Size(1366, 768), New Size(1440, 900), New Size(1600, 900), New Size(1920, 1080)}

        Public Sub New(Ziel As Form)
            _Ziel = Ziel
            Text = "Feste Fenstergröße"
            Size = New Size(300, 340)
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            For Each s In _Groessen
                _Liste.Items.Add(s.Width & " x " & s.Height)
            Next
            If Ziel IsNot Nothing Then
                Dim i As Integer = Array.IndexOf(_Groessen, Ziel.Size)
                _Liste.SelectedIndex = If(i >= 0, i, 0)
            End If
            Dim ok As New Button With {.Text = "OK", .Name = "btnOK"}
            Dim abbrechen As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Name = "btnAbbrechen"}
            AddHandler ok.Click, Sub()
                                     Anwenden()
                                     DialogResult = DialogResult.OK
                                 End Sub
            AddHandler _Liste.DoubleClick, Sub()
                                               Anwenden()
                                               DialogResult = DialogResult.OK
                                           End Sub
            Dim knoepfe As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            knoepfe.Controls.AddRange(New Control() {abbrechen, ok})
            Controls.Add(_Liste)
            Controls.Add(knoepfe)
            AcceptButton = ok
            CancelButton = abbrechen
        End Sub

        Private Sub Anwenden()
            If _Ziel Is Nothing OrElse _Liste.SelectedIndex < 0 Then Exit Sub
            _Ziel.WindowState = FormWindowState.Normal
            _Ziel.Size = _Groessen(_Liste.SelectedIndex)
        End Sub

    End Class

End Namespace
