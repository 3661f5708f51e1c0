' Extensions: the records of the chosen add-in type, optionally of one survey (GUID_Group) or place.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    Public Class ctlZusatzmodule
        Inherits ctlModulErfassung

        Public Event AddInTypeChanged()

        Private _AddInType As clsEnums.eAddInType
        Private _GUID_Aufnahme As String = ""
        Private _GUID_Ort As String = ""

        Protected Overrides Function AddIns() As Integer()
            Return {CInt(_AddInType)}
        End Function

        Public Property AddInType As clsEnums.eAddInType
            Get
                Return _AddInType
            End Get
            Set(value As clsEnums.eAddInType)
                If _AddInType = value AndAlso Daten IsNot Nothing Then Return
                _AddInType = value
                _GUID_Aufnahme = ""
                _GUID_Ort = ""
                RefreshList(True)
                RaiseEvent AddInTypeChanged()
            End Set
        End Property

        Public ReadOnly Property AddInTypeText As String
            Get
                Return clsEnums.GetEnumDescription(_AddInType)
            End Get
        End Property

        ''' <summary>Shows only the records of this survey (tblDaten.GUID_Group); "" = all.</summary>
        Public Property GUID_Aufnahme As String
            Get
                Return _GUID_Aufnahme
            End Get
            Set(value As String)
                _GUID_Aufnahme = If(value, "")
                RefreshList(True)
            End Set
        End Property

        ''' <summary>Shows only the records at this place ("" = all); reads the place of the record shown when no place is set.</summary>
        Public Property GUID_Ort As String
            Get
                Return If(_GUID_Ort <> "", _GUID_Ort, AktuellerOrt)
            End Get
            Set(value As String)
                _GUID_Ort = If(value, "")
                RefreshList(True)
            End Set
        End Property

        Public Sub RefreshList(IsForce As Boolean)
            If _GUID_Aufnahme <> "" Then
                Lade("GUID_Group = @p0", _GUID_Aufnahme)
            ElseIf _GUID_Ort <> "" Then
                Lade("GUID_Ort = @p0", _GUID_Ort)
            Else
                Lade("")
            End If
        End Sub

        Public Function Aufnahme_Store(Optional ByRef ErrorMsg As String = "") As Boolean
            Return Store(False, ErrorMsg)
        End Function

        Public Sub CreateQuartierbogen()
            NichtVerfuegbar("Quartierbogen erstellen")
        End Sub

        Public Sub SetDruckbereich()
            NichtVerfuegbar("Druckbereich festlegen")
        End Sub

        Public Sub ShowBiberrevierkarte()
            NichtVerfuegbar("Biberrevierkarte")
        End Sub

        Public Sub RefreshDesign()
            Grid.Refresh()
        End Sub

        Public Sub RefreshEnabled()
            Grid.ReadOnly = IsWriteProtected
        End Sub
    End Class

End Namespace
