' BirdBase: ringing and recapture records of birds.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.BirdBase.DevEx

    Public Class ctlBirdBase
        Inherits ctlModulRinge

        Public Event ShowArtensteckbrief(ID_Art As Integer)

        Public Property Detailbereich_IsShowLogs As Boolean
        Public Property Detailbereich_IsShowBriefe As Boolean

        Public Sub New()
            Menue("Artensteckbrief", Sub() If Aktuell IsNot Nothing AndAlso Not Aktuell.IsNull("ID_Art") Then RaiseEvent ShowArtensteckbrief(Convert.ToInt32(Aktuell("ID_Art"))))
        End Sub

        Public Overrides Property Application As clsApplication
            Get
                Return MyBase.Application
            End Get
            Set(value As clsApplication)
                MyBase.Application = value
                RefreshForm(False)
            End Set
        End Property

        Protected Overrides Function AddIns() As Integer()
            Return {CInt(clsEnums.eAddInType.BirdBase)}
        End Function

        ''' <summary>New ringing; IsLeer False takes over species and place of the record shown.</summary>
        Public Sub Beringung_Create(Optional IsLeer As Boolean = True)
            NeuerFund(False, IsLeer, "", 0, 0)
        End Sub

        ''' <summary>New recapture of the ring shown.</summary>
        Public Sub Wiederfund_Create(Optional IsLeer As Boolean = True, Optional ID_Art As Integer = 0, Optional Anzahl As Integer = 0)
            NeuerFund(True, IsLeer, Ringnummer, ID_Art, Anzahl)
        End Sub

        ''' <summary>Shows the ring of the record GUID_Daten and selects the record.</summary>
        Public Sub LoadBeobachtung(GUID_Daten As String, nSeite As Integer)
            Dim Ring As String = Convert.ToString(clsModulDaten.Wert(_App, "SELECT Ringnummer FROM tblDaten WHERE GUID_Daten = @p0", GUID_Daten))
            Ringnummer = Ring
            Gehe(GUID_Daten)
        End Sub

        ''' <summary>Finds a ring number, or else the record with this GUID.</summary>
        Public Function SearchItem(Suchtext As String) As Boolean
            Suchtext = If(Suchtext, "").Trim
            If Suchtext = "" Then Return False
            Ringnummer = Suchtext
            If String.Equals(Ringnummer, Suchtext, StringComparison.OrdinalIgnoreCase) Then Return True
            If clsModulDaten.Wert(_App, "SELECT GUID_Daten FROM tblDaten WHERE GUID_Daten = @p0", Suchtext) Is Nothing Then Return False
            LoadBeobachtung(Suchtext, 0)
            Return True
        End Function

        ''' <summary>New ringing or recapture from a EURING 2000+ code typed into the code dialog: ring number (field 3), metal ring
        ''' information (field 5: 1-3 = ring added, so a ringing) and date (field 21, ddmmyyyy); the whole code goes to the remark.</summary>
        Public Sub Beobachtung_AusEuringCode()
            Dim Code As String
            Using F As New Global.MultiBaseCS.frmBBaseXCode
                If F.ShowDialog(Me) <> DialogResult.OK Then Return
                Code = F.Code
            End Using
            Dim Felder = Code.Split("|"c)
            Dim Datum As Date
            If Felder.Length < 21 OrElse Felder(2).Replace(".", "").Trim = "" OrElse Not Date.TryParseExact(Felder(20), "ddMMyyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Datum) Then
                Hinweis("Euring 2000+ Import", "Das ist kein gültiger Euring 2000+ Code.")
                Return
            End If
            Dim R = NeuerFund(Not {"1", "2", "3"}.Contains(Felder(4).Trim), True, "", 0, 0)
            If R Is Nothing Then Return
            R("Ringnummer") = Felder(2).Replace(".", "").Trim
            R("Datum") = Datum
            R("Bemerkung") = "EURING: " & Code
        End Sub

        Public Sub Beringung_Edit()
            Bearbeiten()
        End Sub

        ''' <summary>Asks for a ring number (or GUID) and shows it.</summary>
        Public Sub SearchRingnummer()
            Dim Text As String = InputBox("Ringnummer:", "Ring suchen", Ringnummer)
            If Text.Trim <> "" AndAlso Not SearchItem(Text) Then Hinweis("Ring suchen", "Nichts gefunden.")
        End Sub

        ''' <summary>Number of ringings (True) or recaptures (False) per species and year.</summary>
        Public Sub ShowZusammenfassung(IsBeringung As Boolean)
            Dim Dt = clsModulDaten.Tabelle(_App, 0, "SELECT ID_Art, Datum FROM tblDaten WHERE ID_AddIn = @p0 AND Flag_Wiederfund = @p1", AddIns()(0), If(IsBeringung, 0, 1))
            Dim Zeilen = Dt.Rows.Cast(Of DataRow).GroupBy(Function(r) Tuple.Create(Convert.ToInt32(r("ID_Art")), If(r.IsNull("Datum"), 0, CDate(r("Datum")).Year))).
                OrderBy(Function(g) g.Key.Item1).ThenBy(Function(g) g.Key.Item2).Select(Function(g) String.Format("Art {0,6}  Jahr {1,4}  {2,6}", g.Key.Item1, g.Key.Item2, g.Count()))
            ZeigeText(If(IsBeringung, "Zusammenfassung Beringungen", "Zusammenfassung Wiederfunde"), String.Join(vbCrLf, Zeilen))
        End Sub

        ''' <summary>Writes a letter about the ring shown (its records in date order) to the letters (tblBriefe).</summary>
        Public Sub Briefdruck()
            If Ringnummer = "" Then
                Hinweis("Briefdruck", "Bitte zuerst einen Ring auswählen.")
                Return
            End If
            clsModulDaten.Ausfuehren(_App, "INSERT INTO tblBriefe (GUID_Brief, Datum, Empfaenger, Betreff, Inhalt, Flag_Gedruckt) VALUES (@p0, @p1, @p2, @p3, @p4, 0)",
                                     clsModulDaten.NeueGUID(), Date.Now, "Beringer", "Ring " & Ringnummer, Verlauf(Zeilen))
            Hinweis("Briefdruck", "Der Brief zu Ring " & Ringnummer & " wurde unter «Briefe» angelegt.")
        End Sub

        Public ReadOnly Property Flag_KorrekturDataValid As Boolean
            Get
                Return IstGeprueft
            End Get
        End Property
    End Class

End Namespace
