Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

    ''' <summary>
    ''' The start of the program: splash, New frmRibbon, PrepareStart, then the main window.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(AuthenticationMode.Windows)
            IsSingleInstance = False
            EnableVisualStyles = True
            SaveMySettingsOnExit = True
            ShutdownStyle = ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            MainForm = mdlMain.frmRibbon
        End Sub

        Private Sub MyApplication_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
            If Type.GetType("Mono.Runtime") IsNot Nothing Then System.Windows.Forms.Application.AddMessageFilter(New WebView2Paint())
            ' In an unattended test run no dialog of the library may wait for a click: it answers with its default button.
            NORNERIO.Standard.Components.clsGlobalFunctions.IstUnbeaufsichtigt = mdlMain.IstUnbeaufsichtigterStart
            mdlMain.frmSplash = New frmSplashScreen()
            mdlMain.frmSplash.Show()
            mdlMain.frmSplash.Refresh()

            mdlMain.frmRibbon = New frmRibbon()
            ' PrepareStart has already ended the application's parts when it fails: the window is
            ' not shown then.
            If Not mdlMain.frmRibbon.PrepareStart() Then
                If mdlMain.IstUnbeaufsichtigterStart Then Environment.ExitCode = 1
                e.Cancel = True
            End If
        End Sub

        Private Sub MyApplication_UnhandledException(sender As Object, e As UnhandledExceptionEventArgs) Handles Me.UnhandledException
            e.ExitApplication = ShowErrorMessage(e.Exception)
            ' An unattended test run cannot be asked whether to go on: the error is logged and the
            ' run ends with exit code 1.
            If mdlMain.IstUnbeaufsichtigterStart Then
                mdlMain.frmRibbon?.Application?.AddTextLog("Testlauf", "ABBRUCH: Unbehandelter Fehler: " & e.Exception.Message, "")
                Environment.Exit(1)
            End If
        End Sub

    End Class

End Namespace
