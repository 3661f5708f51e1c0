' Wolf monitoring: the records of one monitoring add-in (ID_AddIn) from tblDaten.
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms

    Public Class ctlMonitoring
        Inherits ctlModulDatensaetze

        Private _ID_AddIn As clsEnums.eAddInType

        Public Property ID_AddIn As clsEnums.eAddInType
            Get
                Return _ID_AddIn
            End Get
            Set(value As clsEnums.eAddInType)
                If _ID_AddIn = value AndAlso Daten IsNot Nothing Then Return
                _ID_AddIn = value
                Lade("")
            End Set
        End Property

        ''' <summary>Detail page shown (Monitoring.eDetailModus value).</summary>
        Public Property DetailModusInt As Integer

        ' every kind of wolf monitoring (its description starts with "Monitoring Wolf"): a record of one kind leaves those of the others in the list
        Private Shared ReadOnly _Arten As Integer() = [Enum].GetValues(GetType(clsEnums.eAddInType)).Cast(Of clsEnums.eAddInType).
            Where(Function(a) clsEnums.GetEnumDescription(a).StartsWith("Monitoring Wolf")).Select(Function(a) CInt(a)).ToArray()

        Protected Overrides Function AddIns() As Integer()
            Return {CInt(AddInType), CInt(_ID_AddIn)}.Concat(_Arten).Distinct().ToArray()
        End Function

        Public Overloads Sub Navigate(Richtung As clsEnums.eNavigation, AddIn As clsEnums.eAddInType)
            _ID_AddIn = AddIn
            Navigate(Richtung)
        End Sub

        ''' <summary>Shows the record GUID_Daten among the records of its add-in.</summary>
        Public Sub LoadData(GUID_Daten As String)
            Dim AddIn As Object = clsModulDaten.Wert(_App, "SELECT ID_AddIn FROM tblDaten WHERE GUID_Daten = @p0", GUID_Daten)
            If AddIn IsNot Nothing Then _ID_AddIn = CType(CInt(AddIn), clsEnums.eAddInType)
            Lade("")
            Gehe(GUID_Daten)
        End Sub

        Private _AddInType As clsEnums.eAddInType

        ''' <summary>Kind of record the next new record gets (the module's ID_AddIn when not set); its records are listed too.</summary>
        Public Property AddInType As clsEnums.eAddInType
            Get
                Return If(_AddInType = 0, _ID_AddIn, _AddInType)
            End Get
            Set(value As clsEnums.eAddInType)
                _AddInType = value
                Lade("")
            End Set
        End Property

        Public Property IsShowAnzahl As Boolean = True
        Public Property IsShowFiles As Boolean
        Public Property IsShowGenetik As Boolean
        Public Property IsShowGeographischeElemente As Boolean
        Public Property IsShowMap As Boolean

        ''' <summary>Applies the view switches to the grid (the count column follows IsShowAnzahl).</summary>
        Public Sub RefreshDesign()
            If Grid.Columns.Contains("Anzahl") Then Grid.Columns("Anzahl").Visible = IsShowAnzahl
            Grid.Refresh()
        End Sub

        Public Sub Cancel()
            CancelChanges()
        End Sub

        ''' <summary>New record of the given kind.</summary>
        Public Sub Beobachtung_AddNew(Typ As clsEnums.eAddInType)
            AddInType = Typ
            Neu()
        End Sub

        Public ReadOnly Property GUID_Ort As String
            Get
                Return AktuellerOrt
            End Get
        End Property

        Public ReadOnly Property CanEditBeobachtung As Boolean
            Get
                Return CanEdit
            End Get
        End Property

        Public ReadOnly Property CanShowMap As Boolean
            Get
                Return AktuellerOrt <> ""
            End Get
        End Property

        Public ReadOnly Property CanShowGenetikWolf As Boolean
            Get
                Return Aktuell IsNot Nothing AndAlso Not IsNew
            End Get
        End Property

        Public ReadOnly Property Beobachtung_IsNew As Boolean
            Get
                Return IsNew
            End Get
        End Property
    End Class

End Namespace
