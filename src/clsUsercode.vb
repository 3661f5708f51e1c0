' Holds two independent routines that work on the application's database. CreateBeobachtungen
' reads places, stores an uncommitted import record, creates one observation per place linked to
' it and commits the import after the loop. DetectForms instantiates every constructible Form and
' UserControl subclass in the loaded assemblies, counts its nested controls and inserts one
' tblControls row for it and one per child control. The DetectForms helpers share the fields:
' _Count supplies IDs, _WasHabeIchSchon holds keys already written, _HierBinIchFertig stops
' recursion and _AnzahlControls is filled just before each form row.
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports System.Reflection
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Microsoft.Data.SqlClient
Imports DevExpress.XtraSplashScreen
Imports NORNERIO.Standard.BaseClasses

Public Class clsUsercode

    ''' <summary>
    ''' Last ID written to tblControls. It grows only when a row is actually inserted, so a form may
    ''' get 1 and its three new child controls 2, 3 and 4.
    ''' </summary>
    Private _Count As Integer = 0
    ''' <summary>
    ''' Keys of rows already inserted: the upper-cased type full name for form rows and
    ''' "parent.CONTROLNAME" for control rows. DetectForms does not clear it, so it persists across
    ''' calls on the same instance.
    ''' </summary>
    Private _WasHabeIchSchon As New List(Of String)
    Private _HierBinIchFertig As New List(Of String)
    Private _AnzahlControls As Integer = 0

    ''' <summary>
    ''' Creates one observation for each place the query finds and groups them under a single import
    ''' record, with a progress display while it runs and a summary message at the end.
    ''' </summary>
    Sub CreateBeobachtungen(ByVal Application As NORNERIO.MultiBaseCS.BaseClasses.clsApplication)

        ' Selects non-deleted places that have data rows for the earlier fixed year but none for
        ' the later one. The later year is the one given to each new observation below.
        Dim ds As DataSet = Application.NetObjects.Access.GetDataSet(Application.Database.OLEDBConnection, "SELECT tblGeometrie.GUID_Ort, Ortsbezeichnung FROM tblGeometrie WHERE tblGeometrie.Flag_Deleted=0 AND tblGeometrie.GUID_Ort IN (SELECT GUID_Ort FROM tblDaten WHERE Jahr = 2018) AND NOT tblGeometrie.GUID_Ort IN (SELECT GUID_Ort FROM tblDaten WHERE Jahr = 2019)", 0, False, Nothing, True, 0)
        Dim beo As NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtung
        Dim z As Integer = 0
        ' Started before the Try so that the Finally block closes the progress display even when
        ' the query returns Nothing or a Store call throws.
        Dim pt As IProgressTask = NORNERIO.Standard.BaseClasses.ProgressService.Start(New NORNERIO.Standard.BaseClasses.clsProgressInfo() With {.Title = "Beobachtungen anlegen"})
        Try

        If ds IsNot Nothing Then

            With pt
                .AllowCancel = False
                .Title = Application.Version.AppTitle
                .MinValue = 0
                ' There is one PerformStep per row, so the bar reaches MaxValue when the loop
                ' ends. With zero rows the import is still stored and committed, and the message
                ' reports 0.
                .MaxValue = ds.Tables(0).Rows.Count
                .Value = 0
                .Increment = 1
                .InfoText = "Beobachtungen werden erstellt... Bitte warten..."
                .Refresh()
            End With
            Windows.Forms.Application.DoEvents()

            Dim imp As New NORNERIO.MultiBaseCS.BaseClasses.clsImport(Application)
            With imp
                .ID_Importtyp = eImportTypes.Beobachtungen_erstellen
                .Aktenzeichen = ""
                .DateImport = Now
                .GUID_User = Application.User.GUID_User
                .ID_Vorgang = 0
                ' Stored uncommitted first so that GUID_Import exists for the observations. If the
                ' loop throws, the import keeps Flag_Commit False.
                .Flag_Commit = False
                .FileName = "MultiBaseCS.clsUserCode.CreateBeobachtungen (für die AG Musterverein)"
                .Store()
            End With

            For Each row As DataRow In ds.Tables(0).Rows
                pt.PerformStep()
                beo = New NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtung(Application, System.Guid.NewGuid().ToString())
                beo.Jahr = 2019
                beo.ID_Art = 304
                beo.ID_Reproduktion = 9
                beo.ID_AddIn = 6
                beo.Set_GUID_Ort(row("GUID_Ort").ToString(), False)
                beo.Merkmal = "Beobachtung durch Prozedur erstellt!"
                beo.GUID_Import = imp.GUID_Import
                beo.Store(True)
                z += 1
                Console.WriteLine(z.ToString())
                Windows.Forms.Application.DoEvents()
            Next

            ' Setting pt to Nothing after finishing makes the Finally's pt?.Finish() do nothing,
            ' so on the normal path the task is not finished twice.
            pt?.Finish()
            pt = Nothing

            imp.Flag_Commit = True
            imp.Store()

            NORNERIO.Standard.Controls.DevEx.clsTaskDialog.ZeigeMeldung(Nothing, "Beobachtungen angelegt", "Es wurden " & z & " Beobachtungen erfolgreich angelegt.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

        End If
        Finally
            pt?.Finish()
        End Try

    End Sub

    ''' <summary>
    ''' Records every Form and UserControl type found in the loaded assemblies, together with their
    ''' child controls, as rows in tblControls over the application's connection.
    ''' </summary>
    Sub DetectForms(ByVal Application As NORNERIO.MultiBaseCS.BaseClasses.clsApplication)

        Dim connectionString As String = "Server=dbhost.example\MultiBaseCS;Database=MultiBaseCS_Home;Integrated Security=True;Encrypt=False;"

        ' Entries are upper-cased because lookups compare against GetType().FullName.ToUpper().
        ' Repeated calls add the same names again, which Contains tolerates.
        _HierBinIchFertig.Add("NORNERIO.Standard.Controls.Eingabe".ToUpper())
        _HierBinIchFertig.Add("NORNERIO.Standard.Controls.FormFooter".ToUpper())
        _HierBinIchFertig.Add("NORNERIO.Standard.Controls.FilterTextBox".ToUpper())
        _HierBinIchFertig.Add("NORNERIO.MultiBaseCS.UserControls.Anzahl".ToUpper())
        _HierBinIchFertig.Add("NORNERIO.Standard.GIS.Controls.DevEx.Combo_EPSG".ToUpper())
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonTextBox".ToUpper())
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonComboBox".ToUpper())
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonListBox".ToUpper())
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonMaskedTextBox".ToUpper())
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonCheckedListBox".ToUpper())
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonRichTextBox".ToUpper())

        _Count = 0

        ' The rows go to the open database of the program (the fixed server above is the
        ' developer's database); its connection stays open afterwards.
        Dim connection As System.Data.Common.DbConnection = Application.Database.OLEDBConnection
        ' Open is called only when needed, because opening an already open connection throws.
        If connection.State <> ConnectionState.Open Then connection.Open()

            ' GetAssemblies returns a snapshot array, so assemblies loaded while forms are being
            ' constructed are not visited in this run.
            For Each asm As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()

                ' Only ReflectionTypeLoadException from GetTypes is caught, and it skips the whole
                ' assembly. Other exceptions, such as one from a constructor taking the
                ' application, leave the method.
                Try

                    For Each tp As Type In asm.GetTypes()

                        If tp.IsSubclassOf(GetType(Windows.Forms.Form)) OrElse tp.IsSubclassOf(GetType(Windows.Forms.UserControl)) Then

                            Dim AssemblyName As String = asm.GetName().Name
                            Dim accessibleName As String = ""
                            Dim accessibleRole As String = ""
                            Dim accessibleDescription As String = ""
                            Dim accessibleDefaultActionDescription As String = ""
                            Dim ControlType As String = ""
                            Dim MyTag As String = ""

                            If tp.IsSubclassOf(GetType(Windows.Forms.Form)) Then

                                ' The parameterless constructor is tried first, then one taking
                                ' the application. WirdMitAppInstanziert remembers which one was
                                ' found.
                                Dim constructor As ConstructorInfo = tp.GetConstructor(Type.EmptyTypes)
                                Dim form As Windows.Forms.Form = Nothing

                                Dim WirdMitAppInstanziert As Boolean = False
                                If constructor Is Nothing Then
                                    constructor = tp.GetConstructor(New Type() {GetType(NORNERIO.MultiBaseCS.BaseClasses.clsApplication)})
                                    WirdMitAppInstanziert = True
                                End If

                                If constructor IsNot Nothing Then

                                    If WirdMitAppInstanziert = True Then
                                        form = DirectCast(constructor.Invoke(New Object() {Application}), Form)
                                    Else
                                        Try
                                            form = DirectCast(constructor.Invoke(Nothing), Form)
                                        Catch ex As Exception
                                            Continue For
                                        End Try
                                    End If

                                    ' GetLastPart returns its input unchanged, so Type holds the
                                    ' base type's full name, for example
                                    ' "System.Windows.Forms.Form" for a form deriving directly
                                    ' from Form.
                                    ControlType = GetLastPart(tp.BaseType.ToString())
                                    accessibleName = If(form?.AccessibleName, "")
                                    accessibleRole = (form?.AccessibleRole.ToString()) + ""
                                    accessibleDescription = If(form?.AccessibleDescription, "")
                                    accessibleDefaultActionDescription = If(form?.AccessibleDefaultActionDescription, "")
                                    MyTag = CStr(If(form?.Tag, ""))

                                Else
                                    ' With neither constructor available the type still gets a
                                    ' row: this text as AccessibleName, an empty Type and -1 as
                                    ' the control count. Continue For also skips the Console line.
                                    accessibleName = "Keinen Standardkonstruktor"
                                    WriteFormToDatabase(connection, _Count, ControlType, tp.FullName, asm.GetName().Name, accessibleName, accessibleRole, accessibleDescription, accessibleDefaultActionDescription, MyTag, -1)
                                    Continue For
                                End If

                                ' The count must be ready before the form row is written, because
                                ' the row carries it. Child rows follow afterwards and so get
                                ' higher IDs.
                                _AnzahlControls = 0
                                CountControls(form)

                                WriteFormToDatabase(connection, _Count, ControlType, tp.FullName, asm.GetName().Name, accessibleName, accessibleRole, accessibleDescription, accessibleDefaultActionDescription, MyTag, _AnzahlControls)

                                ProcessControls(connection, form)

                                form.Dispose()
                            End If

                            ' A Form passes this test too, because Form derives from Control, so
                            ' it is constructed a second time here. Its form row is then skipped
                            ' by the duplicate check in WriteFormToDatabase.
                            If tp.IsSubclassOf(GetType(Windows.Forms.Control)) Then

                                Dim constructor As ConstructorInfo = tp.GetConstructor(Type.EmptyTypes)
                                Dim form As Windows.Forms.Control = Nothing

                                Dim WirdMitAppInstanziert As Boolean = False
                                If constructor Is Nothing Then
                                    constructor = tp.GetConstructor(New Type() {GetType(NORNERIO.MultiBaseCS.BaseClasses.clsApplication)})
                                    WirdMitAppInstanziert = True
                                End If

                                If constructor IsNot Nothing Then

                                    Try
                                        If WirdMitAppInstanziert = True Then
                                            form = DirectCast(constructor.Invoke(New Object() {Application}), Control)
                                        Else
                                            form = DirectCast(constructor.Invoke(Nothing), Control)
                                        End If
                                    Catch ex As Exception
                                        Continue For
                                    End Try

                                    ControlType = GetLastPart(tp.BaseType.ToString())
                                    accessibleName = If(form?.AccessibleName, "")
                                    accessibleRole = (form?.AccessibleRole.ToString()) + ""
                                    accessibleDescription = If(form?.AccessibleDescription, "")
                                    accessibleDefaultActionDescription = If(form?.AccessibleDefaultActionDescription, "")
                                    MyTag = CStr(If(form?.Tag, ""))

                                Else
                                    accessibleName = "Keinen Standardkonstruktor"
                                    WriteFormToDatabase(connection, _Count, ControlType, tp.FullName, asm.GetName().Name, accessibleName, accessibleRole, accessibleDescription, accessibleDefaultActionDescription, MyTag, -1)
                                    Continue For
                                End If

                                _AnzahlControls = 0
                                CountControls(form)

                                WriteFormToDatabase(connection, _Count, ControlType, tp.FullName, asm.GetName().Name, accessibleName, accessibleRole, accessibleDescription, accessibleDefaultActionDescription, MyTag, _AnzahlControls)

                                ProcessControls(connection, form)

                                form.Dispose()
                            End If

                            Console.WriteLine(tp.FullName)

                        End If

                    Next

                Catch ex As ReflectionTypeLoadException

                    Console.WriteLine($"Fehler beim Laden von Typen aus Assembly: {asm.GetName().Name}")

                End Try

            Next


    End Sub

    Function GetLastPart(ByVal inputString As String) As String

        Return inputString

    End Function

    Private Sub WriteFormToDatabase(connection As System.Data.Common.DbConnection, ID As Integer, Type As String, formName As String, assemblyName As String, accessibleName As String, accessibleRole As String, accessibleDescription As String, accessibleDefaultActionDescription As String, Tag As String, AnzahlControls As Integer)

        If _WasHabeIchSchon.Contains(formName.ToUpper()) Then
            Exit Sub
        End If
        _WasHabeIchSchon.Add(formName.ToUpper())

        _Count += 1
        ' Form rows fill AnzahlControls and leave out ParentForm, the reverse of the control rows
        ' written by WriteControlToDatabase.
        Dim sql As String = "INSERT INTO tblControls (ID, Type, FormName, AssemblyName, AccessibleName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag, AnzahlControls) VALUES (@ID, @Type, @FormName, @AssemblyName, @AccessibleName, @AccessibleRole, @AccessibleDescription, @AccessibleDefaultActionDescription, @Tag, @AnzahlControls)"

        Using command As System.Data.Common.DbCommand = connection.CreateCommand()
            command.CommandText = sql

            AddWithValue(command, "@ID", _Count)
            AddWithValue(command, "@Type", Type)
            AddWithValue(command, "@FormName", formName)
            AddWithValue(command, "@AssemblyName", assemblyName)
            ' Null accessibility strings become empty strings. Tag is passed as given, so a
            ' Nothing tag is stored as NULL by AddWithValue.
            AddWithValue(command, "@AccessibleName", If(accessibleName, ""))
            AddWithValue(command, "@AccessibleRole", If(accessibleRole, ""))
            AddWithValue(command, "@AccessibleDescription", If(accessibleDescription, ""))
            AddWithValue(command, "@AccessibleDefaultActionDescription", If(accessibleDefaultActionDescription, ""))
            AddWithValue(command, "@Tag", Tag)
            AddWithValue(command, "@AnzahlControls", AnzahlControls)

            command.ExecuteNonQuery()

        End Using
    End Sub

    ''' <summary>Adds a parameter with its value (Nothing as NULL) to the command of any database system.</summary>
    Private Sub AddWithValue(command As System.Data.Common.DbCommand, name As String, value As Object)
        Dim p As System.Data.Common.DbParameter = command.CreateParameter()
        p.ParameterName = name
        p.Value = If(value, DBNull.Value)
        command.Parameters.Add(p)
    End Sub

    ''' <summary>
    ''' Writes each direct child, then recurses into children that have children of their own,
    ''' unless the parent's own type is in _HierBinIchFertig. For an Eingabe control, its direct
    ''' children are written but their children are not visited.
    ''' </summary>
    Private Sub ProcessControls(connection As System.Data.Common.DbConnection, parent As Control)

        For Each childControl As Control In parent.Controls

            WriteControlToDatabase(connection, childControl)

            If _HierBinIchFertig.Contains(parent.GetType().FullName.ToUpper()) Then
            Else
                If childControl.HasChildren Then
                    ProcessControls(connection, childControl)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Walks the tree with the same rule as ProcessControls. _AnzahlControls therefore equals the
    ''' number of controls ProcessControls visits for the form, including ones it later skips as
    ''' duplicates.
    ''' </summary>
    Private Sub CountControls(parent As Control)

        For Each childControl As Control In parent.Controls
            _AnzahlControls += 1
            If _HierBinIchFertig.Contains(parent.GetType().FullName.ToUpper()) Then
            Else
                If childControl.HasChildren Then
                    CountControls(childControl)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Inserts one control row keyed by its form, or nearest program-level ancestor, and its name.
    ''' A control already seen under the same key is skipped.
    ''' </summary>
    Private Sub WriteControlToDatabase(connection As System.Data.Common.DbConnection, control As Control)

        Dim sql As String = "INSERT INTO tblControls (ID, Type, FormName, AssemblyName, ParentForm, AccessibleName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag) VALUES (@ID, @Type, @FormName, @AssemblyName, @ParentForm, @AccessibleName, @AccessibleRole, @AccessibleDescription, @AccessibleDefaultActionDescription, @Tag)"

        ' Name of the form that hosts the control. It is Nothing when the control tree is not on a
        ' form, for example the children of a UserControl instantiated on its own.
        Dim parent As String = control.FindForm()?.Name

        ' In Visual Basic, comparing with "" is also true for Nothing, so both a missing form and
        ' a form with an empty Name fall back to the parent chain.
        If parent = "" Then
            Dim p As Control = control.Parent

            parent = p.ToString()
            ' ToString of a control begins with its type's full name. Each of these four lines
            ' climbs one level while that text lacks the program's namespace prefix or equals the
            ' Eingabe name, so at most four more ancestors are examined. A control inside a
            ' library panel on a program user control stops at the user control after one climb.
            If Not parent.StartsWith("NORNERIO.") Or parent = "NORNERIO.Standard.Controls.Eingabe" Then p = p?.Parent : If p IsNot Nothing Then parent = p.ToString()
            If Not parent.StartsWith("NORNERIO.") Or parent = "NORNERIO.Standard.Controls.Eingabe" Then p = p?.Parent : If p IsNot Nothing Then parent = p.ToString()
            If Not parent.StartsWith("NORNERIO.") Or parent = "NORNERIO.Standard.Controls.Eingabe" Then p = p?.Parent : If p IsNot Nothing Then parent = p.ToString()
            If Not parent.StartsWith("NORNERIO.") Or parent = "NORNERIO.Standard.Controls.Eingabe" Then p = p?.Parent : If p IsNot Nothing Then parent = p.ToString()

        End If

        ' The key joins the parent text, unchanged, with the upper-cased control name, for example
        ' "frmMain.TXTNAME". A second control with the same name under the same parent is not
        ' written.
        If _WasHabeIchSchon.Contains($"{parent}.{control.Name.ToUpper()}") Then
            Exit Sub
        End If
        _WasHabeIchSchon.Add($"{parent}.{control.Name.ToUpper()}")

        _Count += 1

        Using command As System.Data.Common.DbCommand = connection.CreateCommand()
            command.CommandText = sql

            AddWithValue(command, "@ID", _Count)
            AddWithValue(command, "@Type", GetLastPart(control.GetType().FullName))
            AddWithValue(command, "@FormName", control.Name)
            AddWithValue(command, "@AssemblyName", "")
            AddWithValue(command, "@ParentForm", parent)
            AddWithValue(command, "@AccessibleName", If(control.AccessibleName, ""))
            AddWithValue(command, "@AccessibleRole", If(control?.AccessibleRole.ToString(), ""))
            AddWithValue(command, "@AccessibleDescription", If(control?.AccessibleDescription, ""))
            AddWithValue(command, "@AccessibleDefaultActionDescription", If(control?.AccessibleDefaultActionDescription, ""))
            AddWithValue(command, "@Tag", If(control?.Tag, ""))

            command.ExecuteNonQuery()

        End Using
    End Sub
End Class
