' BatBase: ringing and recapture records of bats.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.BatBase.DevEx

    Public Class ctlBatBase
        Inherits ctlModulRinge

        Public Event MustRefreshButtons()

        Public Property Detailbereich_IsShowFilter As Boolean

        Public Sub New()
            ' Forwards every BeobachtungChanged of the base control as MustRefreshButtons, so a
            ' host that only listens to this control can refresh its buttons whenever the shown
            ' record changes.
            AddHandler BeobachtungChanged, Sub() RaiseEvent MustRefreshButtons()
        End Sub

        Protected Overrides Function AddIns() As Integer()
            ' The single add-in id of this module; ChangeRingnummer reads it as AddIns()(0) to
            ' limit its UPDATE to this module's records.
            Return {CInt(clsEnums.eAddInType.BatBase)}
        End Function

        Public Sub Beringung_Add()
            NeuerFund(False, True, "", 0, 0)
        End Sub

        Public Sub Wiederfund_Add(Ringnummer As String, ID_Art As Integer, Anzahl As Integer)
            NeuerFund(True, True, Ringnummer, ID_Art, Anzahl)
        End Sub

        Public Function Beringung_Store(Optional IsAsk As Boolean = False) As Boolean
            Return Store(IsAsk)
        End Function

        ''' <summary>Lists the literature (tblQuellen, the master data "Literatur") whose text contains Suchtext ("" = all).</summary>
        Public Sub ShowLiteraturzitate(Suchtext As String, IsAuswahl As Boolean)
            ' The search text is wrapped in % wildcards, so Nothing or "" gives "%%" and lists
            ' every citation with a non-null Quelle, and "Myotis" gives "%Myotis%"; any % or _
            ' typed by the user also acts as a LIKE wildcard.
            Dim Zitate = clsModulDaten.Tabelle(_App, 0, "SELECT Quelle FROM tblQuellen WHERE Quelle LIKE @p0 ORDER BY Quelle", "%" & If(Suchtext, "") & "%")
            If Zitate.Rows.Count = 0 Then
                _App.ShowTaskDialog(Me, "Literaturzitate", "In dieser Datenbank sind keine Literaturzitate erfasst.", Microsoft.Samples.TaskDialogIcon.Information)
                Return
            End If
            ' One citation per line; Convert.ToString turns a DBNull cell into an empty line
            ' instead of failing.
            ZeigeText("Literaturzitate", String.Join(vbCrLf, Zitate.Rows.Cast(Of DataRow).Select(Function(r) Convert.ToString(r(0)))))
        End Sub

        ''' <summary>
        ''' GUID_Daten values of the marked cards, in marking order and without duplicates
        ''' (Markieren checks Contains); they are kept only in this control instance and removed
        ''' only by DeleteMarkedKarten.
        ''' </summary>
        Private ReadOnly _Karten As New List(Of String)

        Public Sub Beringung_Cancel()
            CancelChanges()
        End Sub

        ''' <summary>Shows all records again.</summary>
        Public Sub ResetFilter()
            ' An empty ring number also makes IsFilterActive and HasFlugstrecke False.
            Ringnummer = ""
        End Sub

        ''' <summary>New ringing with a new ring for the animal shown (species and place taken over).</summary>
        Public Sub Umberingung_Add()
            ' The old ring number is read before NeuerFund creates the new record, so the remark
            ' can still name it; it is "" when no record is shown.
            Dim Alt As String = If(Aktuell Is Nothing, "", Convert.ToString(Aktuell("Ringnummer")))
            Dim NeuerRing As String = InputBox("Neue Ringnummer:", "Umberingung")
            ' InputBox returns "" when cancelled, so a cancel or a blank entry creates nothing.
            If NeuerRing.Trim = "" Then Return
            Dim R = NeuerFund(False, False, "", 0, 0)
            ' NeuerFund may return Nothing, in which case no field is written.
            If R Is Nothing Then Return
            R("Ringnummer") = NeuerRing.Trim
            ' A ring "X123" gives the remark "Umberingung von X123".
            R("Bemerkung") = "Umberingung von " & Alt
        End Sub

        ''' <summary>Changes the ring number of all records of the ring shown.</summary>
        Public Sub ChangeRingnummer()
            ' Nothing happens without a chosen ring or on a write-protected database.
            If Ringnummer = "" OrElse IsWriteProtected Then Return
            Dim Neu As String = InputBox("Neue Ringnummer für " & Ringnummer & ":", "Ringnummer ändern", Ringnummer)
            If Neu.Trim = "" OrElse Neu.Trim = Ringnummer Then Return
            ' Rewrites the database directly, for every record with the old number but only within
            ' this add-in; for example all rows of ring "A1" become "B2".
            clsModulDaten.Ausfuehren(_App, "UPDATE tblDaten SET Ringnummer = @p0 WHERE Ringnummer = @p1 AND ID_AddIn = @p2", Neu.Trim, Ringnummer, AddIns()(0))
            ' Switching the filter to the new number keeps the same records in view after the
            ' rename.
            Ringnummer = Neu.Trim
        End Sub

        Public Sub Wiederfund_Edit()
            ' Only a recapture can be edited here; for a ringing the call does nothing.
            If Aktuell IsNot Nothing AndAlso IstWiederfund(Aktuell) Then Bearbeiten()
        End Sub

        Public Sub Wiederfund_Delete()
            If Aktuell IsNot Nothing AndAlso IstWiederfund(Aktuell) Then Beringung_Delete()
        End Sub

        ''' <summary>New recapture with the values of the record shown.</summary>
        Public Sub Wiederfund_Copy()
            ' Takes over only the ring number of the shown record; species and count are passed as
            ' 0.
            If Aktuell IsNot Nothing Then NeuerFund(True, False, Convert.ToString(Aktuell("Ringnummer")), 0, 0)
        End Sub

        Public Sub ShowWiederfundInMap()
            If Aktuell IsNot Nothing Then ZeigeText("Wiederfundort", Verlauf({Aktuell}))
        End Sub

        ''' <summary>Marks the ringing (or recapture) record shown for the card list.</summary>
        Public Sub MarkBeringungskarte()
            Markieren(False)
        End Sub

        Public Sub MarkWiederfundkarte()
            Markieren(True)
        End Sub

        Private Sub Markieren(IsWiederfund As Boolean)
            ' The record's kind must match the button, so a ringing cannot be marked as a
            ' recapture card or the reverse.
            If Aktuell Is Nothing OrElse IstWiederfund(Aktuell) <> IsWiederfund Then Return
            Dim Guid As String = CStr(Aktuell("GUID_Daten"))
            If Not _Karten.Contains(Guid) Then _Karten.Add(Guid)
        End Sub

        ''' <summary>Shows the marked cards (one block per record).</summary>
        Public Sub OpenMarkedKarten()
            ' The title counts the stored GUIDs, while the blocks come from a fresh query, so they
            ' can differ when a marked record no longer exists.
            ZeigeText("Markierte Karten: " & _Karten.Count, Verlauf(MarkierteKarten()))
        End Sub

        Private Function MarkierteKarten() As IEnumerable(Of DataRow)
            ' One placeholder per marked GUID: three marks give "IN (@p0, @p1, @p2)"; with none,
            ' Math.Max keeps a single @p0 bound to "" so the IN list is never empty.
            Return clsModulDaten.Tabelle(_App, 0, "SELECT GUID_Daten, GUID_Ort, (SELECT Art_Deutsch FROM tblArten WHERE tblArten.ID_Art = tblDaten.ID_Art) AS Art, Datum, Anzahl, Ringnummer, Flag_Wiederfund, Bemerkung FROM tblDaten WHERE GUID_Daten IN (" &
                                         String.Join(", ", Enumerable.Range(0, Math.Max(1, _Karten.Count)).Select(Function(i) "@p" & i)) & ")",
                                         If(_Karten.Count = 0, New Object() {""}, _Karten.Cast(Of Object).ToArray())).Rows.Cast(Of DataRow)
        End Function

        Public Sub DeleteMarkedKarten()
            _Karten.Clear()
        End Sub

        ''' <summary>Writes the marked cards to an Adobe PDF file ("" asks for the file), one block per card.</summary>
        Public Function SaveMarkedKartenAsPDF(Optional FileName As String = "") As Boolean
            ' Without marked cards it returns False before any file dialog opens.
            If _Karten.Count = 0 Then Return False
            If String.IsNullOrEmpty(FileName) Then FileName = Dateiwahl(True, "Adobe PDF|*.pdf", "Karten.pdf")
            ' Returns False when the file dialog yields no name.
            If FileName = "" Then Return False
            ' Each card becomes four lines: its kind, the trimmed Verlauf text of the row, species
            ' with count, and the remark.
            UserControls.clsPdfText.Schreibe(FileName, "Markierte Karten", MarkierteKarten().Select(Function(r) {If(IstWiederfund(r), "Wiederfundkarte", "Beringungskarte"), Verlauf({r}).Trim,
                                "Art: " & Convert.ToString(r("Art")) & "   Anzahl: " & Convert.ToString(r("Anzahl")), "Bemerkung: " & Convert.ToString(r("Bemerkung"))}), 1)
            Return True
        End Function

        Public Sub SendBeringungskarte()
            NichtVerfuegbar("Beringungskarte versenden")
        End Sub

        Public Sub SendWiederfundkarte(IsAnBeringer As Boolean)
            NichtVerfuegbar("Wiederfundkarte versenden")
        End Sub

        Public ReadOnly Property Beringung_IsNew As Boolean
            Get
                Return IsNew
            End Get
        End Property

        Public ReadOnly Property CanEditBeringung As Boolean
            Get
                ' Editing the ringing needs both the base CanEdit and a shown record that is not a
                ' recapture.
                Return CanEdit AndAlso Not IstWiederfund(Aktuell)
            End Get
        End Property

        ''' <summary>A ring number is chosen, so only its records are shown.</summary>
        Public ReadOnly Property IsFilterActive As Boolean
            Get
                Return Ringnummer <> ""
            End Get
        End Property

        ''' <summary>The ring was found at more than one place.</summary>
        Public ReadOnly Property HasFlugstrecke As Boolean
            Get
                ' Counts distinct non-empty GUID_Ort values of the shown rows: places A, A, B give
                ' 2 and so True; A and an empty place give 1 and so False.
                Return IsFilterActive AndAlso Zeilen.Select(Function(r) Convert.ToString(r("GUID_Ort"))).Where(Function(s) s <> "").Distinct().Count() > 1
            End Get
        End Property

        Public ReadOnly Property IsKorrekturDataValid As Boolean
            Get
                Return IstGeprueft
            End Get
        End Property
    End Class

End Namespace
