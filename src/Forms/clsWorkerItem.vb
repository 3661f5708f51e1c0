Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Tables

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' A job for the MultiBaseCS service (one part of a split export), stored as a row of
    ''' tblWorkerItems: type, target file, settings and record keys as JSON; ID_Status 0 = open.
    ''' </summary>
    Public Class clsWorkerItem

        Private ReadOnly _App As clsApplication
        Private ReadOnly _Eigenschaften As New Dictionary(Of String, String)
        Private ReadOnly _Schluessel As New Dictionary(Of String, List(Of Object))

        Public Property GUID_WorkerItem As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Public Property FileName As String = ""
        Public Property ID_WorkerTyp As clsEnums.eWorkerItemType

        Public Sub New(oApp As clsApplication)
            _App = oApp
        End Sub

        Private Function Liste(Tabelle As clsTables.eTables) As List(Of Object)
            Dim Name = Tabelle.ToString
            If Not _Schluessel.ContainsKey(Name) Then _Schluessel(Name) = New List(Of Object)
            Return _Schluessel(Name)
        End Function

        Public Sub AddGUIDs(Tabelle As clsTables.eTables, GUIDs As List(Of String))
            Liste(Tabelle).AddRange(GUIDs)
        End Sub

        Public Sub AddIDs(Tabelle As clsTables.eTables, IDs As List(Of Integer))
            Liste(Tabelle).AddRange(IDs.Cast(Of Object))
        End Sub

        ''' <summary>A setting of the job; the value is stored as text.</summary>
        Public Sub AddPropertyItem(Key As String, Value As Object)
            _Eigenschaften(Key) = If(Value Is Nothing, "", Value.ToString)
        End Sub

        ''' <summary>Writes the job; False when tblWorkerItems is missing or the write fails.</summary>
        Public Function Store() As Boolean
            Try
                If Not DbHasTable(_App, "tblWorkerItems") Then Return False
                DbExecute(_App, "INSERT INTO tblWorkerItems (GUID_WorkerItem, ID_WorkerTyp, FileName, Properties, Keys, DateCreated, ID_Status) VALUES (@g, @t, @f, @p, @k, @d, 0)",
                          "@g", GUID_WorkerItem, "@t", CInt(ID_WorkerTyp), "@f", FileName,
                          "@p", System.Text.Json.JsonSerializer.Serialize(_Eigenschaften),
                          "@k", System.Text.Json.JsonSerializer.Serialize(_Schluessel), "@d", Now)
                Return True
            Catch ex As Exception
                _App.AddErrorLog(ex.Message, "MultiBaseCS", "clsWorkerItem", "Store", 0, 0, "", False)
                Return False
            End Try
        End Function

    End Class

End Namespace
