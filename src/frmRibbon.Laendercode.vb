' Assigns a country region to observer records, working from the free-text remarks in
' tblBeobachter. Each distinct remark is trimmed and stripped of a "Land:" prefix. The result is
' upper-cased and mapped through a fixed table of spellings to a German country name. That name is
' then looked up among the non-deleted rows of tblRegionen whose ID_Regiontyp is 2. When a region
' GUID is found, every observer whose remark contains the code gets that GUID. The query text
' differs by DBMS: SQLite and Oracle compare in upper case on both sides, other systems compare as
' written, and a closing message reports completion.
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Components.clsGlobalFunctions
Imports NORNERIO.MultiBaseCS.Tables
Imports Microsoft.Data.SqlClient
Imports System.Data.SQLite
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Data.Common
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Assistents
Imports Microsoft.Samples

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Makes one pass over the distinct remarks and keeps no state between calls, so it can be run
    ''' again; each run overwrites GUID_Region on matching rows with whatever the region lookup
    ''' returns at that time.
    ''' </summary>
    Private Sub SetLaenderCodeZentrale()
        ' Holds a single column, Bemerkung, with one row per distinct remark text.
        Dim zwdtsBeobachterCode As DataSet
        ' The remark after trimming and removing "Land:"; its upper-case form picks the case
        ' label, and its original form becomes the LIKE pattern of the update.
        Dim zwstrCodeLand As String
        Dim zwstrLand As String
        ' Kept as a string because it is spliced into the UPDATE text as a quoted literal.
        Dim zwstrGUIDLand As String
        Dim zwstrSQL As String

        ' The cast lets DISTINCT compare the remarks as plain strings of at most 100 characters,
        ' so each remark text is handled once; longer remarks are cut to 100 characters before the
        ' mapping sees them.
        zwstrSQL = "SELECT DISTINCT(CAST(Bemerkung AS NVARCHAR(100))) AS Bemerkung FROM tblBeobachter WHERE NOT Bemerkung IS NULL"

        ' The SQLite branch adds nothing to the query.
        Select Case _App.Database.DBMS
            Case Enums.eDBMS.SQLite
            Case Else
                ' Empty remarks are filtered out only here; on SQLite they still arrive, but they
                ' fall through to Case Else, get an empty name and are skipped.
                zwstrSQL &= " AND NOT Bemerkung LIKE ''"
        End Select

        ' When no dataset comes back the loop is skipped, but the completion message below is
        ' still shown.
        zwdtsBeobachterCode = _App.Database.GetDataset(zwstrSQL)
        If Not zwdtsBeobachterCode Is Nothing Then
            For Each dtrBemerkung As DataRow In zwdtsBeobachterCode.Tables(0).Rows
                ' NZ with an empty fallback turns a missing value into "", which later maps to no
                ' country.
                zwstrCodeLand = NZ(dtrBemerkung.Item("Bemerkung"), "").ToString.Trim
                ' String.Replace is case-sensitive and removes every occurrence: "Land: Polen -
                ' Poland" becomes "Polen - Poland", while "LAND: Polen" keeps its prefix and then
                ' matches no label.
                zwstrCodeLand = zwstrCodeLand.Replace("Land:", "").Trim
                zwstrLand = ""

                ' Select Case takes the first label that equals the upper-cased code. Several
                ' spellings lead to one name, e.g. "FRANKREICH" and "FRANKREICH - FRANCE" both
                ' give "Frankreich". The names on the right must match the Region text stored in
                ' tblRegionen, otherwise the lookup below finds nothing.
                Select Case zwstrCodeLand.ToUpper
                    Case "ÄGYPTEN - EGYPT"
                        zwstrLand = "Ägypten"
                    Case "ALBANIEN - ALBANIA"
                        zwstrLand = "Albanien"
                    Case "ALGERIEN - ALGERIA"
                        zwstrLand = "Algerien"
                    Case "ANGOLA"
                        zwstrLand = "Angola"
                    Case "ARGENTINIEN - ARGENTINA"
                        zwstrLand = "Argentinien"
                    Case "AUSTRALIEN - AUSTRALIA"
                        zwstrLand = "Australien"
                    Case "BELGIEN - BELGIUM"
                        zwstrLand = "Belgien"
                    Case "BRASILIEN - BRAZIL"
                        zwstrLand = "Brasilien"
                    Case "BULGARIEN - BULGARIA"
                        zwstrLand = "Bulgarien"
                    Case "CHINA"
                        zwstrLand = "China"
                    Case "DÄNEMARK - DENMARK"
                        zwstrLand = "Dänemark"
                    Case "DEUTSCHLAND"
                        zwstrLand = "Deutschland"
                    Case "ESTLAND - ESTONIA"
                        zwstrLand = "Estland"
                    Case "FINNLAND - FINLAND"
                        zwstrLand = "Finnland"
                    Case "FRANKREICH"
                        zwstrLand = "Frankreich"
                    Case "FRANKREICH - FRANCE"
                        zwstrLand = "Frankreich"
                    Case "GHANA"
                        zwstrLand = "Ghana"
                    Case "GRIECHENLAND - GREECE"
                        zwstrLand = "Griechenland"
                    Case "GROSSBRITANNIEN - GREAT BRITAIN"
                        zwstrLand = "Großbritannien"
                    Case "GROSSBRITANNIEN - GREAT BRITAI"
                        zwstrLand = "Großbritannien"
                    ' Mapping to an empty string has the same effect as Case Else: no lookup is
                    ' made, and these observers keep their current GUID_Region.
                    Case "HONG KONG"
                        zwstrLand = ""
                    Case "INDIEN - INDIA"
                        zwstrLand = "Indien"
                    Case "IRAK - IRAQ"
                        zwstrLand = "Irak"
                    Case "IRAN"
                        zwstrLand = "Iran"
                    Case "ISLAND - ICELAND"
                        zwstrLand = "Island"
                    Case "ISRAEL"
                        zwstrLand = "Israel"
                    Case "ITALIEN - ITALY"
                        zwstrLand = "Italien"
                    Case "JAPAN"
                        zwstrLand = "Japan"
                    Case "KASACHSTAN - KAZAKHSTAN"
                        zwstrLand = "Kasachstan"
                    Case "KENIA - KENYA"
                        zwstrLand = "Kenia"
                    Case "KROATIEN - CROATIA"
                        zwstrLand = "Kroatien"
                    Case "LETTLAND - LATVIA"
                        zwstrLand = "Lettland"
                    Case "LIBANON - LEBANON"
                        zwstrLand = "Libanon"
                    Case "LITAUEN - LITHANIA"
                        zwstrLand = "Litauen"
                    Case "LITAUEN - LITHUANIA"
                        zwstrLand = "Litauen"
                    Case "MALTA"
                        zwstrLand = "Malta"
                    Case "MAROKKO - MOROCCO"
                        zwstrLand = "Marokko"
                    Case "MAURETANIEN - MAURITANIA"
                        zwstrLand = "Mauretanien"
                    Case "MAZEDONIEN - MACEDONIA"
                        zwstrLand = "Mazedonien"
                    Case "MONGOLEI - MONGOLIA"
                        zwstrLand = "Mongolei"
                    Case "NIEDERLANDE - THE NETHERLANDS"
                        zwstrLand = "Niederlande"
                    Case "NIGERIA"
                        zwstrLand = "Nigeria"
                    Case "NORWEGEN - NORWAY"
                        zwstrLand = "Norwegen"
                    Case "ÖSTERREICH"
                        zwstrLand = "Österreich"
                    Case "PAKISTAN"
                        zwstrLand = "Pakistan"
                    Case "POLEN - POLAND"
                        zwstrLand = "Polen"
                    Case "PORTUGAL"
                        zwstrLand = "Portugal"
                    Case "RUMÄNIEN - ROMANIA"
                        zwstrLand = "Rumänien"
                    Case "RUSSLAND - RUSSIA"
                        zwstrLand = "Russland"
                    Case "SAMBIA - ZAMBIA"
                        zwstrLand = "Sambia"
                    Case "SAUDI-ARABIEN - SAUDI ARABIA"
                        zwstrLand = "Saudi-Arabien"
                    Case "SCHWEDEN - SWEDEN"
                        zwstrLand = "Schweden"
                    Case "SCHWEIZ - SWITZERLAND"
                        zwstrLand = "Schweiz"
                    Case "SERBIEN - SERBIA"
                        zwstrLand = "Serbien"
                    Case "SLOWAKEI - SLOVAKIA"
                        zwstrLand = ""
                    Case "SLOWENIEN - SLOVENIA"
                        zwstrLand = "Slowenien"
                    Case "SPANIEN - SPAIN"
                        zwstrLand = "Spanien"
                    Case "SÜDAFRIKA - SOUTH AFRICA"
                        zwstrLand = "Südafrika"
                    Case "SÜDKOREA - SOUTH KOREA"
                        zwstrLand = ""
                    Case "TSCHECHIEN - CZECH REPUBLIC"
                        zwstrLand = "Tschechien"
                    Case "TUNESIEN - TUNISIA"
                        zwstrLand = "Tunesien"
                    Case "TURKEI - TURKEY"
                        zwstrLand = "Türkei"
                    Case "UKRAINE"
                        zwstrLand = "Ukraine"
                    Case "UNGARN - HUNGARY"
                        zwstrLand = "Ungarn"
                    Case "URUGUAY"
                        zwstrLand = "Uruguay"
                    ' Only this long region text is looked up, so USA observers are assigned only
                    ' if tblRegionen holds exactly this name with type 2.
                    Case "USA"
                        zwstrLand = "Usa (Ohne Alaska, Hawaii, Puerto Rico)"
                    Case "WEISSRUSSLAND - BELARUS"
                        zwstrLand = "Weißrußland"
                    Case "ZAIRE"
                        zwstrLand = ""
                    Case "ZYPERN - CYPRUS"
                        zwstrLand = "Zypern"
                    ' From here many labels are written in mixed case and converted with ToUpper
                    ' at run time. Both sides use the current culture, so labels with umlauts such
                    ' as "Elfenbeinküste" match the upper-cased input "ELFENBEINKÜSTE".
                    Case "Algerien".ToUpper
                        zwstrLand = "Algerien"
                    Case "Algerien - Algerie".ToUpper
                        zwstrLand = "Algerien"
                    Case "BELGIEN -BELGIUM"
                        zwstrLand = "Belgien"
                    Case "Czech Republic".ToUpper
                        zwstrLand = "Tschechien"
                    Case "Elfenbeinküste".ToUpper
                        zwstrLand = "Elfenbeinküste"
                    Case "ELFENBEINKÜSTE - CÔTE D'IVOIRE"
                        zwstrLand = "Elfenbeinküste"
                    Case "GABUN - GABON".ToUpper
                        zwstrLand = "Gabun"
                    Case "GAMBIA"
                        zwstrLand = "Gambia"
                    Case "gambia - Gambia".ToUpper
                        zwstrLand = "Gambia"
                    Case "GREAT BRITAIN"
                        zwstrLand = "Großbritannien"
                    Case "GUINEA"
                        zwstrLand = "Guinea"
                    Case "GUINEA-BISSAU"
                        zwstrLand = "Guinea-Bissau"
                    Case "Guinea-Bissau - Guinea-Bissau".ToUpper
                        zwstrLand = "Guinea-Bissau"
                    Case "HONG KONG"
                        zwstrLand = ""
                    Case "IRLAND - IRELAND"
                        zwstrLand = "Irland"
                    Case "ITALIEN".ToUpper
                        zwstrLand = "Italien"
                    Case "KONGO - CONGO"
                        zwstrLand = "Kongo (Brazzaville)"
                    Case "KOREA"
                        zwstrLand = "Korea-Süd"
                    Case "KUBA - CUBA"
                        zwstrLand = "Kuba"
                    Case "Lesotho - Lesotho".ToUpper
                        zwstrLand = "Lesotho"
                    Case "Liberia - Liberia".ToUpper
                        zwstrLand = "Liberia"
                    Case "LUXEMBURG"
                        zwstrLand = "Luxemburg"
                    Case "Luxemburg - Luxembourg".ToUpper
                        zwstrLand = "Luxemburg"
                    Case "Mali".ToUpper
                        zwstrLand = "Mali"
                    Case "Mali - Mali".ToUpper
                        zwstrLand = "Mali"
                    Case "Marokko".ToUpper
                        zwstrLand = "Marokko"
                    Case "MAURETANIEN"
                        zwstrLand = "Mauretanien"
                    Case "MAURETANIEN - MAURETANIA"
                        zwstrLand = "Mauretanien"
                    Case "MauRETANIEN - MAURITANIA"
                        zwstrLand = "Mauretanien"
                    Case "NAMIBIA"
                        zwstrLand = "Namibia"
                    Case "Namibia - Namibia".ToUpper
                        zwstrLand = "Namibia"
                    Case "NIEDERLANDE"
                        zwstrLand = "Niederlande"
                    Case "NIEDERLANDE - NETHERLANDS"
                        zwstrLand = "Niederlande"
                    Case "NIEDERLANDE / NETHERLANDS"
                        zwstrLand = "Niederlande"
                    Case "NORDIRLAND - NORTHERN IRELAND"
                        zwstrLand = "Großbritannien"
                    Case "Polen".ToUpper
                        zwstrLand = "Polen"
                    Case "Russia".ToUpper
                        zwstrLand = "Russland"
                    Case "SAMBIA / ZAMBIA"
                        zwstrLand = "Sambia"
                    Case "Schweden".ToUpper
                        zwstrLand = "Schweden"
                    Case "Schweiz".ToUpper
                        zwstrLand = "Schweiz"
                    Case "Senegal".ToUpper
                        zwstrLand = "Senegal"
                    Case "Serbien - Republic of Serbia".ToUpper
                        zwstrLand = "Serbien"
                    Case "Sierra Leone".ToUpper
                        zwstrLand = "Sierra Leone"
                    Case "SIMBABWE - ZIMBABWE"
                        zwstrLand = "Simbabwe"
                    Case "Slovenia".ToUpper
                        zwstrLand = "Slowenien"
                    Case "SLOWAKEI - SLOVAKIA"
                        zwstrLand = ""
                    Case "Slowakische Republik - Slovak Republic".ToUpper
                        zwstrLand = "Slowakische Republik"
                    Case "Spanien".ToUpper
                        zwstrLand = "Spanien"
                    Case "Südafrika".ToUpper
                        zwstrLand = "Südafrika"
                    Case "Sudan".ToUpper
                        zwstrLand = "Sudan"
                    Case "Sudan - Sudan".ToUpper
                        zwstrLand = "Sudan"
                    Case "SÜDKOREA - SOUTH KOREA"
                        zwstrLand = "Südkorea"
                    Case "Sweden".ToUpper
                        zwstrLand = "Schweden"
                    Case "Syrien - Syria".ToUpper
                        zwstrLand = "Syrien"
                    Case "TANSANIA - TANZANIA"
                        zwstrLand = "Tansania"
                    Case "Tansania - Tanzanya".ToUpper
                        zwstrLand = "Tansania"
                    Case "Tschad - Chad".ToUpper
                        zwstrLand = "Tschad"
                    Case "TSCHECHIEN"
                        zwstrLand = "Tschechien"
                    Case "Tunesien - Tunesia".ToUpper
                        zwstrLand = "Tunesien"
                    Case "TÜRKEI - TURKEY"
                        zwstrLand = "Türkei"
                    Case "UK".ToUpper
                        zwstrLand = "Großbritannien"
                    Case "Ungarn - Hungaria".ToUpper
                        zwstrLand = "Ungarn"
                    Case "Venezuela".ToUpper
                        zwstrLand = "Venezuela"

                    ' A remark as long as this one fits within the 100-character cast, so it
                    ' reaches this label whole.
                    Case "VEREINIGTE ARABISCHE EMIRATE - UNITED ARAB EMIRATES"
                        zwstrLand = "Vereinigte Arabische Emirate"
                    Case "Vereinigte Staaten von Amerika".ToUpper
                        zwstrLand = "Usa (Ohne Alaska, Hawaii, Puerto Rico)"
                    ' Any spelling not listed ends here, and that remark's observers are left
                    ' unchanged.
                    Case Else
                        zwstrLand = ""
                End Select

                ' Only a known, non-empty country name leads to a region lookup and an update.
                If zwstrLand <> "" Then

                    ' The name is embedded in LIKE without wildcards, so the lookup matches the
                    ' whole Region text, not a part of it. Flag_Deleted=0 excludes deleted
                    ' regions, and ID_Regiontyp=2 limits the search to one region type. The SQLite
                    ' and Oracle branches send the same text, with UPPER on both sides so case
                    ' does not matter.
                    Select Case _App.Database.DBMS
                        Case Enums.eDBMS.SQLite
                            zwstrGUIDLand = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Region", "tblRegionen", "Flag_Deleted=0 AND UPPER(Region) LIKE UPPER('" & zwstrLand & "') AND ID_Regiontyp=2", 0, Nothing, True), "").ToString
                        Case Enums.eDBMS.Oracle
                            zwstrGUIDLand = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Region", "tblRegionen", "Flag_Deleted=0 AND UPPER(Region) LIKE UPPER('" & zwstrLand & "') AND ID_Regiontyp=2", 0, Nothing, True), "").ToString
                        Case Else
                            ' The other DBMS get the plain comparison without UPPER, so case
                            ' handling follows that database's own comparison rules.
                            zwstrGUIDLand = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Region", "tblRegionen", "Flag_Deleted=0 AND Region LIKE '" & zwstrLand & "' AND ID_Regiontyp = 2", 0, Nothing, True), "").ToString
                    End Select


                    ' An empty GUID, whether the name was not found or the value was missing,
                    ' skips the update for this remark.
                    If zwstrGUIDLand <> "" Then
                        Select Case _App.Database.DBMS
                            Case Enums.eDBMS.SQLite
                                ' The pattern has % on both sides, so every remark that contains
                                ' the code is updated, including those still carrying the "Land:"
                                ' prefix that was stripped above. A shorter code also matches
                                ' longer remarks that contain it; for example, "NIEDERLANDE" also
                                ' hits rows with "NIEDERLANDE - NETHERLANDS", both leading to the
                                ' same region. Apostrophes in the code are doubled, so
                                ' "ELFENBEINKÜSTE - CÔTE D'IVOIRE" stays a valid literal.
                                _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblBeobachter SET GUID_Region = '" & zwstrGUIDLand & "' WHERE UPPER(Bemerkung) LIKE UPPER('%" & zwstrCodeLand.Replace("'", "''") & "%')", 0, Nothing, True)
                            Case Enums.eDBMS.Oracle
                                _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblBeobachter SET GUID_Region = '" & zwstrGUIDLand & "' WHERE UPPER(Bemerkung) LIKE UPPER('%" & zwstrCodeLand.Replace("'", "''") & "%')", 0, Nothing, True)
                            Case Else
                                ' Same containment match without UPPER; whether "polen - poland"
                                ' matches "Polen - Poland" depends on the database's collation.
                                _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblBeobachter SET GUID_Region = '" & zwstrGUIDLand & "' WHERE Bemerkung LIKE '%" & zwstrCodeLand.Replace("'", "''") & "%'", 0, Nothing, True)
                        End Select

                    End If

                End If
            Next
        End If

        ' Shown every time, whether or not any remark was mapped or any row changed.
        ZeigeMeldung("Fertig", "Die Regionen der Beobachter wurden zugeordnet.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)

    End Sub

End Class
