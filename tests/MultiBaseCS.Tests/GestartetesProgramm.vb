Imports System.IO
Imports System.Reflection
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window started as the program starts it (New frmRibbon, then PrepareStart) on a new,
''' empty database file, shared by the tests of one class.
''' </summary>
Public Class GestartetesProgramm
    Implements IDisposable

    Public ReadOnly Datei As String = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Test_" & Guid.NewGuid.ToString("N") & ".mbs")
    Public ReadOnly Hauptfenster As Global.MultiBaseCS.frmRibbon
    Public ReadOnly Gestartet As Boolean

    Private Shared _FilterGesetzt As Boolean

    Public Sub New()
        ' Under Mono the program's start (My.Application) routes the WebView2 paint through its
        ' filter; a shown window needs it, or its WM_PAINT comes back forever.
        If Not _FilterGesetzt AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then
            System.Windows.Forms.Application.AddMessageFilter(New Global.MultiBaseCS.My.WebView2Paint())
            _FilterGesetzt = True
        End If
        File.WriteAllBytes(Datei, {})
        Hauptfenster = New Global.MultiBaseCS.frmRibbon()
        Global.MultiBaseCS.mdlMain.frmRibbon = Hauptfenster
        ' The runner's own arguments name no database: the file goes where the command line's would.
        GetType(Global.MultiBaseCS.frmRibbon).GetField("_ConnectionDataBase", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Hauptfenster, Datei)
        Gestartet = Hauptfenster.PrepareStart()
        ' the main window is shown, as My.Application does after a successful PrepareStart
        If Gestartet Then Hauptfenster.Show()
        ' From here on the program's messages go to its text log instead of waiting for a click.
        Hauptfenster.Application.TestLaufUnbeaufsichtigt = True
    End Sub

    ''' <summary>Clicks the ribbon item with this id, as a user does.</summary>
    Public Sub Klicke(Id As Integer)
        Hauptfenster.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
    End Sub

    ''' <summary>Calls a private member of the main window, as its own ribbon and events do.</summary>
    Public Function Rufe(Name As String, ParamArray Argumente As Object()) As Object
        Return GetType(Global.MultiBaseCS.frmRibbon).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Hauptfenster, Argumente)
    End Function

    Public Function Feld(Name As String) As Object
        Return GetType(Global.MultiBaseCS.frmRibbon).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Hauptfenster)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Hauptfenster.Application?.Database.DisposeConnection()
        Hauptfenster.Dispose()
        File.Delete(Datei)
    End Sub

End Class
