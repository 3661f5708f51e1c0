' Pictures and documents: lists tblFilesMapping (newest first, limited), with a caller-set SQL filter.
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls.DevEx

    ''' <summary>
    ''' Lists tblFilesMapping rows under an optional raw SQL condition. The menu entries raise the
    ''' selected GUID_File values as events for the host to act on.
    ''' </summary>
    Public Class FileManager
        Inherits ctlModulListe

        Public Event SearchBeobachtungen(GUID_Files As List(Of String))
        Public Event SearchOrte(GUID_Files As List(Of String))
        Public Event EditFiles(GUID_Files As List(Of String))
        Public Event RefreshStatusBar()

        ''' <summary>Rows shown without a filter; more are reached through the search.</summary>
        Private Const cMaxZeilen As Integer = 5000
        ''' <summary>
        ''' Raw SQL condition, set only through SetFilter; "" means none.
        ''' </summary>
        Private _Where As String = ""

        Public Property WhereClauseCaption As String = ""
        Public ReadOnly Property GesamtAnzahl As Integer
        Public ReadOnly Property IstBegrenzt As Boolean
            Get
                ' True when more rows match than are shown. For example, 7200 matches with 5000
                ' loaded gives True.
                Return GesamtAnzahl > NumRows
            End Get
        End Property

        Public ReadOnly Property NumFilteredRows As Integer
            Get
                Return NumRows
            End Get
        End Property

        ''' <summary>
        ''' Passes straight through to the grid's MultiSelect.
        ''' </summary>
        Public Property IsAllowMultiSelect As Boolean
            Get
                Return Grid.MultiSelect
            End Get
            Set(value As Boolean)
                Grid.MultiSelect = value
            End Set
        End Property

        Public Sub New()
            Menue("Beobachtungen anzeigen", Sub() RaiseEvent SearchBeobachtungen(Auswahl("GUID_File")))
            Menue("Orte anzeigen", Sub() RaiseEvent SearchOrte(Auswahl("GUID_File")))
            Menue("Dateien bearbeiten", Sub() RaiseEvent EditFiles(Auswahl("GUID_File")))
        End Sub

        ''' <summary>Sets an SQL condition on tblFilesMapping ("" = none) and its caption, then reloads.</summary>
        Public Sub SetFilter(WhereClause As String, Caption As String)
            _Where = If(WhereClause, "")
            ' The caption is cleared when there is no condition, so an unfiltered list shows none.
            WhereClauseCaption = If(_Where.Trim = "", "", Caption)
            FillGrid(True)
        End Sub

        Public Sub FillGrid(IsForce As Boolean)
            Dim Bedingung As String = If(_Where.Trim = "", "1 = 1", _Where)
            ' Counts with the same condition as the list. A NULL result counts as 0.
            _GesamtAnzahl = CInt(If(clsModulDaten.Wert(_App, "SELECT COUNT(*) FROM tblFilesMapping WHERE " & Bedingung), 0))
            ' Loads at most cMaxZeilen rows, sorted by Dateiname.
            Zeige(clsModulDaten.Tabelle(_App, cMaxZeilen, "SELECT GUID_File, Dateiname, GUID_Parent, GUID_Import, Bemerkung FROM tblFilesMapping WHERE " &
                                        Bedingung & " ORDER BY Dateiname"))
            RaiseEvent RefreshStatusBar()
        End Sub

        ''' <summary>Writes the list of files shown to a CSV file the user chooses.</summary>
        Public Sub CreateDateiliste()
            SaveTable("")
        End Sub

        ''' <summary>
        ''' Same as FillGrid.
        ''' </summary>
        Public Sub RefreshData(IsForce As Boolean)
            FillGrid(IsForce)
        End Sub

        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent RefreshStatusBar()
        End Sub
    End Class

End Namespace
