''' <summary>
''' Start of the program: the main window, the splash shown before it, and the flags that are
''' needed before clsApplication exists.
''' </summary>
Module mdlMain

    ''' <summary>The one main window; My.Application shows this instance.</summary>
    Public frmRibbon As frmRibbon

    ''' <summary>The splash, shown on the UI thread before New frmRibbon; frmRibbon closes it.</summary>
    Public frmSplash As frmSplashScreen

    Private ReadOnly cTestSchalter As String() = {"importtest=", "checktest=", "batchtest=", "birdbasetest=", "exporttest=", "ortetest="}

    ''' <summary>
    ''' True for a test run started from the command line (the same switches frmRibbon reads),
    ''' so no dialog may wait for a user.
    ''' </summary>
    Public ReadOnly Property IstUnbeaufsichtigterStart As Boolean
        Get
            For Each sArgument As String In Environment.GetCommandLineArgs().Skip(1)
                Dim sSchalter As String = sArgument.Trim.ToLower
                If sSchalter.Contains("testlauf") Then Return True
                If (sSchalter.StartsWith("-") OrElse sSchalter.StartsWith("/")) AndAlso cTestSchalter.Any(Function(s) sSchalter.Substring(1).StartsWith(s)) Then Return True
            Next
            Return False
        End Get
    End Property

    Public Function Fehlertitel() As String
        Return "MultiBaseCS - Fehler"
    End Function

End Module

''' <summary>
''' The splash screen: the start image with the version line below it.
''' </summary>
Public Class frmSplashScreen
    Inherits Form

    Private ReadOnly _Bild As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly _Version As New Label With {.Dock = DockStyle.Bottom, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        Size = New Size(600, 360)
        Controls.Add(_Bild)
        Controls.Add(_Version)
        Image = My.Resources.InfoScreen_2026
    End Sub

    Public Property Image As Image
        Get
            Return _Bild.Image
        End Get
        Set(value As Image)
            _Bild.Image = value
        End Set
    End Property

    Public Property InfoVersion As String
        Get
            Return _Version.Text
        End Get
        Set(value As String)
            _Version.Text = value
        End Set
    End Property

End Class
