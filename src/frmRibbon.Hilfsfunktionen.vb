Imports System.Xml
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.BaseClasses.Enums

' The main window's own members that its other parts call.
Partial Public Class frmRibbon

    ''' <summary>Ribbon item ids that are read by name.</summary>
    Public Enum eKeys
        ''' <summary>«Änderungen veröffentlichen» of the reference-list maintenance: its icon shows whether there is anything to save.</summary>
        btnSaveReferenzpflege10 = 10508
    End Enum

    ''' <summary>The release label of a development build, shown in the title instead of the version; blank in a release.</summary>
    Private Const DevelopmentRelease As String = ""

    Private Sub StartService(ServiceName As String)
        Using oDienst As New ServiceProcess.ServiceController(ServiceName)
            oDienst.Start()
            oDienst.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
        End Using
    End Sub

    Private Function IsLocalDBInstalled() As Boolean
        Using oSchluessel = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server Local DB\Installed Versions")
            Return oSchluessel IsNot Nothing AndAlso oSchluessel.SubKeyCount > 0
        End Using
    End Function

    ''' <summary>Tells once, after the list has been drawn, that the user's restriction filters the list.</summary>
    Private Sub FilterHinweisNachDemZeichnen()
        ZeigeMeldung("Die Liste ist eingeschränkt", "Für Ihren Benutzer gilt eine Einschränkung der Daten: die Liste zeigt nur die Beobachtungen, die Sie sehen dürfen.", Global.Microsoft.Samples.TaskDialogIcon.Information)
    End Sub

    Private Sub WriteXMLElement(Writer As XmlTextWriter, Name As String, Value As Object)
        Writer.WriteElementString(Name, Convert.ToString(Value))
    End Sub

    ''' <summary>The federal state's name as it stands in a web address: umlauts and ß written out.</summary>
    Private Function GetBundeslandNameAscii(Bundesland As eBundeslaender) As String
        Return clsGlobalFunctions.GetBundeslandName(Bundesland).Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue").Replace("Ä", "Ae").Replace("Ö", "Oe").Replace("Ü", "Ue").Replace("ß", "ss")
    End Function

End Class
