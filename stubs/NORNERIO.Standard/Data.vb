' Stand-in for the maker's general library: NORNERIO.Data (ADO.NET connections per DBMS) and NORNERIO.Logging (log files).
Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses

Namespace NORNERIO.Data

    ''' <summary>Opens ADO.NET connections for the database system the program names.</summary>
    Public NotInheritable Class DatabaseFactory

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Creates and opens a connection: SQLite through System.Data.SQLite, PostgreSQL through Npgsql,
        ''' SQL Server through System.Data.SqlClient, Access/OLE DB through System.Data.OleDb.
        ''' </summary>
        Public Shared Function OpenConnection(DBMS As Enums.eDBMS, ConnectionString As String) As DbConnection
            Dim c As DbConnection
            Select Case DBMS
                Case Enums.eDBMS.SQLite, Enums.eDBMS.SQLite_Portable, Enums.eDBMS.SQLite_Client, Enums.eDBMS.SQLite_Netzwerk, Enums.eDBMS.SQLite_Server
                    c = New System.Data.SQLite.SQLiteConnection(ConnectionString)
                Case Enums.eDBMS.PostgreSQL
                    c = New Npgsql.NpgsqlConnection(ConnectionString)
                Case Enums.eDBMS.SQLServer, Enums.eDBMS.LocalDB
                    c = New System.Data.SqlClient.SqlConnection(ConnectionString)
                Case Enums.eDBMS.Access, Enums.eDBMS.OLEDB
                    c = New System.Data.OleDb.OleDbConnection(ConnectionString)
                Case Else
                    Throw New NotSupportedException("Für das Datenbanksystem " & DBMS.ToString & " gibt es hier keinen Datenbanktreiber.")
            End Select
            c.Open()
            Return c
        End Function

    End Class

    ''' <summary>Checks for the native parts the database drivers need.</summary>
    Public NotInheritable Class Natives

        Private Sub New()
        End Sub

        ''' <summary>True when the native SQLite engine can be loaded (an in-memory database opens).</summary>
        Public Shared Function IsSQLiteAvailable() As Boolean
            Try
                Using c As New System.Data.SQLite.SQLiteConnection("Data Source=:memory:")
                    c.Open()
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

    End Class

End Namespace

Namespace NORNERIO.Logging

    Public Enum eLogLevel
        Info = 0
        Warning = 1
        [Error] = 2
    End Enum

    ''' <summary>Appends time-stamped lines to a log file (thread-safe; the folder is created when missing).</summary>
    Public Class clsLogger

        Private Shared ReadOnly _Lock As New Object

        Public Sub New(FileName As String)
            Me.FileName = FileName
        End Sub

        Public ReadOnly Property FileName As String

        Public Sub Write(Level As eLogLevel, Text As String)
            Dim zeile As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & " [" & Level.ToString & "] " & If(Text, "").Replace(vbCrLf, " | ").Replace(vbLf, " | ") & Environment.NewLine
            SyncLock _Lock
                Dim ordner As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(FileName))
                If Not IO.Directory.Exists(ordner) Then IO.Directory.CreateDirectory(ordner)
                IO.File.AppendAllText(FileName, zeile, System.Text.Encoding.UTF8)
            End SyncLock
        End Sub

    End Class

End Namespace
