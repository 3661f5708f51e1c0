' Lazily builds the four Arten and LRT selector and summary controls, adds them hidden and
' fill-docked to Bereich, and hands them the application object. Construction runs once, on
' ActivateModule or the first read of any of the four control properties. The application can
' arrive before or after construction: the setter forwards it if the controls exist, and
' construction forwards it if it was already set.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports MultiBaseCS.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar

Partial Public Class NavBarFFHMonitoring
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase
    Implements INavBarModule

    ''' <summary>
    ''' Stays Nothing until a non-null value is set, and later Nothing assignments are ignored, so
    ''' it cannot be cleared through Application.
    ''' </summary>
    Private _App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication = Nothing

    Private _SelectorArten As FFH_Selector = Nothing
    Private _ZusammenfassungArten As FFH_Summary_Selector = Nothing
    Private _SelectorLRT As FFHLRT_Selector = Nothing
    Private _ZusammenfassungLRT As FFHLRT_Summary_Selector = Nothing

    Public Event ActionTriggered As INavBarModule.ActionTriggeredEventHandler Implements INavBarModule.ActionTriggered

    ''' <summary>
    ''' Minimum heights in logical units, which Einhaengen scales with LogicalToDeviceUnits; at 150%
    ''' scaling, 340 becomes 510 pixels.
    ''' </summary>
    Private Const cMindesthoeheAuswahl As Integer = 340
    Private Const cMindesthoeheZusammenfassung As Integer = 220

    Public ReadOnly Property Modul As eModule Implements INavBarModule.Modul
        Get
            Return eModule.FFHMonitoring
        End Get
    End Property

    Public Property Application As NORNERIO.MultiBaseCS.BaseClasses.clsApplication Implements INavBarModule.Application
        Get
            Return _App
        End Get
        Set(value As NORNERIO.MultiBaseCS.BaseClasses.clsApplication)
            If value Is Nothing Then Return
            _App = value
            ReicheAnwendungDurch()
        End Set
    End Property

    Public ReadOnly Property SelectorArten As FFH_Selector
        Get
            ' Reading any of the four properties forces construction, so callers never get Nothing
            ' back.
            BaueControls()
            Return _SelectorArten
        End Get
    End Property
    Public ReadOnly Property ZusammenfassungArten As FFH_Summary_Selector
        Get
            BaueControls()
            Return _ZusammenfassungArten
        End Get
    End Property
    Public ReadOnly Property SelectorLRT As FFHLRT_Selector
        Get
            BaueControls()
            Return _SelectorLRT
        End Get
    End Property
    Public ReadOnly Property ZusammenfassungLRT As FFHLRT_Summary_Selector
        Get
            BaueControls()
            Return _ZusammenfassungLRT
        End Get
    End Property

    Private Sub BaueControls()
        ' _SelectorArten serves as the built flag for all four, since they are always created
        ' together.
        If Not _SelectorArten Is Nothing Then Return
        _SelectorArten = New FFH_Selector
        _ZusammenfassungArten = New FFH_Summary_Selector
        _SelectorLRT = New FFHLRT_Selector
        _ZusammenfassungLRT = New FFHLRT_Summary_Selector
        ' Layout is suspended so adding four children triggers a single layout pass on
        ' ResumeLayout(True).
        Bereich.SuspendLayout()

        Einhaengen(_SelectorArten, cMindesthoeheAuswahl)
        Einhaengen(_ZusammenfassungArten, cMindesthoeheZusammenfassung)
        Einhaengen(_SelectorLRT, cMindesthoeheAuswahl)
        Einhaengen(_ZusammenfassungLRT, cMindesthoeheZusammenfassung)

        Bereich.ResumeLayout(True)
        ReicheAnwendungDurch()
    End Sub

    Private Sub ReicheAnwendungDurch()
        ' Runs from both the setter and BaueControls, and only the call made once both are present
        ' does any forwarding.
        If _App Is Nothing Then Return
        If Not _SelectorArten Is Nothing Then
            _SelectorArten.Application = _App
            _ZusammenfassungArten.Application = _App
            _SelectorLRT.Application = _App
            _ZusammenfassungLRT.Application = _App
        End If
    End Sub

    Private Sub Einhaengen(oControl As Windows.Forms.Control, iMindesthoehe As Integer)
        oControl.Dock = DockStyle.Fill
        oControl.MinimumSize = New Drawing.Size(0, LogicalToDeviceUnits(iMindesthoehe))
        ' Every control starts hidden; this class never makes any of them visible.
        oControl.Visible = False
        Bereich.Controls.Add(oControl)
    End Sub

    Public Sub ActivateModule() Implements INavBarModule.ActivateModule
        BaueControls()
    End Sub

End Class
