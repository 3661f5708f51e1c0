Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    ''' <summary>
    ''' Species search over tblArten: a search text filters German and scientific names; OK returns
    ''' the system code of the chosen species.
    ''' </summary>
    Public Class frmSearchArt
        Inherits Form

        ''' <summary>
        ''' The application whose database RefreshForm reads tblArten from through DbQuery.
        ''' </summary>
        Private ReadOnly _App As clsApplication
        Private ReadOnly txtSuche As New TextBox With {.Name = "txtSuche"}
        Private ReadOnly lstArten As New ListView With {.View = View.Details, .FullRowSelect = True, .HideSelection = False, .Height = 300}
        Private ReadOnly chkChilds As New CheckBox With {.Text = "Untergeordnete Taxa einschließen", .AutoSize = True}
        ''' <summary>
        ''' Species rows loaded by RefreshForm. FillList filters them in memory, so typing a search
        ''' text never queries the database again. Until RefreshForm runs this is Nothing and the
        ''' list stays empty.
        ''' </summary>
        Private _Arten As DataTable

        ''' <summary>
        ''' RefreshForm hides the checkbox when this is False, and SearchChilds then returns False
        ''' even if the box was ticked before.
        ''' </summary>
        Public Property CanSearchChilds As Boolean = True
        ''' <summary>
        ''' Only takes effect on the list when RefreshForm is called.
        ''' </summary>
        Public Property MultiSelect As Boolean = False
        ''' <summary>Only species whose system code starts with this ("" = all).</summary>
        Public Property Root_SystemCode As String = ""
        ''' <summary>Only species of this species group (0 = all).</summary>
        Public Property Root_Gruppe As Integer = 0
        ''' <summary>Whether the category may be changed; this form searches all categories and offers no category choice.</summary>
        Public Property Kategorie_Locked As Boolean = False

        ''' <summary>
        ''' The constructor only lays out the dialog and wires events; the list stays empty until
        ''' the caller sets the filter properties and calls RefreshForm.
        ''' </summary>
        Public Sub New(oApp As clsApplication)
            _App = oApp
            Dim Felder = InitDialog(Me, "Art suchen", 560, 470, "Auswählen")
            AddField(Felder, "Suchtext:", txtSuche)
            lstArten.Columns.Add("Deutscher Name", 200)
            lstArten.Columns.Add("Wissenschaftlicher Name", 220)
            lstArten.Columns.Add("Systemcode", 100)
            AddField(Felder, "", lstArten)
            Felder.Controls.Add(chkChilds)
            ' Every keystroke refilters the loaded rows.
            AddHandler txtSuche.TextChanged, Sub() FillList()
            ' A double click goes through the OK button, so the same selection check decides
            ' whether the dialog closes.
            AddHandler lstArten.DoubleClick, Sub() OkButton(Me).PerformClick()
            ' Without a selected species the dialog stays open, because DialogResult is left
            ' unset.
            AddHandler OkButton(Me).Click, Sub() If lstArten.SelectedItems.Count > 0 Then DialogResult = DialogResult.OK
        End Sub

        ''' <summary>True when the child taxa shall be included.</summary>
        Public ReadOnly Property SearchChilds As Boolean
            Get
                ' Both conditions are needed: a ticked box counts only while child search is
                ' allowed.
                Return CanSearchChilds AndAlso chkChilds.Checked
            End Get
        End Property

        ''' <summary>System code(s) of the chosen species; several are joined by ";".</summary>
        Public ReadOnly Property Selected_SystemCode As String
            Get
                ' Index 2 is the "Systemcode" column, as the third column added in the
                ' constructor. For example, two selected species give "code1;code2" in the order
                ' of SelectedItems.
                Return String.Join(";", lstArten.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
            End Get
        End Property

        ''' <summary>Loads the species anew and applies the settings.</summary>
        Public Sub RefreshForm()
            chkChilds.Visible = CanSearchChilds
            lstArten.MultiSelect = MultiSelect
            ' "WHERE 1=1" lets each optional condition below be appended with " AND" whether or
            ' not an earlier one was added.
            Dim Sql As String = "SELECT * FROM tblArten WHERE 1=1"
            Dim Parameter As New List(Of Object)
            If Root_SystemCode <> "" Then
                Sql &= " AND SystemCode LIKE @sc"
                ' Parameters go in as alternating name/value pairs. The trailing "%" makes LIKE a
                ' prefix match, so a root code "12" finds "12", "120", "1234" and so on.
                Parameter.AddRange({"@sc", Root_SystemCode & "%"})
            End If
            If Root_Gruppe <> 0 Then
                Sql &= " AND ID_Gruppe = @gr"
                Parameter.AddRange({"@gr", Root_Gruppe})
            End If
            ' FillList runs at once, so the current search text applies to the freshly loaded
            ' rows.
            _Arten = DbQuery(_App, Sql & " ORDER BY Art_Deutsch", Parameter.ToArray)
            FillList()
        End Sub

        ''' <summary>
        ''' A missing column or a database null both give "", so the list and the search still work
        ''' when tblArten lacks a name column.
        ''' </summary>
        Private Shared Function Feld(r As DataRow, Name As String) As String
            If Not r.Table.Columns.Contains(Name) OrElse r.IsNull(Name) Then Return ""
            Return r(Name).ToString
        End Function

        Private Sub FillList()
            ' BeginUpdate and EndUpdate suppress redrawing while the list is rebuilt row by row.
            lstArten.BeginUpdate()
            lstArten.Items.Clear()
            If _Arten IsNot Nothing Then
                ' Both the search text and the names are lowercased, so matching ignores case; it
                ' is a substring match, so "adler" finds "Seeadler".
                Dim Suche As String = txtSuche.Text.Trim.ToLower
                For Each r As DataRow In _Arten.Rows
                    Dim d = Feld(r, "Art_Deutsch"), w = Feld(r, "Art_Wissenschaftlich")
                    ' A row is skipped only when a search text is given and neither name contains
                    ' it; an empty search text shows every loaded row.
                    If Suche <> "" AndAlso Not d.ToLower.Contains(Suche) AndAlso Not w.ToLower.Contains(Suche) Then Continue For
                    lstArten.Items.Add(New ListViewItem({d, w, Feld(r, "SystemCode")}))
                Next
            End If
            lstArten.EndUpdate()
        End Sub

    End Class

    ''' <summary>Asks for one value: a free text, or an entry of a list (IsDropDownList) with a tag each.</summary>
    Public Class frmInputItem
        Inherits Form

        Private ReadOnly lblHeader As New Label With {.AutoSize = True, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Private ReadOnly lblCaption As New Label With {.AutoSize = True}
        Private ReadOnly cboItems As New ComboBox With {.Name = "cboItems"}
        ''' <summary>
        ''' Tags run parallel to cboItems.Items, index for index. Only AddItem and ClearItems keep
        ''' both in step, so entries must not be added to the combo box any other way.
        ''' </summary>
        Private ReadOnly _Tags As New List(Of Object)

        Public Sub New()
            ' The title starts empty and is set later through Title.
            Dim Felder = InitDialog(Me, "", 420, 190, "OK")
            Felder.Controls.Add(lblHeader)
            Felder.Controls.Add(lblCaption)
            AddField(Felder, "", cboItems)
            ' OK closes the dialog without any check, even with an empty entry.
            AddHandler OkButton(Me).Click, Sub() DialogResult = DialogResult.OK
        End Sub

        Public Property Title As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Public Property HeaderText As String
            Get
                Return lblHeader.Text
            End Get
            Set(value As String)
                lblHeader.Text = value
            End Set
        End Property

        Public Property Caption As String
            Get
                Return lblCaption.Text
            End Get
            Set(value As String)
                lblCaption.Text = value
            End Set
        End Property

        Public Property IsDropDownList As Boolean
            Get
                Return cboItems.DropDownStyle = ComboBoxStyle.DropDownList
            End Get
            Set(value As Boolean)
                ' DropDownList allows only the listed entries; DropDown also accepts free text.
                cboItems.DropDownStyle = If(value, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        Public Sub ClearItems()
            cboItems.Items.Clear()
            _Tags.Clear()
        End Sub

        Public Sub AddItem(ItemText As String, Tag As Object)
            cboItems.Items.Add(ItemText)
            _Tags.Add(Tag)
        End Sub

        ''' <summary>Tag of the chosen entry (the text itself for a free entry).</summary>
        Public Property SelectedTag As Object
            Get
                ' A chosen list entry returns the tag at the same index. Otherwise the typed text
                ' itself is returned.
                If cboItems.SelectedIndex >= 0 Then Return _Tags(cboItems.SelectedIndex)
                Return cboItems.Text
            End Get
            Set(value As Object)
                ' Tags are compared by ToString, so an Integer tag 5 matches the value "5", and
                ' Nothing matches only a Nothing tag. The first match wins; no match gives -1,
                ' which clears the selection.
                cboItems.SelectedIndex = _Tags.FindIndex(Function(t) If(t Is Nothing, value Is Nothing, value IsNot Nothing AndAlso t.ToString = value.ToString))
            End Set
        End Property

    End Class

End Namespace
