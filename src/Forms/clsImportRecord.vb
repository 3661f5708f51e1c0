Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>One record of tblImporte (an import run). Store inserts it the first time and updates it afterwards.</summary>
    Public Class clsImport

        ''' <summary>
        ''' Used only to run the INSERT or UPDATE statements that Store builds.
        ''' </summary>
        Private ReadOnly _App As clsApplication
        ''' <summary>
        ''' False until the first Store has inserted the row. Later calls then update that row by
        ''' GUID_Import instead of inserting a second one.
        ''' </summary>
        Private _Gespeichert As Boolean = False

        ''' <summary>
        ''' A new braced upper-case GUID is made for each instance. It is the key that every later
        ''' UPDATE uses.
        ''' </summary>
        Public Property GUID_Import As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Public Property ID_Importtyp As Integer
        Public Property Aktenzeichen As String = ""
        Public Property DateImport As Date = Now
        Public Property GUID_User As String = ""
        Public Property ID_Vorgang As Integer
        Public Property Flag_Commit As Boolean
        Public Property FileName As String = ""

        Public Sub New(oApp As clsApplication)
            _App = oApp
        End Sub

        ''' <summary>Writes the record (only the columns tblImporte has); True on success.</summary>
        Public Function Store() As Boolean
            ' Flag_Commit is written as 1 or 0 rather than as a Boolean.
            Dim Werte As New Dictionary(Of String, Object) From {
                {"ID_Importtyp", ID_Importtyp}, {"Aktenzeichen", Aktenzeichen}, {"DateImport", DateImport},
                {"GUID_User", GUID_User}, {"ID_Vorgang", ID_Vorgang}, {"Flag_Commit", If(Flag_Commit, 1, 0)}, {"FileName", FileName}}
            Dim Spalten = DbColumns(_App, "tblImporte")
            ' Only values whose key is a column of tblImporte are written. If the table has no
            ' FileName column, for example, that value is left out of both statements.
            Dim Namen = Werte.Keys.Where(Function(k) Spalten.Contains(k)).ToList
            ' A flat list of name/value pairs that always starts with @guid, so it serves both the
            ' INSERT and the WHERE clause of the UPDATE.
            Dim Parameter As New List(Of Object) From {"@guid", GUID_Import}
            For Each n In Namen
                Parameter.Add("@" & n) : Parameter.Add(Werte(n))
            Next
            If _Gespeichert Then
                ' With Namen = {ID_Importtyp, Aktenzeichen}, this gives "UPDATE tblImporte SET
                ' ID_Importtyp=@ID_Importtyp, Aktenzeichen=@Aktenzeichen WHERE GUID_Import=@guid".
                DbExecute(_App, "UPDATE tblImporte SET " & String.Join(", ", Namen.Select(Function(n) n & "=@" & n)) & " WHERE GUID_Import=@guid", Parameter.ToArray)
            Else
                ' With the same names, this gives "INSERT INTO tblImporte (GUID_Import,
                ' ID_Importtyp, Aktenzeichen) VALUES (@guid, @ID_Importtyp, @Aktenzeichen)".
                DbExecute(_App, "INSERT INTO tblImporte (GUID_Import" & String.Concat(Namen.Select(Function(n) ", " & n)) & ") VALUES (@guid" & String.Concat(Namen.Select(Function(n) ", @" & n)) & ")", Parameter.ToArray)
                _Gespeichert = True
            End If
            Return True
        End Function

    End Class

End Namespace
