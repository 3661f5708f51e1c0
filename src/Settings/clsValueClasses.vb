' Small value classes of the program: observation keys, GUID lists, map-layer lists, species groups.
Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>The key of one observation: its GUID (ToString) and its id (ToInteger).</summary>
    Public Class clsBeobachtungData

        Public ReadOnly Property GUID_Daten As String
        Public ReadOnly Property ID_Daten As Integer

        Public Sub New(GUID_Daten As String, ID_Daten As Integer)
            Me.GUID_Daten = GUID_Daten
            Me.ID_Daten = ID_Daten
        End Sub

        Public Overrides Function ToString() As String
            Return GUID_Daten
        End Function

        Public Function ToInteger() As Integer
            Return ID_Daten
        End Function

    End Class

    ''' <summary>A list of GUIDs (observations, places ...) handed to exports and analyses.</summary>
    Public Class clsGUIDCollection
        Public Property GUIDs As New List(Of String)
    End Class

    ''' <summary>One layer of a map as the navigation bar's layer list shows it.</summary>
    Public Class clsMapLayer
        Public Property Key As String = ""
        Public Property Caption As String = ""
        Public Property IsVisible As Boolean = True
        ''' <summary>Symbol of the layer in the list; Nothing = none.</summary>
        Public Property Image As Image
        ''' <summary>True for a layer served by a WMS (no attribute table, no colour settings).</summary>
        Public Property IsWMS As Boolean
    End Class

    ''' <summary>
    ''' The layers of a map in drawing order: index 0 is drawn first (lowest); the layer list shows the last on top.
    ''' </summary>
    Public Class clsMapLayers

        Private ReadOnly _Layers As New List(Of clsMapLayer)

        Public ReadOnly Property Count As Integer
            Get
                Return _Layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(Index As Integer) As clsMapLayer
            Get
                Return _Layers(Index)
            End Get
        End Property

        ''' <summary>The layer with this key (case-insensitive); Nothing if there is none.</summary>
        Public ReadOnly Property Layer(Key As String) As clsMapLayer
            Get
                Return _Layers.FirstOrDefault(Function(l) String.Equals(l.Key, Key, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        ''' <summary>The index of the layer with this key; -1 if there is none.</summary>
        Public Function PositionIndex(LayerKey As String) As Integer
            Return _Layers.FindIndex(Function(l) String.Equals(l.Key, LayerKey, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Adds a layer on top and returns it (to set Image or IsWMS).</summary>
        Public Function Add(Key As String, Caption As String, Visible As Boolean) As clsMapLayer
            Dim l As New clsMapLayer With {.Key = Key, .Caption = Caption, .IsVisible = Visible}
            _Layers.Add(l)
            Return l
        End Function

    End Class

    ''' <summary>A species group (tblArtengruppen); the navigation bar only declares a field of this type.</summary>
    Public Class clsArtengruppe
    End Class

    ''' <summary>A special species group (tblSpezielleArtengruppen); the navigation bar only declares a field of this type.</summary>
    Public Class clsSpezielleArtengruppe
    End Class

End Namespace
