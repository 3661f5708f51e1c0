Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    ''' <summary>
    ''' Filter dialog: a WHERE condition over the table of the filter entity (observations:
    ''' tblDaten, places: tblGeometrie). The fields of the table are listed; a double click inserts
    ''' one. OK checks the condition against the database and returns it in ResultQuery.
    ''' </summary>
    Public Class frmQueryBuilder
        Inherits Form

        Private ReadOnly lstFelder As New ListBox With {.Height = 160}
        Private ReadOnly txtBedingung As New TextBox With {.Name = "txtBedingung", .Multiline = True, .Height = 110, .ScrollBars = ScrollBars.Vertical}
        Private ReadOnly lblInfo As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}

        Public Property Application As clsApplication
        Public Property FilterEntity As eFilterEntity
        ''' <summary>The confirmed WHERE condition (without "WHERE"); "" when none.</summary>
        Public Property ResultQuery As String = ""

        Public Sub New()
            Dim Felder = InitDialog(Me, "Filter", 520, 420, "Übernehmen")
            AddField(Felder, "Felder (Doppelklick fügt ein):", lstFelder)
            AddField(Felder, "Bedingung (SQL, z. B. tblDaten.Anzahl > 2):", txtBedingung)
            Felder.Controls.Add(lblInfo)
            AddHandler lstFelder.DoubleClick, Sub() If lstFelder.SelectedItem IsNot Nothing Then txtBedingung.SelectedText = EntityTable() & "." & lstFelder.SelectedItem.ToString & " "
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
            AddHandler Load, Sub() LoadFields()
        End Sub

        ''' <summary>The table the entity is filtered in (bat and bird filters go to the observation list too).</summary>
        Protected Function EntityTable() As String
            If FilterEntity = eFilterEntity.Beobachtungen OrElse FilterEntity = eFilterEntity.Fledermäuse OrElse FilterEntity = eFilterEntity.Vögel Then Return "tblDaten"
            Return "tblGeometrie"
        End Function

        ''' <summary>Sets the condition shown when the dialog opens.</summary>
        Protected Sub SetCondition(Bedingung As String)
            txtBedingung.Text = If(Bedingung, "")
        End Sub

        Private Sub LoadFields()
            lstFelder.Items.Clear()
            If Application Is Nothing Then Return
            Try
                For Each c As DataColumn In DbQuery(Application, "SELECT * FROM " & EntityTable() & " WHERE 1=0").Columns
                    lstFelder.Items.Add(c.ColumnName)
                Next
            Catch ex As Exception
                lblInfo.Text = ex.Message
            End Try
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            Dim Bedingung As String = txtBedingung.Text.Trim
            If Bedingung <> "" AndAlso Application IsNot Nothing Then
                Try
                    DbScalar(Application, "SELECT COUNT(*) FROM " & EntityTable() & " WHERE " & Bedingung)
                Catch ex As Exception
                    lblInfo.Text = "Die Bedingung ist ungültig: " & ex.Message
                    Return
                End Try
            End If
            ResultQuery = Bedingung
            DialogResult = DialogResult.OK
        End Sub

    End Class

    ''' <summary>The query dialog for one filter type; the result comes as clsQueryBuilderItem.</summary>
    Public Class frmEditQuery
        Inherits frmQueryBuilder

        Public Sub New(oApp As clsApplication, Entity As eFilterEntity)
            MyBase.New()
            Application = oApp
            FilterEntity = Entity
        End Sub

        ''' <summary>Opens the dialog with the condition of Item (if given) or Query.</summary>
        Public Sub InitForm(FilterType As clsFilterFields.eFilterType, Item As clsQueryBuilderItem, Query As String)
            If Item IsNot Nothing Then SetCondition(Item.Query) Else SetCondition(Query)
            Text = "Filter: " & FilterType.ToString
        End Sub

        ''' <summary>The confirmed condition.</summary>
        Public ReadOnly Property QueryBuilderItem As clsQueryBuilderItem
            Get
                Return New clsQueryBuilderItem With {.Query = ResultQuery}
            End Get
        End Property

    End Class

End Namespace

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>A filter condition built in the query dialogs.</summary>
    Public Class clsQueryBuilderItem
        ''' <summary>WHERE condition without "WHERE".</summary>
        Public Property Query As String = ""
    End Class

    Public Class clsFilterFields
        ''' <summary>Kind of filter a query dialog is opened for.</summary>
        Public Enum eFilterType
            Beobachtung = 0
            Fundort = 1
        End Enum
    End Class

End Namespace
