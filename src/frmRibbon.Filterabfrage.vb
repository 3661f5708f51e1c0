' Lets the user narrow the observation list held in _Liste by one lookup attribute at a time.
' DoQuery maps a filter mode to a lookup table from the application's combo-box datasets, a value
' column, a window caption and the columns to show, or hands the species and date-range modes to
' DoQueryArt and DoQueryDatumsbereich. That table is shown in a frmListSearch dialog, and after OK
' the chosen value is read back and checked as a number or GUID, depending on the mode. It is then
' passed to _Liste.SetFilter. Cancelling, an unlisted mode or a value that fails its check ends
' the method without any SetFilter call.
Imports NORNERIO.Standard.Components.Forms.DevEx
Imports NORNERIO.Standard
Imports NORNERIO.MultiBaseCS.BaseClasses

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Runs one filter query for the mode nType in three stages: build the lookup table and dialog
    ''' settings per mode, show the search dialog, then validate the picked value and apply it to
    ''' _Liste with the same mode. The species-group mode is the one exception where the applied
    ''' mode differs from nType. All SetFilter calls here pass the same trailing arguments: two
    ''' empty strings and False.
    ''' </summary>
    Private Sub DoQuery(nType As clsBeobachtungenList.eFilterModus)
        Dim DT As DataTable = Nothing
        Dim IndexSpalte As String = ""
        Dim TextSpalte As String = "Suchen..."
        ' Columns the dialog shows. Most modes add only the dataset's DisplayMember, while the
        ' species-group mode adds the two fixed columns Gruppe and Typ.
        Dim VisibleCols As List(Of String) = New List(Of String)
        Dim sSearchVal As String = ""
        Dim SB As Text.StringBuilder
        ' These option settings are only changed by the species-group mode. With the defaults,
        ' every other mode gets a dialog with the option hidden and empty captions.
        Dim bOPtion As Boolean = False
        Dim sOptionCapt As String = ""
        Dim sTrueCapt As String = ""
        Dim sFalseCapt As String = ""
        ' Holds the option's starting state going into the dialog. Once the dialog closes with OK,
        ' it is overwritten with the user's choice, which the species-group branch then reads.
        Dim bOptionChecked As Boolean = True

        ' Without a list there is nothing to filter, so the method returns before any lookup table
        ' is loaded or any dialog is shown.
        If _Liste Is Nothing Then Exit Sub

        ' Each case fills DT, IndexSpalte, TextSpalte and VisibleCols from the same dataset type,
        ' through StdDataTable, ValueMember and DisplayMember. A mode with no case here leaves DT
        ' as Nothing, and the check after the Select then ends the method.
        Select Case nType
            ' The species and date-range modes use their own dialogs, so they return right away
            ' and never reach the shared list-search code below.
            Case clsBeobachtungenList.eFilterModus.fm_ARTID
                DoQueryArt()
                Exit Sub
            Case clsBeobachtungenList.eFilterModus.fm_Datum_Bis_Bis
                DoQueryDatumsbereich()
                Exit Sub
            Case clsBeobachtungenList.eFilterModus.fm_Korrektur
                ' Unlike most cases, this call passes True as the second argument and a non-empty
                ' final text. The correction value picked here must later pass the numeric check
                ' before it is applied.
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Korrekturkennzeichnungen, True, 0, 0, "", "Alle Korrektur-Elemente")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Korrekturkennzeichnungen)
                TextSpalte = "Nach Korrektureintrag filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Korrekturkennzeichnungen))
            ' This is the only mode that shows the dialog's option, and it starts checked. After
            ' OK, the option decides whether a special-group pick is applied as
            ' fm_ARTID_Auswahlliste (checked) or fm_ARTID_Gruppe_Spezielle (unchecked).
            Case clsBeobachtungenList.eFilterModus.fm_ARTID_Gruppe
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_TierartengruppenArt, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_TierartengruppenArt)
                TextSpalte = "Nach einer Artengruppe filtern"
                VisibleCols.Add("Gruppe")
                VisibleCols.Add("Typ")
                bOPtion = True
                bOptionChecked = True
                sOptionCapt = "Umfang"
                sTrueCapt = "Mit Synonymen und untergeordneten Arten"
                sFalseCapt = "Nur die Arten der Artengruppe"
            Case clsBeobachtungenList.eFilterModus.fm_eLTKat
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_ELTKategorie, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_ELTKategorie)
                TextSpalte = "Nach einer Kategorie filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_ELTKategorie))
            ' The owner and creator modes load the same staff dataset and differ only in caption.
            ' Each is applied under its own mode, with the pick checked as a GUID.
            Case clsBeobachtungenList.eFilterModus.fm_Besitzer
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Mitarbeiter, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Mitarbeiter)
                TextSpalte = "Nach einem Besitzer filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Mitarbeiter))
            Case clsBeobachtungenList.eFilterModus.fm_Ersteller
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Mitarbeiter, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Mitarbeiter)
                TextSpalte = "Nach einem Ersteller filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Mitarbeiter))
            ' The observer and TASKID modes share the observer dataset and caption. They only
            ' diverge in the apply stage, where each calls SetFilter with its own mode after a
            ' GUID check.
            Case clsBeobachtungenList.eFilterModus.fm_Beobachter,
                clsBeobachtungenList.eFilterModus.fm_TASKID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Beobachter, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Beobachter)
                TextSpalte = "Nach einem Beobachter filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Beobachter))
            Case clsBeobachtungenList.eFilterModus.fm_SammlungID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Sammlung, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Sammlung)
                TextSpalte = "Nach einer Sammlung filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Sammlung))
            Case clsBeobachtungenList.eFilterModus.fm_AtlasID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Atlas, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Atlas)
                TextSpalte = "Nach einem Atlas filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Atlas))
            Case clsBeobachtungenList.eFilterModus.fm_Herkunft
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Herkunft, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Herkunft)
                TextSpalte = "Nach einer Herkunft filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Herkunft))
            Case clsBeobachtungenList.eFilterModus.fm_DB_Herkunft
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_DBHerkunft, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_DBHerkunft)
                TextSpalte = "Nach einer Datenbankherkunft filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_DBHerkunft))
            Case clsBeobachtungenList.eFilterModus.fm_QuelleID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Quelle, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Quelle)
                TextSpalte = "Nach einer Quelle filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Quelle))
            Case clsBeobachtungenList.eFilterModus.fm_QuartiertypID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Quartiertyp, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Quartiertyp)
                TextSpalte = "Nach einem Quartiertyp filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Quartiertyp))
            Case clsBeobachtungenList.eFilterModus.fm_NachweisID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Nachweis, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Nachweis)
                TextSpalte = "Nach einem Nachweistyp filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Nachweis))
            Case clsBeobachtungenList.eFilterModus.fm_VerhaltenID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Verhalten, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Verhalten)
                TextSpalte = "Nach einem Verhalten filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Verhalten))
            ' This mode lists the cdt_Reproduktion dataset, so the value applied under
            ' fm_Mortalität_ID comes from that table's value column.
            Case clsBeobachtungenList.eFilterModus.fm_Mortalität_ID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Reproduktion, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Reproduktion)
                TextSpalte = "Nach einem Reproduktionsstatus filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Reproduktion))
            Case clsBeobachtungenList.eFilterModus.fm_StadiumID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Stadium, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Stadium)
                TextSpalte = "Nach einem Stadium filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Stadium))
            Case clsBeobachtungenList.eFilterModus.fm_SubstratID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Substrat, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Substrat)
                TextSpalte = "Nach einem Substrat filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Substrat))
            Case clsBeobachtungenList.eFilterModus.fm_Substratzustand
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_SubstratZustand, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_SubstratZustand)
                TextSpalte = "Nach einem Substratzustand filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_SubstratZustand))
            Case clsBeobachtungenList.eFilterModus.fm_Wuchsstelle
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Wuchsstelle, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Wuchsstelle)
                TextSpalte = "Nach einer Wuchsstelle filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Wuchsstelle))
            Case clsBeobachtungenList.eFilterModus.fm_VerwendungsID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Verwendung, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Verwendung)
                TextSpalte = "Nach einer Verwendung filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Verwendung))
            Case clsBeobachtungenList.eFilterModus.fm_AccuracyID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Accuracy, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Accuracy)
                TextSpalte = "Nach einer Herausgabegenauigkeit filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Accuracy))
            Case clsBeobachtungenList.eFilterModus.fm_ErweiterungID
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Erweiterung, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Erweiterung)
                TextSpalte = "Nach Daten aus einer Erweiterung filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Erweiterung))
            Case clsBeobachtungenList.eFilterModus.fm_Geschlecht
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Geschlecht, False, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Geschlecht)
                TextSpalte = "Nach einem Geschlecht filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Geschlecht))
            Case clsBeobachtungenList.eFilterModus.fm_Korrekturtyp
                ' The application edition decides which slice of correction types is offered. The
                ' aeAT edition keeps ID_Korrekturtyp below 100, and other editions keep values
                ' strictly between 100 and 200. For example, a type with ID 150 is listed only
                ' outside aeAT.
                If Application.Version.AppEdition = clsEnums.eAppEdition.aeAT Then
                    DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_KorrekturTyp, False, 0, 0, "ID_Korrekturtyp < 100", "")
                Else
                    DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_KorrekturTyp, False, 0, 0, "ID_Korrekturtyp > 100 AND ID_Korrekturtyp < 200", "")
                End If
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_KorrekturTyp)
                TextSpalte = "Nach einem Korrekturtyp filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_KorrekturTyp))
            Case clsBeobachtungenList.eFilterModus.fm_RL
                ' The row filter keeps rows with ID_Bundesland 0 plus those of the configured
                ' _App.System.Bundesland, appended as text. With a configured value of 5, the
                ' expression becomes "ID_Bundesland=0 OR ID_Bundesland=5". The caption shows the
                ' name that GetBundeslandName returns for that same value.
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Gefaehrdungsgrad, False, 0, 0, "ID_Bundesland=0 OR ID_Bundesland=" & _App.System.Bundesland, "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Gefaehrdungsgrad)
                TextSpalte = "Nach einem Rote-Liste-Status (" & NORNERIO.Standard.Components.clsGlobalFunctions.GetBundeslandName(_App.System.Bundesland) & ") filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Gefaehrdungsgrad))
            Case clsBeobachtungenList.eFilterModus.fm_RLD_DE
                ' This case uses the same threat-level dataset as fm_RL, but with a fixed
                ' ID_Bundesland literal instead of the configured value. It also passes True as
                ' the second argument and uses a fixed caption.
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Gefaehrdungsgrad, True, 0, 0, "ID_Bundesland=0 OR ID_Bundesland=20016", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Gefaehrdungsgrad)
                TextSpalte = "Nach einem Rote-Liste-Status (Deutschland) filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Gefaehrdungsgrad))
            Case clsBeobachtungenList.eFilterModus.fm_Natura2000
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Natura2000, True, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Natura2000)
                TextSpalte = "Nach einem Natura-2000-Status filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Natura2000))
            Case clsBeobachtungenList.eFilterModus.fm_Schutz
                DT = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.cdt_Schutz, True, 0, 0, "", "")
                IndexSpalte = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Schutz)
                TextSpalte = "Nach einem Schutzstatus nach BNatSchG filtern"
                VisibleCols.Add(_App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.cdt_Schutz))
        End Select
        ' DT is still Nothing when no case matched or when StdDataTable returned Nothing. Either
        ' way no dialog is shown.
        If DT Is Nothing Then Exit Sub

        ' The dialog is disposed at End Using. All reads of SelectedValue, SelectedValues and
        ' OptionChecked, including those in the second Select, happen inside this block while the
        ' dialog still exists.
        Using dlg As New frmListSearch("", "")
            ' The shared list-search style is applied before the per-mode properties below, so
            ' those settings are set after it.
            Application.NetObjects.Functions.SetStyle_ListSearch(dlg, Application)
            With dlg
                .Datatable = DT
                .IndexColumn = IndexSpalte
                .Text = TextSpalte
                .ShowIndexColumn = False
                .VisibleColumns = VisibleCols
                ' The exclusion list is cleared first so that only these two columns are left out
                ' of the text search, whatever the dialog held before. Excluding ID_Bundesland
                ' matters for the threat-level tables filtered on that column above.
                .ExcludeSearchColumns.Clear()
                .ExcludeSearchColumns.Add("STDTableRow")
                .ExcludeSearchColumns.Add("ID_Bundesland")
                .IsOptionVisible = bOPtion
                .OptionCaption = sOptionCapt
                .OptionTextTrue = sTrueCapt
                .OptionTextFalse = sFalseCapt
                .OptionChecked = bOptionChecked
                ' This caption mapping is added for every mode. It only shows up when the loaded
                ' table has a KorrekturElementStatusText column.
                .ColumnCaptions.Add("KorrekturElementStatusText", "Korrektur-Status")
                ' Only the four status modes (Natura 2000, both threat-level lists and protection
                ' status) allow several rows to be picked. Every other mode is single-select, so
                ' SelectedValue is enough for it.
                Select Case nType
                    Case clsBeobachtungenList.eFilterModus.fm_Natura2000, clsBeobachtungenList.eFilterModus.fm_RL,
                            clsBeobachtungenList.eFilterModus.fm_Schutz, clsBeobachtungenList.eFilterModus.fm_RLD_DE
                        .MultiSelect = True
                    Case Else
                        .MultiSelect = False
                End Select
                .ShowIcon = True
                ' Any result other than OK, such as Cancel or closing the window, ends the method
                ' with the current filter left as it was.
                If Not .ShowDialog(Me) = DialogResult.OK Then Exit Sub
                Select Case nType
                    Case clsBeobachtungenList.eFilterModus.fm_Natura2000, clsBeobachtungenList.eFilterModus.fm_RL,
                            clsBeobachtungenList.eFilterModus.fm_Schutz, clsBeobachtungenList.eFilterModus.fm_RLD_DE
                        ' With more than one pick, each value is wrapped in single quotes and
                        ' joined with commas. For example, picks 1 and 3 give the text '1','3'. A
                        ' single pick is passed as the plain SelectedValue text, without quotes.
                        If .SelectedValues.Count > 1 Then
                            SB = New Text.StringBuilder
                            For Each s As String In .SelectedValues
                                If SB.Length > 0 Then SB.Append(",")
                                SB.Append("'" & s & "'")
                            Next
                            sSearchVal = SB.ToString
                        Else
                            sSearchVal = .SelectedValue.ToString
                        End If
                        ' The option state is read back in both branches, so bOptionChecked now
                        ' reflects the user's choice. Only the species-group branch uses it.
                        bOptionChecked = .OptionChecked
                    Case Else
                        sSearchVal = .SelectedValue.ToString
                        bOptionChecked = .OptionChecked
                End Select
            End With
            ' Each apply branch reuses the mode it was opened with. Most modes first check the
            ' picked text and call Exit Sub when the check fails, so an unsuitable value never
            ' reaches SetFilter.
            Select Case nType
                Case clsBeobachtungenList.eFilterModus.fm_ARTID_Gruppe
                    ' For species groups, the generic value read above is replaced by the
                    ' ID_Gruppe column of the chosen row. A positive number there wins outright
                    ' and is applied as fm_ARTID_Gruppe, whatever the option says. IsNumber is
                    ' checked before CInt converts the text.
                    sSearchVal = dlg.SelectedValue("ID_Gruppe")
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) Then
                        If CInt(sSearchVal) > 0 Then
                            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_ARTID_Gruppe, sSearchVal, "", "", False)
                            Exit Sub
                        End If
                    End If
                    ' Only reached when ID_Gruppe was not a positive number. For example, a row
                    ' with ID_Gruppe 0 and ID_SpezielleGruppe 12 and the option unchecked is
                    ' applied as fm_ARTID_Gruppe_Spezielle with "12". If neither column holds a
                    ' positive number, no filter is set.
                    sSearchVal = dlg.SelectedValue("ID_SpezielleGruppe")
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) Then
                        If CInt(sSearchVal) > 0 Then
                            If bOptionChecked Then
                                _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_ARTID_Auswahlliste, sSearchVal, "", "", False)
                            Else
                                _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_ARTID_Gruppe_Spezielle, sSearchVal, "", "", False)
                            End If
                            Exit Sub
                        End If
                    End If
                Case clsBeobachtungenList.eFilterModus.fm_Korrektur
                    ' Correction entries must be numeric. Any other text ends the method without
                    ' calling SetFilter.
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Korrektur, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Ersteller
                    ' Owner, creator, observer, TASKID, collection, atlas, origin and
                    ' database-origin picks are keyed by GUIDs. Each of these branches calls
                    ' IsGUID and drops any value that fails it.
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Ersteller, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Besitzer
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Besitzer, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Beobachter
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Beobachter, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_TASKID
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_TASKID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_SammlungID
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_SammlungID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_AtlasID
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_AtlasID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Herkunft
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Herkunft, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_ErweiterungID
                    ' The extension, roost type, behaviour, evidence, reproduction, stage,
                    ' substrate, substrate state, growth site, use, accuracy, sex, correction type
                    ' and category modes are keyed by numbers. Each calls IsNumber before applying
                    ' the value.
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_ErweiterungID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_DB_Herkunft
                    If NORNERIO.Standard.Components.clsGlobalFunctions.IsGUID(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_DB_Herkunft, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_QuartiertypID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_QuartiertypID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_QuelleID
                    ' The source mode has no format check. Whatever SelectedValue.ToString
                    ' produced is passed to SetFilter as is.
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_QuelleID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_VerhaltenID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_VerhaltenID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_NachweisID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_NachweisID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Mortalität_ID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Mortalität_ID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_StadiumID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_StadiumID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_SubstratID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_SubstratID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Substratzustand
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Substratzustand, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Wuchsstelle
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Wuchsstelle, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_VerwendungsID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_VerwendungsID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_AccuracyID
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_AccuracyID, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Geschlecht
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Geschlecht, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Korrekturtyp
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Korrekturtyp, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_eLTKat
                    If NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(sSearchVal) = False Then Exit Sub
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_eLTKat, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Natura2000
                    ' The four multi-select status modes pass sSearchVal without a check. It is
                    ' either one plain value or the quoted, comma-joined list built above, so
                    ' SetFilter receives both forms under the same mode.
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Natura2000, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_RL
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_RL, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_Schutz
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Schutz, sSearchVal, "", "", False)
                Case clsBeobachtungenList.eFilterModus.fm_RLD_DE
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_RLD_DE, sSearchVal, "", "", False)
            End Select
        End Using
    End Sub
End Class
