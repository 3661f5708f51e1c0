' Reference-list database of the program: connection, species table, export (used by ctlReferenzEditor and the export menu)
Imports System.Xml.Linq
Imports System.Data.Common
Imports NORNERIO.MultiBaseCS.Tables.clsTables

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

''' <summary>
''' Holds the connection of the reference database, which is either the program's own connection or
''' an opened SQLite file, and answers species queries and exports over it. The user and list
''' members give fixed, mostly empty answers.
''' </summary>
Public Class clsReferenzEditor

    ''' <summary>The open reference database.</summary>
    Public Class clsDataBase
        ''' <summary>
        ''' Nothing after a failed DataBase_SetDataBasePath. Every query through GetTable then fails
        ''' in clsAccess.
        ''' </summary>
        Public Property Connection As DbConnection
    End Class

    Public Class clsTable
        Public Property Table As eTables
        Public Property Caption As String
    End Class

    Public Class clsTableList
        Public Function Table(t As eTables) As clsTable
            ' Builds a new clsTable on each call. The caption is just the enum name.
            Return New clsTable With {.Table = t, .Caption = t.ToString}
        End Function
    End Class

    Private ReadOnly _App As clsApplication
    Public Property Eigentuemer As Form
    Public ReadOnly Property DataBase As New clsDataBase
    Public ReadOnly Property DataBase_Tables As New clsTableList
    ' The reference database here holds species only: no editable reference tables, biotope or user lists, detail groups.
    Public ReadOnly Property User_EditReferenceTables As New List(Of eTables)
    Public ReadOnly Property User_EditBiotopLists As New List(Of Integer)
    Public ReadOnly Property User_EditUserRefLists As New List(Of Integer)
    Public ReadOnly Property DataBase_ArtenDetailGruppen As New Dictionary(Of Integer, String)

    Public Sub New(app As clsApplication)
        _App = app
    End Sub

    Public ReadOnly Property User_IsAdmin As Boolean
        Get
            ' Only the DatabaseAdmin group counts as admin.
            Return _App.User.UserGroup = clsEnums.eUserGroup.DatabaseAdmin
        End Get
    End Property

    Public Function Get_BiotopName(ID As Integer) As String
        ' The name is built from the id alone, e.g. ID 3 gives "Biotopliste 3".
        Return "Biotopliste " & ID.ToString
    End Function

    Public Function Get_UserFieldName(ID As Integer) As String
        Return "Liste " & ID.ToString
    End Function

    ''' <summary>Uses the database of the program as reference database.</summary>
    Public Sub DataBase_SetDataBaseStandard()
        ' Shares the program's open connection instead of opening a second one.
        DataBase.Connection = CType(_App.Database.OLEDBConnection, DbConnection)
    End Sub

    ''' <summary>Opens a SQLite reference database (a file path or a connection string); empty = the program's database.</summary>
    Public Sub DataBase_SetDataBasePath(PathOrConnectionString As String)
        Dim cs = If(PathOrConnectionString, "").Trim
        If cs = "" Then DataBase_SetDataBaseStandard() : Return
        ' Text without "=" is taken as a file path. For example, "refs.sqlite" becomes "Data
        ' Source=refs.sqlite", while "Data Source=x.db;Version=3" is used as it stands.
        If Not cs.Contains("=") Then cs = "Data Source=" & cs
        Dim conn As New System.Data.SQLite.SQLiteConnection(cs)
        Try
            conn.Open()
            DataBase.Connection = conn
        Catch ex As Exception
            ' On a failed open the new connection is disposed and Connection is cleared, so
            ' DataBase_IsReferenzDB then returns False.
            conn.Dispose()
            DataBase.Connection = Nothing
        End Try
    End Sub

    Public Function DataBase_IsReferenzDB() As Boolean
        Try
            ' True as soon as the count query runs, even for an empty tblArten. A missing table or
            ' connection ends in the Catch and gives False.
            Return DataBase.Connection IsNot Nothing AndAlso GetTable("SELECT COUNT(*) FROM tblArten") IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetTable(sql As String, ParamArray args() As Object) As DataTable
        ' The args become @p0, @p1, … in order through clsAccess.Parameter. Errors are not caught
        ' here.
        Return _App.NetObjects.Access.GetDataTable(DataBase.Connection, sql, clsAccess.Parameter(args))
    End Function

    ''' <summary>Species of a category (0 = all) of the reference database.</summary>
    Public Function Arten(ID_Kategorie As Integer) As DataTable
        ' @p0 appears twice and is filled by the one value. With 0 the first test is true, so
        ' every category is returned. With 3, only rows with ID_Kategorie 3 are returned.
        Return GetTable("SELECT ID_Art, ID_Kategorie, Art_Deutsch, Art_Wissenschaftlich FROM tblArten WHERE @p0 = 0 OR ID_Kategorie = @p0 ORDER BY Art_Wissenschaftlich", ID_Kategorie)
    End Function

    ''' <summary>
    ''' Writes the species of a category by the file's extension: .xlsx (Excel), .ods (OpenDocument);
    ''' .mdb needs the Windows Access engine, which is not there: that is reported and False returned.
    ''' Any other extension gets a semicolon-separated text file (UTF-8, header line).
    ''' </summary>
    Public Function Do_ExportData(FileName As String, ID_Kategorie As Integer) As Boolean
        Try
            Dim dt = Arten(ID_Kategorie)
            ' Becomes the sheet name in WriteOds.
            dt.TableName = "Artenliste"
            ' Compared in lower case, so ".XLSX" matches too. A name with no extension gives ""
            ' and falls through to the text export.
            Select Case IO.Path.GetExtension(FileName).ToLowerInvariant
                Case ".xlsx"
                    NORNERIO.MultiBaseCS.Forms.WriteExcel(dt, FileName)
                Case ".ods"
                    WriteOds(dt, FileName)
                Case ".mdb"
                    ' No file is written for .mdb. The user is told to choose .xlsx or .ods.
                    _App.ShowTaskDialog(Eigentuemer, _App.Version.AppTitle, "Access-Datenbanken können hier nicht erstellt werden", Microsoft.Samples.TaskDialogIcon.Warning,
                                        "Eine *.mdb-Datei braucht das Microsoft Access-Datenbankmodul, das auf diesem System fehlt. Bitte wählen Sie *.xlsx oder *.ods.")
                    Return False
                Case Else
                    NORNERIO.MultiBaseCS.Forms.DevEx.WriteCsv(dt, FileName)
            End Select
            Return True
        Catch ex As Exception
            ' Any failure, including one from the query, is logged and reported as False rather
            ' than thrown.
            _App.AddApplicationLog("clsReferenzEditor", "Do_ExportData", "Export nicht möglich", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>An OpenDocument spreadsheet (.ods) with one sheet: a header line, then the rows (numbers as numbers).</summary>
    Private Shared Sub WriteOds(dt As DataTable, FileName As String)
        Dim office As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:office:1.0"
        Dim table As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:table:1.0"
        Dim txt As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:text:1.0"
        Dim manifest As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:manifest:1.0"
        ' Turns one value into a cell. NULL or DBNull gives an empty cell. A number gives a float
        ' cell whose value is written in invariant form, e.g. 3.5 becomes "3.5" and not "3,5".
        ' Anything else gives a string cell holding its text.
        Dim Zelle = Function(v As Object) As XElement
                        If v Is Nothing OrElse v Is DBNull.Value Then Return New XElement(table + "table-cell")
                        ' Strings are excluded because IsNumeric also accepts numeric text such as
                        ' "12", which should stay text.
                        If IsNumeric(v) AndAlso Not TypeOf v Is String Then
                            Dim s = Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
                            Return New XElement(table + "table-cell", New XAttribute(office + "value-type", "float"), New XAttribute(office + "value", s), New XElement(txt + "p", s))
                        End If
                        Return New XElement(table + "table-cell", New XAttribute(office + "value-type", "string"), New XElement(txt + "p", v.ToString))
                    End Function
        Dim Blatt As New XElement(table + "table", New XAttribute(table + "name", dt.TableName),
                                  New XElement(table + "table-row", dt.Columns.Cast(Of DataColumn).Select(Function(c) Zelle(c.ColumnName))))
        For Each r As DataRow In dt.Rows
            Blatt.Add(New XElement(table + "table-row", r.ItemArray.Select(Zelle)))
        Next
        ' The namespace prefixes are declared on the root, so the elements are written as office:,
        ' table: and text:.
        Dim Inhalt As New XDocument(New XElement(office + "document-content",
                                                 New XAttribute(XNamespace.Xmlns + "office", office.NamespaceName), New XAttribute(XNamespace.Xmlns + "table", table.NamespaceName),
                                                 New XAttribute(XNamespace.Xmlns + "text", txt.NamespaceName), New XAttribute(office + "version", "1.2"),
                                                 New XElement(office + "body", New XElement(office + "spreadsheet", Blatt))))
        ' The manifest lists the package root with the spreadsheet media type, and content.xml.
        Dim Verzeichnis As New XDocument(New XElement(manifest + "manifest", New XAttribute(XNamespace.Xmlns + "manifest", manifest.NamespaceName), New XAttribute(manifest + "version", "1.2"),
                                                      New XElement(manifest + "file-entry", New XAttribute(manifest + "full-path", "/"), New XAttribute(manifest + "version", "1.2"),
                                                                   New XAttribute(manifest + "media-type", "application/vnd.oasis.opendocument.spreadsheet")),
                                                      New XElement(manifest + "file-entry", New XAttribute(manifest + "full-path", "content.xml"), New XAttribute(manifest + "media-type", "text/xml"))))
        ' FileMode.Create replaces an existing file of that name.
        Using Datei As New IO.FileStream(FileName, IO.FileMode.Create), Zip As New IO.Compression.ZipArchive(Datei, IO.Compression.ZipArchiveMode.Create)
            ' The mimetype entry comes first and uncompressed, so the file is recognised by its start.
            Using w As New IO.StreamWriter(Zip.CreateEntry("mimetype", IO.Compression.CompressionLevel.NoCompression).Open, New Text.UTF8Encoding(False))
                ' Written without a byte order mark, so the entry holds exactly the media-type
                ' text.
                w.Write("application/vnd.oasis.opendocument.spreadsheet")
            End Using
            For Each Teil In {New KeyValuePair(Of String, XDocument)("content.xml", Inhalt), New KeyValuePair(Of String, XDocument)("META-INF/manifest.xml", Verzeichnis)}
                ' Each part is written into its own zip entry, after the mimetype entry and with
                ' no byte order mark.
                Using w As New IO.StreamWriter(Zip.CreateEntry(Teil.Key).Open, New Text.UTF8Encoding(False))
                    Teil.Value.Save(w)
                End Using
            Next
        End Using
    End Sub

End Class

End Namespace
