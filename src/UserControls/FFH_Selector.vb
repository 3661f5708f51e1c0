' Selection panels of the FFH monitoring shown in the navigation pane, and the names of the FFH analysis tools.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls.DevEx

    ''' <summary>A list of (ID, title) rows; the FFH monitoring follows the selected entry.</summary>
    Public Class FFH_AuswahlBase
        Inherits UserControl

        ''' <summary>
        ''' Raised on every SelectedIndexChanged, including the changes Laden causes when it rebinds
        ''' or reselects.
        ''' </summary>
        Public Event AuswahlGeaendert()

        ''' <summary>
        ''' With IntegralHeight off, the docked list fills its whole height instead of snapping to
        ''' whole rows.
        ''' </summary>
        Private ReadOnly _Liste As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Private _App As clsApplication

        ''' <summary>
        ''' Fixed by each subclass. It must return the columns ID and Titel, otherwise Laden binds
        ''' nothing.
        ''' </summary>
        Private ReadOnly Sql As String

        ''' <summary>
        ''' Protected, so only the subclasses below supply the query.
        ''' </summary>
        Protected Sub New(Abfrage As String)
            Sql = Abfrage
            Controls.Add(_Liste)
            AddHandler _Liste.SelectedIndexChanged, Sub() RaiseEvent AuswahlGeaendert()
        End Sub

        ''' <summary>
        ''' Setting the application loads the list straight away from it.
        ''' </summary>
        Public Property Application As clsApplication
            Get
                Return _App
            End Get
            Set(value As clsApplication)
                _App = value
                Laden()
            End Set
        End Property

        ''' <summary>Reloads the entries and keeps the selected ID if it is still there.</summary>
        Public Sub Laden()
            ' The current ID is read before rebinding; it is 0 when nothing is selected.
            Dim Alt As Integer = ID
            Dim Dt = clsModulDaten.Tabelle(_App, 0, Sql)
            _Liste.DisplayMember = "Titel"
            _Liste.ValueMember = "ID"
            ' A result without an ID column leaves the list unbound, and the selection is not
            ' touched.
            _Liste.DataSource = If(Dt.Columns.Contains("ID"), Dt, Nothing)
            If Dt.Columns.Contains("ID") Then
                Dim I = Dt.Rows.Cast(Of DataRow).ToList().FindIndex(Function(r) Convert.ToInt32(r("ID")) = Alt)
                ' Keeps the old ID's row, else takes the first row, else -1 for an empty result.
                ' For example, if year 2019 vanished from a list of 2020 and 2021, row 0 (2020) is
                ' selected.
                _Liste.SelectedIndex = If(I >= 0, I, If(Dt.Rows.Count > 0, 0, -1))
            End If
        End Sub

        Public ReadOnly Property ID As Integer
            Get
                Dim R = TryCast(_Liste.SelectedItem, DataRowView)
                ' 0 stands for "no selection".
                Return If(R Is Nothing, 0, Convert.ToInt32(R("ID")))
            End Get
        End Property

        Public ReadOnly Property Titel As String
            Get
                Dim R = TryCast(_Liste.SelectedItem, DataRowView)
                Return If(R Is Nothing, "", Convert.ToString(R("Titel")))
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return _Liste.SelectedIndex
            End Get
        End Property

        Public ReadOnly Property Anzahl As Integer
            Get
                Return _Liste.Items.Count
            End Get
        End Property

        Public Sub Waehle(NeuerIndex As Integer)
            ' Out-of-range indexes are ignored and leave the selection as it is.
            If NeuerIndex >= 0 AndAlso NeuerIndex < _Liste.Items.Count Then _Liste.SelectedIndex = NeuerIndex
        End Sub

        Public Sub WaehleID(NeueID As Integer)
            For i As Integer = 0 To _Liste.Items.Count - 1
                ' Selects the first row with that ID. No match leaves the selection unchanged.
                If Convert.ToInt32(CType(_Liste.Items(i), DataRowView)("ID")) = NeueID Then _Liste.SelectedIndex = i : Return
            Next
        End Sub
    End Class

    ''' <summary>Species with FFH ratings and the species of the FFH species groups (so a first rating can be entered).</summary>
    Public Class FFH_Selector
        Inherits FFH_AuswahlBase
        Public Sub New()
            ' Species rated in tblFFHBewertungen, plus species of special groups whose name starts
            ' with "FFH". The COALESCE shows the scientific name when the German one is NULL.
            MyBase.New("SELECT a.ID_Art AS ID, COALESCE(a.Art_Deutsch, a.Art_Wissenschaftlich) AS Titel FROM tblArten a WHERE a.ID_Art IN (SELECT ID_Art FROM tblFFHBewertungen WHERE ID_Art > 0) " &
                       "OR a.ID_Art IN (SELECT s.ID_Art FROM tblSpezielleArtengruppenArten s INNER JOIN tblSpezielleArtengruppen g ON g.ID_SpezielleGruppe = s.ID_SpezielleGruppe WHERE g.Artengruppe LIKE 'FFH%') ORDER BY Titel")
        End Sub
    End Class

    ''' <summary>Years with species ratings (summary page).</summary>
    Public Class FFH_Summary_Selector
        Inherits FFH_AuswahlBase
        Public Sub New()
            ' The year serves as both ID and Titel, so ID returns the year itself.
            MyBase.New("SELECT DISTINCT Jahr AS ID, Jahr AS Titel FROM tblFFHBewertungen WHERE ID_Art > 0 ORDER BY Jahr")
        End Sub
    End Class

    ''' <summary>Habitat types (tblFFHLRT).</summary>
    Public Class FFHLRT_Selector
        Inherits FFH_AuswahlBase
        Public Sub New()
            MyBase.New("SELECT ID_LRT AS ID, Bezeichnung AS Titel FROM tblFFHLRT ORDER BY Bezeichnung")
        End Sub
    End Class

    ''' <summary>Years with habitat-type ratings (summary page).</summary>
    Public Class FFHLRT_Summary_Selector
        Inherits FFH_AuswahlBase
        Public Sub New()
            ' ID_LRT > 0 picks habitat-type ratings, just as ID_Art > 0 picks species ratings
            ' above.
            MyBase.New("SELECT DISTINCT Jahr AS ID, Jahr AS Titel FROM tblFFHBewertungen WHERE ID_LRT > 0 ORDER BY Jahr")
        End Sub
    End Class

    ''' <summary>Menu names of the FFH species analysis tools.</summary>
    Public NotInheritable Class FFH_Analysis_Selector
        ''' <summary>
        ''' A private constructor: the class is used only through its shared functions.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function ToolName(Tool As eFFHAnalysisTool) As String
            ' The menu name is the enum value's description from clsEnums.
            Return clsEnums.GetEnumDescription(Tool)
        End Function

        Public Shared Function ToolDescription(Tool As eFFHAnalysisTool) As String
            ' A fixed German prefix followed by the tool name.
            Return "Bewertungsverlauf der Arten je Untersuchungsfläche und Jahr: " & ToolName(Tool)
        End Function
    End Class

    ''' <summary>Menu names of the FFH habitat-type analysis tools.</summary>
    Public NotInheritable Class FFHLRT_Analysis_Selector
        Private Sub New()
        End Sub

        Public Shared Function ToolName(Tool As eFFHLRTAnalysisTool) As String
            Return clsEnums.GetEnumDescription(Tool)
        End Function

        ''' <summary>
        ''' The habitat-type counterpart of the species description.
        ''' </summary>
        Public Shared Function ToolDescription(Tool As eFFHLRTAnalysisTool) As String
            Return "Bewertungsverlauf der Lebensraumtypen je Untersuchungsfläche und Jahr: " & ToolName(Tool)
        End Function
    End Class

End Namespace
