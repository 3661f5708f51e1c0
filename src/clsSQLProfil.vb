' Collects, for each statement shape, how often a SQLite connection ran it and how long it took,
' taken from the connection's Trace2 events, and reports the results as ranked text lines. The
' constructor turns on statement and profile tracing and hooks Mitschreiben. Each statement start
' is held as a pending statement (_LetztesMuster, _LetzteAnweisung, _LetzterBeginn). It is charged
' to the entry keyed by its normalised pattern when a profile event brings the measured time, or
' when the next start arrives. All shared state is read and written under _Sperre, because the
' event handler and the reporting members may run on different threads.
Option Explicit On
Option Strict On

Imports System.Text.RegularExpressions
Imports System.Data.SQLite

''' <summary>
''' Zeichnet die an eine SQLite-Verbindung gerichteten Anweisungen über das Ereignis "Trace2" auf
''' und sammelt je Anweisungsmuster die Anzahl der Ausführungen und deren Dauer.
''' Daraus lassen sich Ranglisten nach Gesamtdauer oder nach Anzahl erstellen.
''' </summary>
Friend Class clsSQLProfil
    Implements IDisposable

    ''' <summary>
    ''' One row of the statistics per normalised pattern: Beispiel keeps one shortened original
    ''' text, Anzahl the executions and Dauer their summed seconds.
    ''' </summary>
    Private Class clsEintrag
        Friend Muster As String = ""
        Friend Beispiel As String = ""
        Friend Anzahl As Long = 0
        Friend Dauer As Double = 0
    End Class

    Private ReadOnly _Verbindung As SQLite.SQLiteConnection
    ''' <summary>
    ''' Keyed by the result of ZuMuster, so statements that differ only in literals share one entry.
    ''' </summary>
    Private ReadOnly _Eintraege As New Dictionary(Of String, clsEintrag)
    Private ReadOnly _Sperre As New Object

    Private _IstEntsorgt As Boolean = False
    ''' <summary>
    ''' True only once the handler is hooked; Dispose unhooks only in that case.
    ''' </summary>
    Private _Angehaengt As Boolean = False

    ' die zuvor nicht abgeschlossene Anweisung
    Private _LetzteAnweisung As String = ""
    ''' <summary>
    ''' Non-blank while a started statement has not yet been charged; VorherigeAbrechnen and
    ''' GemessenAbrechnen test it to decide whether anything is pending.
    ''' </summary>
    Private _LetztesMuster As String = ""
    Private _LetzterBeginn As Date = Nothing

    ''' <summary>
    ''' Takes Object so callers need no SQLite type; anything that is not a SQLiteConnection leaves
    ''' the profiler inactive, with IstAktiv false.
    ''' </summary>
    Friend Sub New(Verbindung As Object)
        _Verbindung = TryCast(Verbindung, SQLite.SQLiteConnection)
        If _Verbindung Is Nothing Then
            Exit Sub
        End If

        Try
            ' Both flags are needed: STMT marks the start of a statement and PROFILE delivers its
            ' measured time.
            _Verbindung.TraceFlags = SQLiteTraceFlags.SQLITE_TRACE_STMT Or SQLiteTraceFlags.SQLITE_TRACE_PROFILE
            AddHandler _Verbindung.Trace2, AddressOf Mitschreiben
            _Angehaengt = True
        Catch ex As Exception
            ' kann passieren bei einem Verbindungsfehler

            _Angehaengt = False
        End Try
    End Sub

    Friend ReadOnly Property IstAktiv As Boolean
        Get
            Return _Angehaengt
        End Get
    End Property

    ''' <summary>
    ''' Sums Anzahl over all entries; a still pending statement is not included until it is charged,
    ''' for example by Abschliessen.
    ''' </summary>
    Friend ReadOnly Property Anweisungen As Long
        Get
            Dim intGesamt As Long = 0

            SyncLock _Sperre
                For Each oEintrag As clsEintrag In _Eintraege.Values
                    intGesamt += oEintrag.Anzahl
                Next oEintrag
            End SyncLock

            Return intGesamt
        End Get
    End Property

    Friend ReadOnly Property Sekunden As Double
        Get
            Dim dblGesamt As Double = 0

            SyncLock _Sperre
                For Each oEintrag As clsEintrag In _Eintraege.Values
                    dblGesamt += oEintrag.Dauer
                Next oEintrag
            End SyncLock

            Return dblGesamt
        End Get
    End Property

    Private Sub Mitschreiben(sender As Object, e As TraceEventArgs)
        Dim strMuster As String

        Dim oEintrag As clsEintrag = Nothing

        If e IsNot Nothing AndAlso e.Statement Is Nothing AndAlso
           (e.Flags And SQLiteTraceFlags.SQLITE_TRACE_PROFILE) = SQLiteTraceFlags.SQLITE_TRACE_PROFILE Then
            ' System.Data.SQLite 2.0 sends the PROFILE event without the statement's text: its
            ' measured time belongs to the statement begun last.
            SyncLock _Sperre
                ' Elapsed is in nanoseconds, so 2,500,000 becomes 0.0025 s; a missing value counts
                ' as 0.
                GemessenAbrechnen(e.Elapsed.GetValueOrDefault() / 1000000000)
            End SyncLock
            Exit Sub
        End If

        If e Is Nothing OrElse e.Statement Is Nothing Then
            Exit Sub
        End If
        ' The pattern is computed outside the lock because the regex work touches no shared state.
        strMuster = ZuMuster(e.Statement)

        SyncLock _Sperre

            ' A start event leaves oEintrag Nothing, so the counting block below is skipped; the
            ' statement is counted only when it is charged later.
            If (e.Flags And SQLiteTraceFlags.SQLITE_TRACE_STMT) = SQLiteTraceFlags.SQLITE_TRACE_STMT Then
                ' ein neues Kommando hat begonnen

                ' nicht abgeschlossenes Kommando verrechnen
                VorherigeAbrechnen()

                _LetzteAnweisung = Kuerzen(e.Statement, 400)
                _LetztesMuster = strMuster
                ' Wall-clock start, used by VorherigeAbrechnen and LaufendeAnweisung when no
                ' measured time arrives.
                _LetzterBeginn = Now()

            ElseIf _Eintraege.TryGetValue(strMuster, oEintrag) = False Then
                ' dies ist die erste Ausführung

                oEintrag = New clsEintrag
                oEintrag.Muster = strMuster
                oEintrag.Beispiel = Kuerzen(e.Statement, 500)
                _Eintraege.Add(strMuster, oEintrag)
            End If

            ' Reached for a profile event with text. If the pattern already exists, TryGetValue in
            ' the ElseIf has filled oEintrag; otherwise the new entry is used. In both cases one
            ' execution and the measured seconds are added.
            If oEintrag IsNot Nothing Then
                oEintrag.Anzahl += 1
                oEintrag.Dauer += e.Elapsed.GetValueOrDefault() / 1000000000

                ' Clearing the pending statement stops the next start event from charging it a
                ' second time with wall-clock time.
                _LetzteAnweisung = ""
                _LetztesMuster = ""
            End If

        End SyncLock

    End Sub

    ''' <summary>
    ''' Charges the pending statement with the wall-clock time since its start event and creates its
    ''' entry on first use; callers must hold _Sperre. _LetzteAnweisung stays set, so
    ''' LaufendeAnweisung keeps reporting that text until the next event replaces or clears it.
    ''' </summary>
    Private Sub VorherigeAbrechnen()
        Dim oEintrag As clsEintrag = Nothing

        If _LetztesMuster.Trim() = "" Then
            Exit Sub
        End If
        If _Eintraege.TryGetValue(_LetztesMuster, oEintrag) = False Then
            ' dies ist die erste Ausführung

            oEintrag = New clsEintrag
            oEintrag.Muster = _LetztesMuster
            oEintrag.Beispiel = _LetzteAnweisung
            _Eintraege.Add(_LetztesMuster, oEintrag)
        End If

        oEintrag.Anzahl += 1
        ' Example: a statement started 0.75 s ago adds 0.75 to Dauer.
        oEintrag.Dauer += Now().Subtract(_LetzterBeginn).TotalSeconds

        _LetztesMuster = ""
    End Sub

    ''' <summary>
    ''' Charges the pending statement with the time SQLite measured for it. Must be called while
    ''' holding _Sperre; without a pending statement nothing is counted.
    ''' </summary>
    Private Sub GemessenAbrechnen(Sekunden As Double)
        Dim oEintrag As clsEintrag = Nothing

        If _LetztesMuster.Trim() = "" Then
            Exit Sub
        End If
        If _Eintraege.TryGetValue(_LetztesMuster, oEintrag) = False Then
            oEintrag = New clsEintrag
            oEintrag.Muster = _LetztesMuster
            oEintrag.Beispiel = _LetzteAnweisung
            _Eintraege.Add(_LetztesMuster, oEintrag)
        End If

        oEintrag.Anzahl += 1
        oEintrag.Dauer += Sekunden

        ' Unlike VorherigeAbrechnen, both fields are cleared, so LaufendeAnweisung afterwards
        ' reports that no statement is running.
        _LetzteAnweisung = ""
        _LetztesMuster = ""
    End Sub

    ''' <summary>
    ''' Call after the last statement, so that a statement whose profile event never came is still
    ''' counted with its wall-clock time.
    ''' </summary>
    Friend Sub Abschliessen()
        ' eine noch nicht abgeschlossene Anweisung verrechnen

        SyncLock _Sperre
            VorherigeAbrechnen()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reports the statement started last and its age with one decimal, e.g. 3.24 s shows as 3.2;
    ''' once a profile event has cleared it, a fixed text is returned instead.
    ''' </summary>
    Friend Function LaufendeAnweisung() As String
        SyncLock _Sperre
            If _LetzteAnweisung.Trim() = "" Then
                Return "seit dem letzten Ende keine neue Anweisung an die Quelle"
            Else
                Return "zuletzt begonnen vor " & Now().Subtract(_LetzterBeginn).TotalSeconds.ToString("N1") & " s: " & _LetzteAnweisung
            End If
        End SyncLock
    End Function
    ''' <summary>
    ''' Turns a statement into a grouping key: whitespace runs become one space, and IN lists,
    ''' quoted strings and standalone integers are replaced. For example, WHERE id IN (1,2) AND
    ''' name='x' AND n = 5 becomes WHERE id IN (...) AND name='?' AND n = ?.
    ''' </summary>
    Private Function ZuMuster(Anweisung As String) As String
        Dim strMuster As String = Anweisung

        strMuster = Regex.Replace(strMuster, "\s+", " ").Trim()

        ' IN lists are handled first so their numbers and strings vanish as a whole; [^)]* stops
        ' at the first closing bracket.
        strMuster = Regex.Replace(strMuster, "(?i)\bIN\s*\([^)]*\)", "IN (...)")
        strMuster = Regex.Replace(strMuster, "'[^']*'", "'?'")
        ' Word boundaries leave digits inside names such as t1 untouched; quoted strings were
        ' already replaced, so their digits are gone.
        strMuster = Regex.Replace(strMuster, "\b\d+\b", "?")

        ' Patterns longer than 200 characters are cut, so statements that differ only after that
        ' point share one entry.
        Return Kuerzen(strMuster, 200)
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string; longer text is cut to Laenge and gets "..." appended, e.g.
    ''' 450 characters with Laenge 400 gives 403.
    ''' </summary>
    Private Function Kuerzen(Text As String, Laenge As Integer) As String
        If Text Is Nothing Then
            Return ""
        ElseIf Text.Length <= Laenge Then
            Return Text
        Else
            Return Text.Substring(0, Laenge) & "..."
        End If
    End Function

    ''' <summary>
    ''' Returns the top entries by summed duration; the list is copied under the lock and formatted
    ''' afterwards. Each line shows count, total seconds, average milliseconds and pattern, e.g. 4
    ''' executions with 0.5 s give 125.0 ms. An Anzahl of 0 or less yields an empty list.
    ''' </summary>
    Friend Function Rangliste(Optional Anzahl As Integer = 15) As List(Of String)
        Dim oAntwort As New List(Of String)
        Dim oListe As List(Of clsEintrag)

        SyncLock _Sperre
            oListe = _Eintraege.Values.OrderByDescending(Function(x) x.Dauer).Take(Anzahl).ToList()
        End SyncLock

        For Each oEintrag In oListe
            oAntwort.Add(String.Format("{0,10:N0} x{1,10:N2} s{2,10:N1} ms  {3}", oEintrag.Anzahl, oEintrag.Dauer, If(oEintrag.Anzahl = 0, 0, oEintrag.Dauer / oEintrag.Anzahl * 1000), oEintrag.Muster))
        Next oEintrag

        Rangliste = oAntwort
    End Function

    ''' <summary>
    ''' Same line format as Rangliste, but ranked by execution count.
    ''' </summary>
    Friend Function RanglisteNachAnzahl(Optional Anzahl As Integer = 15) As List(Of String)
        Dim oAntwort As New List(Of String)
        Dim oListe As List(Of clsEintrag)

        SyncLock _Sperre
            oListe = _Eintraege.Values.OrderByDescending(Function(x) x.Anzahl).Take(Anzahl).ToList()
        End SyncLock

        For Each oEintrag In oListe
            oAntwort.Add(String.Format("{0,10:N0} x{1,10:N2} s{2,10:N1} ms  {3}", oEintrag.Anzahl, oEintrag.Dauer, If(oEintrag.Anzahl = 0, 0, oEintrag.Dauer / oEintrag.Anzahl * 1000), oEintrag.Muster))
        Next oEintrag

        RanglisteNachAnzahl = oAntwort
    End Function

    ''' <summary>
    ''' Only the tracing is undone: the handler is removed, TraceFlags are reset and any errors are
    ''' ignored. The connection itself is not closed here. A second call does nothing because
    ''' _IstEntsorgt is then true.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If _IstEntsorgt = False Then
            ' entsorgt nur einmal
            If disposing Then
                If _Angehaengt = True Then
                    Try
                        RemoveHandler _Verbindung.Trace2, AddressOf Mitschreiben
                        _Verbindung.TraceFlags = SQLiteTraceFlags.SQLITE_TRACE_NONE
                    Catch ex As Exception
                        ' Fehler beim Abhängen werden ignoriert
                    End Try
                    _Angehaengt = False
                End If
            End If
        End If
        _IstEntsorgt = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
