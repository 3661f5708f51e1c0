' Fish register: catch records (tblDaten rows of the fish register add-ins).
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    Public Class ctlFischkataster
        Inherits ctlModulErfassung

        ' New records get the first type: a DragonFly record is opened in the fish register again (frmRibbon.ShowAddIn).
        Protected Overrides Function AddIns() As Integer()
            Return {CInt(clsEnums.eAddInType.Fischkataster_DragonFly), CInt(clsEnums.eAddInType.Fischkataster_EV), CInt(clsEnums.eAddInType.Fischkataster)}
        End Function

        Public Sub AddNewAufnahme()
            Neu()
        End Sub

        Public Sub LoadBeobachtung(GUID_Daten As String)
            If Daten Is Nothing Then Lade("")
            Gehe(GUID_Daten)
        End Sub

        Public Sub CancelAufnahme()
            CancelChanges()
        End Sub

        ''' <summary>Asks for a text and selects the first catch record that contains it.</summary>
        Public Sub SearchAufnahme()
            Dim Text As String = InputBox("Suchtext (GUID oder Bemerkung):", "Fangprotokoll suchen")
            If Text.Trim <> "" AndAlso Not Suche(Text.Trim) Then Hinweis("Fangprotokoll suchen", "Nichts gefunden.")
        End Sub

        ''' <summary>Place of the record shown.</summary>
        Public ReadOnly Property GUID_Ort As String
            Get
                Return AktuellerOrt
            End Get
        End Property

        Public ReadOnly Property Aufnahme_IsNew As Boolean
            Get
                Return IsNew
            End Get
        End Property
    End Class

End Namespace
