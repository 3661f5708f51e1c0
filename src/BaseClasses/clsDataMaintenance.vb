Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Data maintenance of the open database. Work items:
    ''' MTBRaster = TK25 sheet (MTB), quadrant (MTBQ) and grid cell (Raster) of observations with
    ''' coordinates but no MTB (locked records are left out); Uhrzeit_DS = empty time texts become
    ''' NULL; IndexTabellen = missing indexes are created and statistics refreshed;
    ''' Listen_AlsoOrdnerInfo = saved queries without folder get the empty folder;
    ''' HydePublicKeys = general maintenance (statistics). Every run records the date
    ''' (parameter LastWartungDataBase) and raises DataMaintenanceDone.
    ''' </summary>
    Public Class clsDataMaintenance
        Implements IDisposable

        ''' <summary>
        ''' Work items run in the order of these numeric values when a subset is enabled, so
        ''' renumbering them changes the run order.
        ''' </summary>
        Public Enum eWorkItems
            MTBRaster = 1
            Uhrzeit_DS = 2
            IndexTabellen = 3
            Listen_AlsoOrdnerInfo = 4
            HydePublicKeys = 5
        End Enum

        Private ReadOnly _App As clsApplication
        ''' <summary>
        ''' Holds the items switched on through SetWorkItemEnabled; it is a set, so enabling an item
        ''' twice still runs it once.
        ''' </summary>
        Private ReadOnly _WorkItems As New HashSet(Of eWorkItems)

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Public Property Eigentuemer As Form
        Public Property IsShowProgress As Boolean
        Public Property IsShowResult As Boolean
        ''' <summary>All work items run (the enabled list is ignored).</summary>
        Public Property IsDoAllWorkItems As Boolean = True
        Public Property Exclude_BatBase As Boolean
        Public Property Exclude_BatBase_Korrekturinformationen As Boolean
        Public Property Exclude_BirdBase As Boolean
        Public Property Exclude_BirdBase_Druckstatus As Boolean
        Public Property Exclude_BirdBase_Korrekturinformationen As Boolean
        Public Property Exclude_RefreshIndizes As Boolean
        Public Property Exclude_ReduceTransactionProtokoll As Boolean

        Public Sub ClearWorkItems()
            _WorkItems.Clear()
        End Sub

        Public Sub SetWorkItemEnabled(Item As eWorkItems, Enabled As Boolean)
            If Enabled Then _WorkItems.Add(Item) Else _WorkItems.Remove(Item)
        End Sub

        Private Function Ausgewaehlt() As List(Of eWorkItems)
            ' With IsDoAllWorkItems every enum value is taken in declaration order; otherwise only
            ' the enabled set, sorted by numeric value so the order never depends on the order of
            ' enabling.
            Dim l As List(Of eWorkItems) = If(IsDoAllWorkItems, [Enum].GetValues(GetType(eWorkItems)).Cast(Of eWorkItems).ToList, _WorkItems.OrderBy(Function(w) w).ToList)
            ' This exclusion applies in both branches, so it also removes IndexTabellen when all
            ' items are requested.
            If Exclude_RefreshIndizes Then l.Remove(eWorkItems.IndexTabellen)
            Return l
        End Function

        ''' <summary>Runs the selected work items; False when one failed (logged, shown when IsShowResult).</summary>
        Public Function DoWork() As Boolean
            Dim lItems = Ausgewaehlt()
            Dim oTask As IProgressTask = Nothing
            Dim lFehler As New List(Of String)
            ' MaxValue is at least 1, so an empty selection still gives the progress a non-zero
            ' range.
            If IsShowProgress Then oTask = ProgressService.Start(New clsProgressInfo With {.Title = "Datenpflege", .MaxValue = Math.Max(1, lItems.Count), .AllowCancel = False})
            Try
                For Each w In lItems
                    If oTask IsNot Nothing Then oTask.InfoText = w.ToString
                    ' Each item has its own Try, so a failing item is logged and collected, and
                    ' the remaining items still run.
                    Try
                        Ausfuehren(w)
                    Catch ex As Exception
                        lFehler.Add(w.ToString & ": " & ex.Message)
                        _App.AddErrorLog(ex.Message, "clsDataMaintenance", "Datenpflege", w.ToString, 0, 0, "", False)
                    End Try
                    oTask?.PerformStep()
                Next
                ' The maintenance date is written even when some items failed; if this call
                ' throws, Finally still closes the progress, but no result dialog or
                ' DataMaintenanceDone follows.
                _App.Database.Parameter.SetParameter(eParameter.LastWartungDataBase, Now.ToString("dd.MM.yyyy"))
            Finally
                oTask?.Finish()
            End Try
            If IsShowResult Then
                _App.ShowTaskDialog(Eigentuemer, _App.Version.AppTitle, If(lFehler.Count = 0, "Die Datenpflege wurde abgeschlossen.", "Bei der Datenpflege sind Fehler aufgetreten:" & vbNewLine & String.Join(vbNewLine, lFehler)),
                                    If(lFehler.Count = 0, Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogIcon.Warning))
            End If
            ' Raised whether or not items failed; the return value is the only failure signal to
            ' the caller.
            _App.OnDataMaintenanceDone()
            Return lFehler.Count = 0
        End Function

        ''' <summary>Maintenance after a reference-list update: missing taxa states become 0, statistics are refreshed.</summary>
        Public Sub DoWorkAfterReferenzUpdate()
            _App.NetObjects.Access.UpdateFieldValue(_App.Database.OLEDBConnection, "tblArten", "ID_TaxaStatus", "0", "ID_TaxaStatus IS NULL", 5000, 0, _App.Database.OLEDBTransaction, Nothing, True)
            _App.NetObjects.Functions.GetFamily_Reset()
            ' The cached families and memory data are cleared before the statistics, so later
            ' reads load the updated reference values.
            _App.NetObjects.MemoryData.Clear()
            Statistik()
            _App.OnDataMaintenanceDone()
        End Sub

        Private Sub Statistik()
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "ANALYZE", 0, _App.Database.OLEDBTransaction, False)
        End Sub

        Private Sub Ausfuehren(w As eWorkItems)
            Dim oConn = _App.Database.OLEDBConnection
            Select Case w
                Case eWorkItems.MTBRaster
                    MTBRaster()
                Case eWorkItems.Uhrzeit_DS
                    ' TRIM also catches texts made only of spaces, which become NULL like empty
                    ' ones.
                    _App.Database.Execute("UPDATE tblDaten SET Uhrzeit=NULL WHERE Uhrzeit IS NOT NULL AND TRIM(Uhrzeit)=''")
                Case eWorkItems.IndexTabellen
                    clsSchema.CreateIndexes(_App, oConn, _App.Database.OLEDBTransaction, _App.Database.DBMS, "")
                    ' The flag is set only after CreateIndexes returns without an exception; on
                    ' failure it and the statistics are skipped.
                    _App.Database.Parameter.HasIndexes = True
                    Statistik()
                Case eWorkItems.Listen_AlsoOrdnerInfo
                    _App.Database.Execute("UPDATE tblUserQuerys SET Ordner='' WHERE Ordner IS NULL")
                Case eWorkItems.HydePublicKeys
                    Statistik()
            End Select
        End Sub

        ''' <summary>TK25 sheet of a WGS84 point: sheets are 10' wide and 6' high, row 1 starts at 55°54' N, column 1 at 5°50' E.</summary>
        Friend Shared Function MTB(x As Double, y As Double, ByRef Quadrant As Integer) As Integer
            ' Rows count southward from 55.9° in steps of 0.1°, and columns eastward from 35/6° in
            ' steps of 1/6°. For example, x=8.1 and y=50.02 give fZeile 58.8 and fSpalte 13.6.
            Dim fZeile As Double = (55.9 - y) * 10
            Dim fSpalte As Double = (x - 35.0 / 6.0) * 6
            ' Points north or west of the origin, or beyond 99 rows or columns, return 0 and leave
            ' Quadrant unchanged.
            If fZeile < 0 OrElse fSpalte < 0 OrElse fZeile >= 99 OrElse fSpalte >= 99 Then Return 0
            Dim nZeile As Integer = CInt(Math.Floor(fZeile)) + 1
            Dim nSpalte As Integer = CInt(Math.Floor(fSpalte)) + 1
            ' The fractional parts choose the quadrant: north half 1/2, south half 3/4, with +1
            ' for the east half. For the example, .8 and .6 give 3+1 = 4.
            Quadrant = If(fZeile - Math.Floor(fZeile) < 0.5, 1, 3) + If(fSpalte - Math.Floor(fSpalte) < 0.5, 0, 1)
            ' Row 59 and column 14 give 5914; rows and columns stay within 1..99, so the result
            ' has at most four digits.
            Return nZeile * 100 + nSpalte
        End Function

        Private Sub MTBRaster()
            Dim oConn = _App.Database.OLEDBConnection
            ' A point with both coordinates 0 counts as having none; only records whose MTB is
            ' still NULL are read, so records that already have one are never overwritten.
            Dim dt As DataTable = _App.Database.GetDataset("SELECT GUID_Daten, xWGS84, yWGS84 FROM tblDaten WHERE MTB IS NULL AND (xWGS84 <> 0 OR yWGS84 <> 0) AND NOT GUID_Daten IN (SELECT GUID_Item FROM tblLockStatus WHERE ID_Entity=1 AND ID_Locktype>0)").Tables(0)
            For Each r As DataRow In dt.Rows
                Dim q As Integer
                Dim n As Integer = MTB(CDbl(clsGlobalFunctions.NZ(r("xWGS84"), 0)), CDbl(clsGlobalFunctions.NZ(r("yWGS84"), 0)), q)
                ' Coordinates outside the sheet grid leave the record unchanged, and it is picked
                ' up again on every later run.
                If n <= 0 Then Continue For
                ' The four-digit format keeps leading zeros, so row 5 column 3 becomes "0503".
                Dim sMTB As String = n.ToString("0000")
                ' For sheet 5914 and quadrant 4, this writes MTBQ "59144" and Raster "5914/4";
                ' each record is updated on its own inside the database's current transaction.
                _App.NetObjects.Access.ExecuteNonQuery(oConn, "UPDATE tblDaten SET MTB=@p0, MTBQ=@p1, Raster=@p2 WHERE GUID_Daten=@p3",
                    New Dictionary(Of String, Object) From {{"@p0", sMTB}, {"@p1", sMTB & q}, {"@p2", sMTB & "/" & q}, {"@p3", r("GUID_Daten")}}, _App.Database.OLEDBTransaction)
            Next
        End Sub

        ''' <summary>
        ''' The class holds nothing it owns that needs releasing; the clsApplication passed in is
        ''' left to its creator.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
