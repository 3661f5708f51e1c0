' Shows the label-printing settings in the navigation bar by hosting a single
' ctlEtikettenEinstellungen, created on the first read of Einstellungen and docked to fill the
' panel. The application reference reaches that control whichever comes first: the setter forwards
' it to an existing control, and creation copies one that is already set.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.UserControls
Imports MultiBaseCS.DevEx

Public Class NavBarEtiketten
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase
    Implements INavBarModule

#Region "Member"

    Private _App As clsApplication = Nothing
    Private _Einstellungen As ctlEtikettenEinstellungen = Nothing

#End Region

    Public Event ActionTriggered As INavBarModule.ActionTriggeredEventHandler Implements INavBarModule.ActionTriggered

#Region "Konstruktor"

    Public Sub New()
        MyBase.Name = "NavBarEtiketten"
    End Sub

#End Region

    Public ReadOnly Property Modul As ShortcutBar.eModule Implements INavBarModule.Modul
        Get
            Return ShortcutBar.eModule.Etikettendruck
        End Get
    End Property

    Public Property Application As clsApplication Implements INavBarModule.Application
        Get
            Return _App
        End Get
        Set(value As clsApplication)
            ' A Nothing assignment is ignored and is not passed on to the settings control.
            If value Is Nothing Then
                Exit Property
            End If
            _App = value
            If _Einstellungen IsNot Nothing Then
                _Einstellungen.Application = _App
            End If
        End Set
    End Property

    ''' <summary>Liefert die Einstellungen-Instanz (erst beim ersten Aufruf erzeugt)</summary>
    Public ReadOnly Property Einstellungen As ctlEtikettenEinstellungen
        Get
            ' Created once; later reads return the same instance, which stays in this panel's
            ' Controls.
            If _Einstellungen Is Nothing Then
                _Einstellungen = New ctlEtikettenEinstellungen With {
                    .Dock = DockStyle.Fill
                }
                MyBase.Controls.Add(_Einstellungen)
                If _App IsNot Nothing Then
                    _Einstellungen.Application = _App
                End If
            End If
            Return _Einstellungen
        End Get
    End Property

    ''' <summary>
    ''' Activation only forces the control to be created; it triggers no reload.
    ''' </summary>
    Public Sub ActivateModule() Implements INavBarModule.ActivateModule
        ' Stellt sicher, dass die Einstellungen erzeugt und eingebunden sind
        Dim lUserControl As ctlEtikettenEinstellungen = Einstellungen
    End Sub

End Class
