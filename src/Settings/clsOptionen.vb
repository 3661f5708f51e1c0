' The program options (_App.Optionen): one object per section, kept as one XML file in the user's application-data folder.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.RessourcenFiles

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' All option sections. New reads the file (missing file or values = defaults); every section's Store writes the whole file.
    ''' </summary>
    Public Class clsOptionen

        ''' <summary>The page the options dialog opens with.</summary>
        Public Enum eOptionSection As Integer
            ''' <summary>
            ''' The values are given explicitly, so each page keeps its number even if the members
            ''' are reordered.
            ''' </summary>
            ViewSettings = 0
            UserManagement = 1
            Modulauswahl = 2
        End Enum

        ''' <summary>
        ''' Auto-property initializers run before the body of New, so all sections exist with their
        ''' defaults before FromXml fills them. Each section gets this object as owner; its Store
        ''' and Reload go through that owner. The properties are read-only: a section object is
        ''' never replaced, only its values change.
        ''' </summary>
        Public ReadOnly Property Options As New clsOptionenOptions(Me)
        Public ReadOnly Property ViewSettings As New clsOptionenViewSettings(Me)
        Public ReadOnly Property AdminSettings As New clsOptionenAdminSettings(Me)
        Public ReadOnly Property AddInSettings As New clsOptionenAddInSettings(Me)
        Public ReadOnly Property AppSettings As New clsOptionenAppSettings(Me)
        ''' <summary>
        ''' Charts override WriteTo and ReadFrom, because their per-series values are indexed
        ''' properties that the generic storing leaves out.
        ''' </summary>
        Public ReadOnly Property ChartSettings As New clsOptionenChartSettings(Me)
        Public ReadOnly Property MapViewSettings As New clsOptionenMapViewSettings(Me)
        Public ReadOnly Property NewDataPreserveFields As New clsOptionenNewDataPreserveFields(Me)
        Public ReadOnly Property RefListPflege As New clsOptionenRefListPflege(Me)
        Public ReadOnly Property UserManagementSettings As New clsOptionenUserManagementSettings(Me)
        Public ReadOnly Property ViewControlSettings As New clsOptionenViewControlSettings(Me)
        Public ReadOnly Property ViewControlSettingsGroup As New clsOptionenViewControlSettingsGroup(Me)
        Public ReadOnly Property ViewControlSettingsWolf As New clsOptionenViewControlSettingsWolf(Me)

        ''' <summary>The options file: ...\MultiBaseCS\Optionen.xml in the user's application-data folder.</summary>
        Public Shared ReadOnly Property FileName As String
            Get
                ' The path is per Windows user. The folder may not exist until the first Store
                ' creates it.
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MultiBaseCS", "Optionen.xml")
            End Get
        End Property

        ''' <summary>
        ''' Without a file, every section keeps the defaults from its property initializers.
        ''' </summary>
        Public Sub New()
            If File.Exists(FileName) Then
                Try
                    ' Values are read into the existing section objects, so a file that lacks some
                    ' sections or values leaves those at their defaults.
                    FromXml(File.ReadAllText(FileName, Text.Encoding.UTF8))
                Catch ex As Exception
                    ' An unreadable file leaves the defaults; the next Store writes a valid one.
                    Trace.WriteLine("Optionen: " & ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This list decides which sections are written and read, and their order in the file. A
        ''' new section property must be added here too, or it is neither stored nor loaded. The
        ''' first element is cast so the array literal takes clsOptionenSection as its element type.
        ''' </summary>
        Private Function Sections() As IEnumerable(Of clsOptionenSection)
            Return {CType(Options, clsOptionenSection), ViewSettings, AdminSettings, AddInSettings, AppSettings, ChartSettings, MapViewSettings,
                    NewDataPreserveFields, RefListPflege, UserManagementSettings, ViewControlSettings, ViewControlSettingsGroup, ViewControlSettingsWolf}
        End Function

        Private Function SectionName(Section As clsOptionenSection) As String
            ' The element name is the class name without the prefix. For example,
            ' clsOptionenViewSettings gives "ViewSettings" and clsOptionenOptions gives "Options".
            ' Renaming a section class changes its element name, and values stored under the old
            ' name are no longer found.
            Return Section.GetType().Name.Substring("clsOptionen".Length)
        End Function

        ''' <summary>All sections as one XML text.</summary>
        Public Function ToXml() As String
            ' FromXml does not check the root name; it only looks for the section elements below
            ' the root.
            Dim Root As New XElement("Optionen")
            For Each Section In Sections()
                ' Each section becomes a child such as <ViewSettings> with one element per stored
                ' property, e.g. <VisualTheme>0</VisualTheme>.
                Dim x As New XElement(SectionName(Section))
                Section.WriteTo(x)
                Root.Add(x)
            Next
            Return Root.ToString()
        End Function

        ''' <summary>Takes the values of an XML text made by ToXml; sections and values it lacks keep their current value.</summary>
        Public Sub FromXml(Xml As String)
            ' XElement.Parse throws on malformed text. New catches this, but other callers receive
            ' the exception.
            Dim Root = XElement.Parse(Xml)
            For Each Section In Sections()
                ' Element returns the first child with that name, so a repeated section element
                ' after the first is ignored.
                Dim x = Root.Element(SectionName(Section))
                If x IsNot Nothing Then Section.ReadFrom(x)
            Next
        End Sub

        ''' <summary>Writes all sections to the options file.</summary>
        Public Sub Store()
            ' CreateDirectory does nothing when the folder exists; on the first save it creates
            ' the MultiBaseCS folder, which WriteAllText needs.
            Directory.CreateDirectory(Path.GetDirectoryName(FileName))
            ' The whole file is replaced with the current in-memory values of all sections, so
            ' unsaved changes of other sections are written too.
            File.WriteAllText(FileName, ToXml(), Text.Encoding.UTF8)
        End Sub

        ''' <summary>Reads one section again from the options file.</summary>
        Friend Sub Reload(Section As clsOptionenSection)
            ' With no file the section keeps its current values.
            If Not File.Exists(FileName) Then Exit Sub
            ' The whole file is parsed, but only this section's element is used; the other
            ' sections in memory stay as they are. Parse errors are not caught here and reach the
            ' caller.
            Dim x = XElement.Parse(File.ReadAllText(FileName, Text.Encoding.UTF8)).Element(SectionName(Section))
            If x IsNot Nothing Then Section.ReadFrom(x)
        End Sub

    End Class

    ''' <summary>
    ''' Base of an option section: its public read/write properties (Boolean, numbers, String, enums, Color) are what is stored.
    ''' </summary>
    Public MustInherit Class clsOptionenSection

        ''' <summary>
        ''' The link to the owner lets any single section save the complete file.
        ''' </summary>
        Private ReadOnly _Owner As clsOptionen

        Protected Sub New(Owner As clsOptionen)
            _Owner = Owner
        End Sub

        ''' <summary>Writes all options (this section and the others) to the options file.</summary>
        Public Sub Store()
            ' No file per section exists: storing one section writes all sections from memory.
            _Owner.Store()
        End Sub

        Private Function StoredProperties() As IEnumerable(Of PropertyInfo)
            ' Only public instance properties with both getter and setter and without index
            ' parameters are stored. Read-only properties and indexed ones such as BarColor(Serie)
            ' are left out; ChartSettings adds the indexed ones itself.
            Return Me.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0)
        End Function

        Friend Overridable Sub WriteTo(x As XElement)
            For Each p In StoredProperties()
                ' The element name is the property name, so renaming a property loses its stored
                ' value. For example, Boolean True is written "True" and VisualTheme 0 is written
                ' "0".
                x.Add(New XElement(p.Name, ValueToText(p.GetValue(Me, Nothing))))
            Next
        End Sub

        Friend Overridable Sub ReadFrom(x As XElement)
            For Each p In StoredProperties()
                ' A property missing from the file keeps its current value, so properties added
                ' later start at their defaults with an older file.
                Dim e = x.Element(p.Name)
                If e Is Nothing Then Continue For
                Try
                    ' Only FormatException is caught here. An OverflowException, e.g. "3000000000"
                    ' for an Integer, leaves the method; in New it is caught there, and the
                    ' sections after this one are not read.
                    p.SetValue(Me, TextToValue(e.Value, p.PropertyType), Nothing)
                Catch ex As FormatException
                    ' A value that does not fit the type keeps the current one.
                End Try
            Next
        End Sub

        Protected Shared Function ValueToText(Value As Object) As String
            ' Nothing is written as an empty element. Read back into a String this gives ""; for
            ' other types "" raises FormatException and the value is kept.
            If Value Is Nothing Then Return ""
            ' Colours are stored as their signed ARGB integer, e.g. Color.White gives "-1". Read
            ' back, this is an equal colour value but no longer a named colour.
            If TypeOf Value Is Color Then Return CType(Value, Color).ToArgb().ToString(Globalization.CultureInfo.InvariantCulture)
            ' Enums are stored as their number, not their member name, so renaming members keeps
            ' files valid. A member with value 2 is written "2".
            If TypeOf Value Is [Enum] Then Return Convert.ToInt64(Value).ToString(Globalization.CultureInfo.InvariantCulture)
            ' The invariant culture keeps the text the same on every locale, e.g. "." as the
            ' decimal separator, so the file reads back anywhere.
            Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Protected Shared Function TextToValue(Text As String, Typ As Type) As Object
            ' For example, "-1" gives Color.FromArgb(-1), an opaque white.
            If Typ Is GetType(Color) Then Return Color.FromArgb(Integer.Parse(Text, Globalization.CultureInfo.InvariantCulture))
            ' Enum.ToObject also accepts numbers that have no named member; such a value is set as
            ' it is.
            If Typ.IsEnum Then Return [Enum].ToObject(Typ, Long.Parse(Text, Globalization.CultureInfo.InvariantCulture))
            ' Convert.ChangeType turns "True"/"False" into Boolean and digits into numbers, and
            ' returns strings unchanged. Text that does not fit, such as "abc" for an Integer,
            ' raises the FormatException handled in ReadFrom.
            Return Convert.ChangeType(Text, Typ, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

    ''' <summary>General options ("Allgemein").</summary>
    Public Class clsOptionenOptions
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' The initializers are the values a new user gets and the fallback for any value the file
        ''' lacks.
        ''' </summary>
        Public Property ArtDisplayModus As clsEnums.eArtDisplayModus = clsEnums.eArtDisplayModus.ArtenlisteDeutsch
        ''' <summary>Name and version of the biotope list in use (shown in the master-data header when set).</summary>
        Public Property Biotopliste_Name As String = ""
        Public Property Biotopliste_Version As String = ""
        Public Property IsCheckUpdate As Boolean = False
        Public Property IsInfoBackupDataBase As Boolean = True
        Public Property IsLogForDaten As Boolean = False
        Public Property IsOpenDataBaseWithWriteProtection As Boolean = False
        ''' <summary>Rows per file when a worker item splits an export.</summary>
        Public Property WorkerItem_SplitterRows As Integer = 50000
    End Class

    ''' <summary>View options ("Ansicht").</summary>
    Public Class clsOptionenViewSettings
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' The coordinate system is stored as its enum number.
        ''' </summary>
        Public Property EPSG As NORNERIO.Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems = NORNERIO.Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems.WGS_84
        Public Property IsExcludeAddInData As Boolean = False
        ''' <summary>Widest column (pixels) when the columns are fitted to their content.</summary>
        Public Property MaxColumnWidthResizeToFit As Integer = 300
        ''' <summary>Index of the ribbon's visual theme.</summary>
        Public Property VisualTheme As Integer = 0
    End Class

    ''' <summary>Settings an administrator makes for all users: modules left out, dialogs switched off.</summary>
    Public Class clsOptionenAdminSettings
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' These properties have no initializer, so all are False by default: no module is left out
        ''' and no dialog is switched off until an administrator sets them.
        ''' </summary>
        Public Property ExcludeModul_BatBase As Boolean
        Public Property ExcludeModul_BilderUndDokumente As Boolean
        Public Property ExcludeModul_Erweiterungen As Boolean
        Public Property ExcludeModul_Etikettendruck As Boolean
        Public Property ExcludeModul_Explorer As Boolean
        Public Property ExcludeModul_FFHMonitoring As Boolean
        Public Property ExcludeModul_Fischkataster As Boolean
        Public Property ExcludeModul_Karte As Boolean
        Public Property ExcludeModul_Kartenexport As Boolean
        Public Property ExcludeModul_Korrekturliste As Boolean
        Public Property ExcludeModul_MonitoringWolf As Boolean
        Public Property ExcludeModul_RaeumlicheEinheiten As Boolean
        Public Property ExcludeModul_Referenzlistenpflege As Boolean
        Public Property IsNoAutoCheckUpdate As Boolean
        Public Property IsNoBrowserConnection As Boolean
        Public Property IsNoDataBaseConnectionDialog As Boolean
        Public Property IsNoLastDataBaseList As Boolean
        Public Property IsNoShowServerName As Boolean
        Public Property IsNoSplashScreen As Boolean
    End Class

    ''' <summary>Which modules the navigation bar shows.</summary>
    Public Class clsOptionenAddInSettings
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' Every module is shown by default.
        ''' </summary>
        Public Property IsShowModul_BatBase As Boolean = True
        Public Property IsShowModul_Eingabe As Boolean = True
        Public Property IsShowModul_Erweiterungen As Boolean = True
        Public Property IsShowModul_Fischkataster As Boolean = True
        Public Property IsShowModul_Gruppenansicht As Boolean = True
        Public Property IsShowModul_Karte As Boolean = True
        Public Property IsShowModul_Monitoring As Boolean = True
        Public Property IsShowModul_MonitoringWolf As Boolean = True
        Public Property IsShowModul_OrteUndGebiete As Boolean = True
        Public Property IsShowModul_TaxaPflege As Boolean = True
        Public Property IsShowModul_WebTileKarte As Boolean = True
    End Class

    ''' <summary>Options of the main window.</summary>
    Public Class clsOptionenAppSettings
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>«Weniger Bedienelemente»: the ribbon hides its less used items.</summary>
        Public Property IsReducedControls As Boolean = False
        Public Property IsShowTK25Gitter As Boolean = False
    End Class

    ''' <summary>Chart options of the analysis module; the per-series values are kept by series number.</summary>
    Public Class clsOptionenChartSettings
        Inherits clsOptionenSection

        ''' <summary>
        ''' A second reference to the owner is kept here because the base class field is Private;
        ''' LoadData needs it for Reload.
        ''' </summary>
        Private ReadOnly _Owner As clsOptionen
        ''' <summary>
        ''' These dictionaries hold only the series that were set explicitly. The getters give
        ''' defaults for all others, and only the entries present here are written to the file.
        ''' </summary>
        Private ReadOnly _BarColor As New Dictionary(Of Integer, Color)
        Private ReadOnly _BorderColor As New Dictionary(Of Integer, Color)
        Private ReadOnly _BorderWidth As New Dictionary(Of Integer, Integer)
        ''' <summary>
        ''' Eight colours that unset series cycle through by series number.
        ''' </summary>
        Private Shared ReadOnly _Palette As Color() = {Color.SteelBlue, Color.Orange, Color.ForestGreen, Color.Firebrick, Color.MediumPurple, Color.SaddleBrown, Color.HotPink, Color.Gray}

        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
            _Owner = Owner
        End Sub

        Public Property ChartBackColor As Color = Color.White
        Public Property Diagrammtyp As clsEnums.eDiagrammTyp = clsEnums.eDiagrammTyp.ebtBar3D
        Public Property GridLineColor As Color = Color.LightGray
        Public Property IsGradientBackColor As Boolean = False
        Public Property IsPrimaryGridLinesHorizontal As Boolean = True
        Public Property IsPrimaryGridLinesVertical As Boolean = False
        Public Property IsSecondaryGridLinesHorizontal As Boolean = False
        Public Property IsSecondaryGridLinesVertical As Boolean = False
        Public Property LegendenPosition As clsEnums.eLegendenPosition = clsEnums.eLegendenPosition.rechts

        ''' <summary>Fill colour of a series; unset series take a colour of a fixed palette.</summary>
        Public Property BarColor(Serie As Integer) As Color
            Get
                If _BarColor.ContainsKey(Serie) Then Return _BarColor(Serie)
                ' The series number picks a palette colour modulo the palette length. Series 9
                ' gives 9 Mod 8 = 1, Orange; series -3 gives Abs 3, Firebrick.
                Return _Palette(Math.Abs(Serie) Mod _Palette.Length)
            End Get
            Set(value As Color)
                ' A set value is kept and written even if it equals the default, so it no longer
                ' follows the palette.
                _BarColor(Serie) = value
            End Set
        End Property

        Public Property BorderColor(Serie As Integer) As Color
            Get
                If _BorderColor.ContainsKey(Serie) Then Return _BorderColor(Serie)
                ' Unset series get a black border of width 1.
                Return Color.Black
            End Get
            Set(value As Color)
                _BorderColor(Serie) = value
            End Set
        End Property

        Public Property BorderWidth(Serie As Integer) As Integer
            Get
                If _BorderWidth.ContainsKey(Serie) Then Return _BorderWidth(Serie)
                Return 1
            End Get
            Set(value As Integer)
                _BorderWidth(Serie) = value
            End Set
        End Property

        ''' <summary>Reads the chart options again from the options file (drops unsaved changes).</summary>
        Public Sub LoadData()
            ' When the file is missing, or lacks the ChartSettings element, nothing changes and
            ' the in-memory values stay.
            _Owner.Reload(Me)
        End Sub

        Friend Overrides Sub WriteTo(x As XElement)
            ' The base writes the scalar properties. The per-series values follow as repeated
            ' elements keyed by a Serie attribute, e.g. BarColor(2) = Color.White gives <BarColor
            ' Serie="2">-1</BarColor>.
            MyBase.WriteTo(x)
            For Each kv In _BarColor
                x.Add(New XElement("BarColor", New XAttribute("Serie", kv.Key), ValueToText(kv.Value)))
            Next
            For Each kv In _BorderColor
                x.Add(New XElement("BorderColor", New XAttribute("Serie", kv.Key), ValueToText(kv.Value)))
            Next
            For Each kv In _BorderWidth
                x.Add(New XElement("BorderWidth", New XAttribute("Serie", kv.Key), ValueToText(kv.Value)))
            Next
        End Sub

        Friend Overrides Sub ReadFrom(x As XElement)
            MyBase.ReadFrom(x)
            ' The dictionaries are cleared first, so series that are absent from the file fall
            ' back to their defaults. Scalar properties, by contrast, keep their current value
            ' when absent.
            _BarColor.Clear() : _BorderColor.Clear() : _BorderWidth.Clear()
            For Each e In x.Elements("BarColor")
                ' Conversion errors in these loops are not caught in this method. A later element
                ' with the same Serie overwrites an earlier one.
                _BarColor(CInt(e.Attribute("Serie").Value)) = CType(TextToValue(e.Value, GetType(Color)), Color)
            Next
            For Each e In x.Elements("BorderColor")
                _BorderColor(CInt(e.Attribute("Serie").Value)) = CType(TextToValue(e.Value, GetType(Color)), Color)
            Next
            For Each e In x.Elements("BorderWidth")
                ' Border widths are stored as plain integers and read back with CInt.
                _BorderWidth(CInt(e.Attribute("Serie").Value)) = CInt(e.Value)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Map options: the background map, and per display the point colour, size and colour gradient. The suffix is the
    ''' display: 0 = exact points, 1 = TK25 grid, 4/16/64/256 = TK25 quarter cells; Zeitraum_* are the time-span classes
    ''' 0-4 with the start years 1-3.
    ''' </summary>
    Public Class clsOptionenMapViewSettings
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        Public Property IsAutoMapCaption As Boolean = True
        ''' <summary>
        ''' The background map and the colour and size enums are stored as their numbers.
        ''' </summary>
        Public Property MapType As eBundeslandMaps = eBundeslandMaps.Grundkarte
        Public Property MapDiagramColor As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property MapDiagramSize As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property PointColor_0 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property PointColor_1 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property PointColor_2 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property PointColor_4 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property PointColor_16 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property PointColor_64 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property PointColor_256 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property PointSize_0 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property PointSize_1 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property PointSize_2 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property PointSize_4 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property PointSize_16 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property PointSize_64 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property PointSize_256 As eFundpunkteSize = eFundpunkteSize.Auto
        ''' <summary>
        ''' The exact-point display defaults to no colour gradient; all other displays default to a
        ''' gradient.
        ''' </summary>
        Public Property PointVerlauf_0 As Boolean = False
        Public Property PointVerlauf_1 As Boolean = True
        Public Property PointVerlauf_2 As Boolean = True
        Public Property PointVerlauf_4 As Boolean = True
        Public Property PointVerlauf_16 As Boolean = True
        Public Property PointVerlauf_64 As Boolean = True
        Public Property PointVerlauf_256 As Boolean = True
        Public Property Zeitraum_Color_0 As eFundpunkte = eFundpunkte.Blau_hell
        Public Property Zeitraum_Color_1 As eFundpunkte = eFundpunkte.Blau_dunkel
        Public Property Zeitraum_Color_2 As eFundpunkte = eFundpunkte.Rot_hell
        Public Property Zeitraum_Color_3 As eFundpunkte = eFundpunkte.Rot_dunkel
        Public Property Zeitraum_Color_4 As eFundpunkte = eFundpunkte.Schwarz
        ''' <summary>
        ''' The three start years default to ten-year steps; they are stored as given.
        ''' </summary>
        Public Property Zeitraum_Jahr_1 As Integer = 1990
        Public Property Zeitraum_Jahr_2 As Integer = 2000
        Public Property Zeitraum_Jahr_3 As Integer = 2010
        Public Property Zeitraum_PointSize_0 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_PointSize_1 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_PointSize_2 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_PointSize_3 As eFundpunkteSize = eFundpunkteSize.Auto
        Public Property Zeitraum_PointSize_4 As eFundpunkteSize = eFundpunkteSize.Auto
    End Class

    ''' <summary>Which fields a new observation takes over from the previous one.</summary>
    Public Class clsOptionenNewDataPreserveFields
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' Fields without an initializer default to False. Only Beobachter, Datum, Ortsbezeichnung
        ''' and Ortsdaten are taken over by default.
        ''' </summary>
        Public Property IsPreserveAnzahl As Boolean
        Public Property IsPreserveArt As Boolean
        Public Property IsPreserveBemerkung As Boolean
        Public Property IsPreserveBeobachter As Boolean = True
        Public Property IsPreserveBestimmer As Boolean
        Public Property IsPreserveBiotop As Boolean
        Public Property IsPreserveDatum As Boolean = True
        Public Property IsPreserveDeckungsgrad As Boolean
        Public Property IsPreserveEinheit As Boolean
        Public Property IsPreserveHerkunft As Boolean
        Public Property IsPreserveNachweistyp As Boolean
        Public Property IsPreserveOrtsbezeichnung As Boolean = True
        Public Property IsPreserveOrtsdaten As Boolean = True
        Public Property IsPreserveQuartiertyp As Boolean
        Public Property IsPreserveQuelle As Boolean
        Public Property IsPreserveRegion As Boolean
        Public Property IsPreserveReproduktion As Boolean
        Public Property IsPreserveSammlung As Boolean
        Public Property IsPreserveSubstrat As Boolean
        Public Property IsPreserveSubstratzustand As Boolean
        Public Property IsPreserveTraegerbaum As Boolean
        Public Property IsPreserveVerhalten As Boolean
        Public Property IsPreserveWeitereBeobachter As Boolean
    End Class

    ''' <summary>Reference-list maintenance: where the reference database is.</summary>
    Public Class clsOptionenRefListPflege
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>Connection string of the reference database (used when UseConnectionStringDataBase is True).</summary>
        Public Property ConnectionStringReferenz As String = ""
        ''' <summary>True: the reference lists are kept in the database of ConnectionStringReferenz; False: in the open database itself.</summary>
        Public Property UseConnectionStringDataBase As Boolean = False
    End Class

    ''' <summary>User management ("Benutzerverwaltung").</summary>
    Public Class clsOptionenUserManagementSettings
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>True: the program asks for a user name and password when a database is opened.</summary>
        Public Property UseLogin As Boolean = False
        Public Property SimulateMouseCursor As Boolean = False
    End Class

    ''' <summary>Which fields the input form shows.</summary>
    Public Class clsOptionenViewControlSettings
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' All fields are shown by default; a False value stored in the file hides a field.
        ''' </summary>
        Public Property IsAllochthonie As Boolean = True
        Public Property IsAlter As Boolean = True
        Public Property IsAnzahlBluehend As Boolean = True
        Public Property IsAnzahlDetails As Boolean = True
        Public Property IsAnzahlMaennlichWeiblich As Boolean = True
        Public Property IsBestimmer As Boolean = True
        Public Property IsBiotop As Boolean = True
        Public Property IsDatumsgenauigkeit As Boolean = True
        Public Property IsEinheit As Boolean = True
        Public Property IsHerausgabe As Boolean = True
        Public Property IsHerkunft As Boolean = True
        Public Property IsHoehe As Boolean = True
        Public Property IsKoordinaten As Boolean = True
        Public Property IsLiteratur As Boolean = True
        Public Property IsNachweissicherheit As Boolean = True
        Public Property IsQualitaet As Boolean = True
        Public Property IsQuelle As Boolean = True
        Public Property IsRegion As Boolean = True
        Public Property IsSammlung As Boolean = True
        Public Property IsShapeInformationen As Boolean = True
        Public Property IsSynchronisation As Boolean = True
        Public Property IsSynonymeNummer As Boolean = True
        Public Property IsVerwendung As Boolean = True
        Public Property IsWeitereBeobachter As Boolean = True
    End Class

    ''' <summary>Which fields the group view shows.</summary>
    Public Class clsOptionenViewControlSettingsGroup
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' As for the input form, every field of the group view is shown by default.
        ''' </summary>
        Public Property IsAllochthonie As Boolean = True
        Public Property IsAnzahl As Boolean = True
        Public Property IsAnzahlBluehend As Boolean = True
        Public Property IsAnzahlDetails As Boolean = True
        Public Property IsAnzahlMaennlichWeiblich As Boolean = True
        Public Property IsBestimmer As Boolean = True
        Public Property IsBiotop As Boolean = True
        Public Property IsDatumsgenauigkeit As Boolean = True
        Public Property IsEinheit As Boolean = True
        Public Property IsFlagService As Boolean = True
        Public Property IsHerausgabe As Boolean = True
        Public Property IsHerkunft As Boolean = True
        Public Property IsHoehe As Boolean = True
        Public Property IsNachweissicherheit As Boolean = True
        Public Property IsNachweistyp As Boolean = True
        Public Property IsQualitaet As Boolean = True
        Public Property IsQuelle As Boolean = True
        Public Property IsRegion As Boolean = True
        Public Property IsReproduktion As Boolean = True
        Public Property IsSammlung As Boolean = True
        Public Property IsShapeInformationen As Boolean = True
        Public Property IsSynonymeNummer As Boolean = True
        Public Property IsVerhalten As Boolean = True
        Public Property IsVerwendung As Boolean = True
        Public Property IsWeitereBeobachter As Boolean = True
    End Class

    ''' <summary>Which fields the wolf-monitoring form shows.</summary>
    Public Class clsOptionenViewControlSettingsWolf
        Inherits clsOptionenSection
        Public Sub New(Owner As clsOptionen)
            MyBase.New(Owner)
        End Sub
        ''' <summary>
        ''' Every field of the wolf-monitoring form is shown by default.
        ''' </summary>
        Public Property IsAktenzeichen As Boolean = True
        Public Property IsBestimmer As Boolean = True
        Public Property IsHerausgabe As Boolean = True
        Public Property IsHerkunft As Boolean = True
        Public Property IsKoordinaten As Boolean = True
        Public Property IsQualitaet As Boolean = True
        Public Property IsQuelle As Boolean = True
        Public Property IsSammlung As Boolean = True
        Public Property IsShapeInformationen As Boolean = True
        Public Property IsTerritorium As Boolean = True
        Public Property IsVerwendung As Boolean = True
        Public Property IsWeitereBeobachter As Boolean = True
    End Class

End Namespace
