' Stand-in for the maker's general library: NORNERIO.Standard.Components.clsGlobalFunctions (null handling, GUIDs, SQL literals, task dialogs).
Imports System.Data.Common
Imports System.Globalization
Imports Microsoft.Samples
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Controls.Dialogs

Namespace NORNERIO.Standard.Components

    ''' <summary>A module, so its functions are reached both as clsGlobalFunctions.X and, through Imports NORNERIO.Standard.Components, as X.</summary>
    Public Module clsGlobalFunctions

        ''' <summary>Answer of a task dialog: the Win32 dialog result ids (Yes = 6).</summary>
        Public Enum AKTaskDialogCommonButtons
            None = 0
            OK = 1
            Cancel = 2
            Retry = 4
            Yes = 6
            No = 7
            Close = 8
        End Enum

        ''' <summary>
        ''' True in an unattended run (set by the program): dialogs of this library are then not shown
        ''' and return their default button at once.
        ''' </summary>
        Public Property IstUnbeaufsichtigt As Boolean

#Region "Null and type checks"

        ''' <summary>Returns ValueIfNull when Value is Nothing or DBNull, otherwise Value.</summary>
        Public Function NZ(Value As Object, Optional ValueIfNull As Object = "") As Object
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return ValueIfNull
            Return Value
        End Function

        ''' <summary>True when the value is a number (or a string that parses as one).</summary>
        Public Function IsNumber(Value As Object) As Boolean
            Return BaseClasses.clsGlobalFunctions.IsNumber(Value)
        End Function

        ''' <summary>Thousands separators, no decimals (e.g. 1.234.567).</summary>
        Public Function FormatTausendertrennzeichen(Value As Object) As String
            If Value Is Nothing OrElse TypeOf Value Is DBNull OrElse Not IsNumeric(Value) Then Return "0"
            Return CDec(Value).ToString("#,##0", CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Joins the list: optional heading line, then one entry per item (with bullet, prefix and suffix), separated by Trenner.</summary>
        Public Function StringListToString(Liste As IEnumerable(Of String), Ueberschrift As String, Praefix As String,
                                                  MitAufzaehlungszeichen As Boolean, Suffix As String, Trenner As String) As String
            Dim sb As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(Ueberschrift) Then sb.Append(Ueberschrift)
            If Liste IsNot Nothing Then
                For Each s As String In Liste
                    If sb.Length > 0 Then sb.Append(Trenner)
                    If MitAufzaehlungszeichen Then sb.Append("• ")
                    sb.Append(Praefix).Append(s).Append(Suffix)
                Next
            End If
            Return sb.ToString
        End Function

#End Region

#Region "GUIDs"

        ''' <summary>True when the text is a GUID.</summary>
        Public Function IsGUID(Value As Object) As Boolean
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return False
            Dim g As Guid
            Return Guid.TryParse(CStr(Value).Trim, g)
        End Function

        ''' <summary>True when the value is empty, not a GUID, or the zero GUID.</summary>
        Public Function GUID_Empty(Value As Object) As Boolean
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return True
            Dim g As Guid
            If Not Guid.TryParse(CStr(Value).Trim, g) Then Return True
            Return g = Guid.Empty
        End Function

        ''' <summary>True when both are the same GUID (any notation, any case).</summary>
        Public Function GUID_Equal(GUID1 As Object, GUID2 As Object) As Boolean
            Dim g1, g2 As Guid
            If GUID1 Is Nothing OrElse GUID2 Is Nothing OrElse TypeOf GUID1 Is DBNull OrElse TypeOf GUID2 Is DBNull Then Return False
            If Not Guid.TryParse(CStr(GUID1).Trim, g1) OrElse Not Guid.TryParse(CStr(GUID2).Trim, g2) Then Return False
            Return g1 = g2
        End Function

        ''' <summary>The standard notation of a GUID: upper case in braces, {XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX}. Text that is no GUID is returned trimmed.</summary>
        Public Function FormatGUID_Std(Value As Object) As String
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return ""
            Dim g As Guid
            If Guid.TryParse(CStr(Value).Trim, g) Then Return g.ToString("B").ToUpperInvariant()
            Return CStr(Value).Trim
        End Function

        ''' <summary>
        ''' One GUID, or a list of GUIDs separated by Trenner, as SQL text for the DBMS: each in standard
        ''' notation, quoted when Quote is True ('{...}'; Access {guid {...}}), joined by commas.
        ''' </summary>
        Public Function FormatGUID(Value As String, DBMS As eDBMS, Optional Trenner As String = ",", Optional Quote As Boolean = True) As String
            Dim teile As New List(Of String)
            For Each t As String In If(Value, "").Split(New String() {If(String.IsNullOrEmpty(Trenner), ",", Trenner)}, StringSplitOptions.RemoveEmptyEntries)
                Dim s As String = FormatGUID_Std(t.Trim(" "c, "'"c))
                If Quote Then
                    If DBMS = eDBMS.Access Then s = "{guid " & s & "}" Else s = "'" & s.Replace("'", "''") & "'"
                End If
                teile.Add(s)
            Next
            If teile.Count = 0 Then Return If(Quote, "''", "")
            Return String.Join(",", teile)
        End Function

        ''' <summary>As FormatGUID(String, eDBMS, ...) for the DBMS of the connection.</summary>
        Public Function FormatGUID(Value As String, Connection As Object, Optional Trenner As String = ",", Optional Quote As Boolean = True) As String
            Return FormatGUID(Value, DBMSOf(Connection), Trenner, Quote)
        End Function

#End Region

#Region "SQL literals"

        ''' <summary>The DBMS of an ADO.NET connection, from its type (SQLite if unknown).</summary>
        Public Function DBMSOf(Connection As Object) As eDBMS
            If TypeOf Connection Is eDBMS Then Return CType(Connection, eDBMS)
            Dim n As String = If(Connection Is Nothing, "", Connection.GetType.FullName)
            If n.Contains("Npgsql") Then Return eDBMS.PostgreSQL
            If n.Contains("SqlClient") Then Return eDBMS.SQLServer
            If n.Contains("OleDb") Then Return eDBMS.Access
            If n.Contains("Oracle") Then Return eDBMS.Oracle
            If n.Contains("MySql") Then Return eDBMS.MariaDB
            Return eDBMS.SQLite
        End Function

        ''' <summary>A date (with time when MitUhrzeit) as SQL literal for the DBMS of the connection.</summary>
        Public Function FormatDate(Value As Date, Connection As Object, Optional MitUhrzeit As Boolean = True) As String
            Dim iso As String = Value.ToString(If(MitUhrzeit, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), CultureInfo.InvariantCulture)
            Select Case DBMSOf(Connection)
                Case eDBMS.Access
                    Return "#" & Value.ToString(If(MitUhrzeit, "MM\/dd\/yyyy HH:mm:ss", "MM\/dd\/yyyy"), CultureInfo.InvariantCulture) & "#"
                Case eDBMS.SQLServer
                    Return "CONVERT(datetime, '" & Value.ToString(If(MitUhrzeit, "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd"), CultureInfo.InvariantCulture) & "', 126)"
                Case eDBMS.PostgreSQL
                    Return "'" & iso & "'::timestamp"
                Case eDBMS.Oracle
                    Return "TO_DATE('" & iso & "', '" & If(MitUhrzeit, "YYYY-MM-DD HH24:MI:SS", "YYYY-MM-DD") & "')"
                Case Else
                    Return "'" & iso & "'"
            End Select
        End Function

        ''' <summary>A Boolean as SQL literal for the DBMS of the connection.</summary>
        Public Function FormatBoolean(Value As Boolean, Connection As Object) As String
            Select Case DBMSOf(Connection)
                Case eDBMS.PostgreSQL : Return If(Value, "TRUE", "FALSE")
                Case eDBMS.Access : Return If(Value, "-1", "0")
                Case Else : Return If(Value, "1", "0")
            End Select
        End Function

#End Region

#Region "States"

        ''' <summary>German name of a federal state ("Deutschland" for the whole country, "" for none).</summary>
        Public Function GetBundeslandName(Bundesland As eBundeslaender) As String
            Select Case Bundesland
                Case eBundeslaender.Deutschland : Return "Deutschland"
                Case eBundeslaender.SchleswigHolstein : Return "Schleswig-Holstein"
                Case eBundeslaender.Brandenburg : Return "Brandenburg"
                Case eBundeslaender.MecklenburgVorpommern, eBundeslaender.Mecklenburg_Vorpommern : Return "Mecklenburg-Vorpommern"
                Case eBundeslaender.Mecklenburg_Vorpommern_Polizeiliche_LS : Return "Mecklenburg-Vorpommern (Polizei)"
                Case eBundeslaender.Sachsen, eBundeslaender.Sachsen_RBZ : Return "Sachsen"
                Case eBundeslaender.SachsenAnhalt : Return "Sachsen-Anhalt"
                Case eBundeslaender.Hamburg : Return "Hamburg"
                Case eBundeslaender.Baden_Württemberg : Return "Baden-Württemberg"
                Case eBundeslaender.Bayern : Return "Bayern"
                Case eBundeslaender.Berlin : Return "Berlin"
                Case eBundeslaender.Bremen : Return "Bremen"
                Case eBundeslaender.Hessen : Return "Hessen"
                Case eBundeslaender.Nordrhein_Westfalen : Return "Nordrhein-Westfalen"
                Case eBundeslaender.Rheinland_Pfalz : Return "Rheinland-Pfalz"
                Case eBundeslaender.Saarland : Return "Saarland"
                Case eBundeslaender.Thueringen : Return "Thüringen"
                Case eBundeslaender.Niedersachsen : Return "Niedersachsen"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>As GetBundeslandName, with umlauts written as ae/oe/ue/ss.</summary>
        Public Function GetBundeslandNameAscii(Bundesland As eBundeslaender) As String
            Return GetBundeslandName(Bundesland).Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue").Replace("Ä", "Ae").Replace("Ö", "Oe").Replace("Ü", "Ue").Replace("ß", "ss")
        End Function

#End Region

#Region "Task dialog"

        ''' <summary>
        ''' Shows a task dialog (title, heading, icon, text, buttons, expandable details, footer) and returns
        ''' the button pressed. In an unattended run it returns the default (first) button without showing.
        ''' </summary>
        Public Function ShowTaskDialog(Owner As Object, Titel As String, Ueberschrift As String,
                                              Optional Symbol As TaskDialogIcon = TaskDialogIcon.None,
                                              Optional Inhalt As String = "",
                                              Optional Schaltflaechen As TaskDialogCommonButtons = TaskDialogCommonButtons.Ok,
                                              Optional Erweitert As String = "",
                                              Optional Breite As UInteger = 0UI,
                                              Optional Fusszeile As String = "",
                                              Optional FussSymbol As TaskDialogIcon = TaskDialogIcon.None) As AKTaskDialogCommonButtons
            If Schaltflaechen = TaskDialogCommonButtons.None Then Schaltflaechen = TaskDialogCommonButtons.Ok
            Dim reihe As New List(Of Tuple(Of TaskDialogCommonButtons, String, AKTaskDialogCommonButtons)) From {
                Tuple.Create(TaskDialogCommonButtons.Ok, "OK", AKTaskDialogCommonButtons.OK),
                Tuple.Create(TaskDialogCommonButtons.Yes, "Ja", AKTaskDialogCommonButtons.Yes),
                Tuple.Create(TaskDialogCommonButtons.No, "Nein", AKTaskDialogCommonButtons.No),
                Tuple.Create(TaskDialogCommonButtons.Retry, "Wiederholen", AKTaskDialogCommonButtons.Retry),
                Tuple.Create(TaskDialogCommonButtons.Cancel, "Abbrechen", AKTaskDialogCommonButtons.Cancel),
                Tuple.Create(TaskDialogCommonButtons.Close, "Schließen", AKTaskDialogCommonButtons.Close)}
            Dim vorhanden = reihe.Where(Function(t) (Schaltflaechen And t.Item1) <> 0).ToList
            Dim standard As AKTaskDialogCommonButtons = vorhanden(0).Item3
            If IstUnbeaufsichtigt Then
                Trace.WriteLine("TaskDialog (unbeaufsichtigt, Antwort " & standard.ToString & "): " & Ueberschrift & " " & Inhalt)
                Return standard
            End If
            Using f As New frmMeldung(If(Titel, ""), Ueberschrift, Inhalt, frmMeldung.IconFor(Symbol), Erweitert, Fusszeile, CInt(Breite) * 2)
                For Each t In vorhanden
                    f.AddButton(t.Item2, CInt(t.Item3), t.Item3 = standard,
                                t.Item3 = AKTaskDialogCommonButtons.Cancel OrElse t.Item3 = AKTaskDialogCommonButtons.Close OrElse
                                (vorhanden.Count = 1 AndAlso t.Item3 = AKTaskDialogCommonButtons.OK))
                Next
                Return CType(f.Zeigen(TryCast(Owner, IWin32Window), CInt(standard)), AKTaskDialogCommonButtons)
            End Using
        End Function

#End Region

    End Module

End Namespace
