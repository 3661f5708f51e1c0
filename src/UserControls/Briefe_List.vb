' Letters module: lists tblBriefe as a list, grouped by recipient, or only letters with e-mail; prints the selected ones to a file.
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls.DevEx

    Public Class Briefe_List
        Inherits ctlModulListe

        ''' <summary>
        ''' Gruppe rows carry only Empfaenger and Anzahl and no GUID_Brief, so Drucken returns False
        ''' while that view is the shown Daten. Liste and Mail rows have the same columns.
        ''' </summary>
        Public Enum eBriefeDisplayMode
            Gruppe
            Liste
            Mail
        End Enum

        Public Event RefreshStatusBar()

        ''' <summary>
        ''' Starts as Liste. The DisplayMode setter reloads only when the value really changes.
        ''' </summary>
        Private _DisplayMode As eBriefeDisplayMode = eBriefeDisplayMode.Liste

        ''' <summary>Key under which the view is remembered (kept for the caller).</summary>
        Public Property RegistryType As String = ""
        ''' <summary>
        ''' Handed to clsModulDaten.Tabelle as the row limit of the letter query.
        ''' </summary>
        Public Property MaxItems As Integer
        ''' <summary>
        ''' Inserted into the SQL as it stands. Nothing, "" or blanks become "1 = 1" in RefreshData.
        ''' </summary>
        Public Property WhereClause As String = ""

        Private _FilterGedruckt As Boolean?

        ''' <summary>Nothing = all letters, True = printed ones, False = not printed ones.</summary>
        Public Property FilterGedruckt As Boolean?
            Get
                Return _FilterGedruckt
            End Get
            Set(value As Boolean?)
                ' Unlike DisplayMode, this reloads even when the same value is set again.
                _FilterGedruckt = value
                RefreshData(True)
            End Set
        End Property

        Public Property DisplayMode As eBriefeDisplayMode
            Get
                Return _DisplayMode
            End Get
            Set(value As eBriefeDisplayMode)
                If _DisplayMode = value Then Return
                _DisplayMode = value
                RefreshData(True)
            End Set
        End Property

        Public Sub RefreshData(IsForce As Boolean)
            ' "1 = 1" keeps the appended " AND ..." parts valid. For example, WhereClause "" with
            ' FilterGedruckt False gives "1 = 1 AND Flag_Gedruckt = 0".
            Dim Bedingung As String = If(If(WhereClause, "").Trim = "", "1 = 1", WhereClause)
            ' Any non-zero Flag_Gedruckt counts as printed.
            If _FilterGedruckt.HasValue Then Bedingung &= If(_FilterGedruckt.Value, " AND Flag_Gedruckt <> 0", " AND Flag_Gedruckt = 0")
            Dim Sql As String
            Select Case _DisplayMode
                Case eBriefeDisplayMode.Gruppe
                    Sql = "SELECT Empfaenger, COUNT(*) AS Anzahl FROM tblBriefe WHERE " & Bedingung & " GROUP BY Empfaenger ORDER BY Empfaenger"
                Case eBriefeDisplayMode.Mail
                    ' @p0 is bound to "" in the Tabelle call below. This drops letters whose EMail
                    ' is NULL and those whose EMail is empty.
                    Sql = "SELECT GUID_Brief, Datum, Empfaenger, EMail, Betreff, Flag_Gedruckt FROM tblBriefe WHERE " & Bedingung &
                          " AND EMail IS NOT NULL AND EMail <> @p0 ORDER BY Datum DESC"
                Case Else
                    Sql = "SELECT GUID_Brief, Datum, Empfaenger, EMail, Betreff, Flag_Gedruckt FROM tblBriefe WHERE " & Bedingung & " ORDER BY Datum DESC"
            End Select
            ' Only the Mail query has a placeholder, so only it gets a value. The other modes pass
            ' an empty array.
            Zeige(clsModulDaten.Tabelle(_App, MaxItems, Sql, If(_DisplayMode = eBriefeDisplayMode.Mail, New Object() {""}, New Object() {})))
            RaiseEvent RefreshStatusBar()
        End Sub

        Public Sub New()
            Menue("Drucken (als Datei)", Sub() Drucken(""))
        End Sub

        ''' <summary>Writes the selected letters, one per page, to a printable HTML file ("" asks for the file) and marks them printed.
        ''' False = no letter selected or no file chosen.</summary>
        Public Function Drucken(FileName As String) As Boolean
            ' Returns False before any data is loaded, and while the grouped view is shown.
            If Daten Is Nothing OrElse Not Daten.Columns.Contains("GUID_Brief") Then Return False
            Dim GUIDs = Auswahl("GUID_Brief")
            If GUIDs.Count = 0 Then Return False
            ' Nothing or "" lets the user choose the file. A cancelled choice comes back as "" and
            ' ends the call on the next line.
            If String.IsNullOrEmpty(FileName) Then FileName = Dateiwahl(True, "Briefe|*.html", "Briefe.html")
            If FileName = "" Then Return False
            ' One placeholder per selected GUID, filled in the same order. Three letters give
            ' "@p0, @p1, @p2". The same list is used again for the UPDATE.
            Dim Liste As String = String.Join(", ", Enumerable.Range(0, GUIDs.Count).Select(Function(i) "@p" & i))
            Dim Briefe = clsModulDaten.Tabelle(_App, 0, "SELECT Datum, Empfaenger, Betreff, Inhalt FROM tblBriefe WHERE GUID_Brief IN (" & Liste & ") ORDER BY Datum", GUIDs.Cast(Of Object).ToArray())
            ' Each letter goes in its own div, and page-break-after puts one letter on each
            ' printed page.
            Dim Sb As New System.Text.StringBuilder("<html><head><meta charset=""utf-8""><style>div{page-break-after:always;font:11pt sans-serif}</style></head><body>")
            For Each R As DataRow In Briefe.Rows
                ' Recipient, subject and text are HTML-encoded. Inhalt sits in a pre so its line
                ' breaks survive. A NULL Datum leaves an empty paragraph.
                Sb.Append("<div><p>").Append(System.Net.WebUtility.HtmlEncode(Convert.ToString(R("Empfaenger")))).Append("</p><p>").
                   Append(If(R.IsNull("Datum"), "", CDate(R("Datum")).ToString("dd.MM.yyyy"))).Append("</p><h3>").
                   Append(System.Net.WebUtility.HtmlEncode(Convert.ToString(R("Betreff")))).Append("</h3><pre>").
                   Append(System.Net.WebUtility.HtmlEncode(Convert.ToString(R("Inhalt")))).Append("</pre></div>")
            Next
            ' WriteAllText replaces any existing file of that name.
            System.IO.File.WriteAllText(FileName, Sb.Append("</body></html>").ToString())
            ' Letters are flagged only after the file was written, so an exception while writing
            ' leaves them unprinted.
            clsModulDaten.Ausfuehren(_App, "UPDATE tblBriefe SET Flag_Gedruckt = 1 WHERE GUID_Brief IN (" & Liste & ")", GUIDs.Cast(Of Object).ToArray())
            RefreshData(True)
            Return True
        End Function

        ''' <summary>The page is kept when another module is shown: letters written meanwhile (BirdBase «Briefdruck») appear when it is shown again.</summary>
        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            MyBase.OnVisibleChanged(e)
            ' Reloads only once data has been loaded, so the first display is not loaded from
            ' here.
            If Visible AndAlso Daten IsNot Nothing Then RefreshData(True)
        End Sub

        ''' <summary>
        ''' A selection change only updates the status bar.
        ''' </summary>
        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent RefreshStatusBar()
        End Sub
    End Class

End Namespace
