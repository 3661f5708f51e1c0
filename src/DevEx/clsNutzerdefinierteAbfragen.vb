Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports NORNERIO.Standard.Components.clsGlobalFunctions

Namespace DevEx

	''' <summary>
	''' Eine nutzerdefinierte, in der Datenbank gespeicherte Abfrage: Verwaltungsdaten
	''' (GUID, Titel, Beschreibung) und die XML-Definition. Spiegelbild einer Zeile der
	''' Tabelle tblUserQuerys.
	''' </summary>
	Public Class clsGespeicherteAbfrage

		Public Property GUID_Query As String = ""
		Public Property GUID_User As String = ""
		Public Property Titel As String = ""
		Public Property Beschreibung As String = ""
		Public Property Definition As String = ""
		Public Property Freigegeben As Boolean = False
		Public Property IstEigene As Boolean = False
		Public Property Geaendert As Date = Nothing

		''' <summary>
		''' Gruppe, unter der die Abfrage im Werkzeugbereich aufgeführt wird.
		''' </summary>
		Public ReadOnly Property Gruppe As String
			Get
				' Only ownership decides the group, so a query the user owns and has shared still
				' appears under "Meine Abfragen".
				Return If(IstEigene, "Meine Abfragen", "Für alle freigegeben")
			End Get
		End Property

	End Class

	''' <summary>
	''' Lädt und speichert nutzerdefinierte Abfragen in der Datenbank.
	''' </summary>
	Friend Class clsAbfrageSpeicher

		Friend Const cTabelle As String = "tblUserQuerys"

		Private ReadOnly _App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication

		Public Sub New(ByVal App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication)

			_App = App
		End Sub

		''' <summary>
		''' Ist die Tabelle verfügbar?
		''' </summary>
		Public ReadOnly Property IstVerfuegbar As Boolean
			Get

				' Without a connection the table counts as unavailable, so Liste returns an empty
				' list, Laden returns Nothing and Speichern returns False.
				If _App.Database.OLEDBConnection Is Nothing Then Return False
				Return _App.NetObjects.Access.ExistTable(_App.Database.OLEDBConnection, cTabelle, _App.Database.OLEDBTransaction, False)
			End Get
		End Property

		''' <summary>
		''' Ist der Nutzer Datenbankadministrator?
		''' </summary>
		Public ReadOnly Property IstDatenbankadmin As Boolean
			Get
				Return _App.User.UserGroup = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eUserGroup.DatabaseAdmin
			End Get
		End Property

		''' <summary>
		''' Kann der aktuelle Nutzer die Abfrage ändern? Eigene Abfragen immer, freigegebene
		''' nur als Datenbankadministrator.
		''' </summary>
		Public Function KannAendern(ByVal Abfrage As clsGespeicherteAbfrage) As Boolean

			If Abfrage Is Nothing Then Return False
			' Sharing grants write access only to database administrators; any other user can
			' change only queries they own.
			Return Abfrage.IstEigene OrElse (IstDatenbankadmin AndAlso Abfrage.Freigegeben)
		End Function

		''' <summary>
		''' Alle für den Nutzer sichtbaren Abfragen.
		''' </summary>
		Public Function Liste() As List(Of clsGespeicherteAbfrage)
			Dim Ergebnis As New List(Of clsGespeicherteAbfrage)
			' The result is never Nothing; a missing table gives an empty list.
			If Not IstVerfuegbar Then Return Ergebnis

			' QueryDefinition is not selected here, so entries from Liste always have an empty
			' Definition; use Laden to get it.
			Dim DS As DataSet = _App.NetObjects.Access.GetDataSet(_App.Database.OLEDBConnection,
				"SELECT GUID_Query, GUID_User, QueryName, Description, Flag_Shared, Date_Changed FROM " &
				"tblUserQuerys WHERE " & Sichtbar() & " ORDER BY QueryName",
				_App.Database.CommandTimeOut, False, _App.Database.OLEDBTransaction, True, 0)
			If DS Is Nothing OrElse DS.Tables.Count = 0 Then Return Ergebnis

			For Each Zeile As DataRow In DS.Tables(0).Rows
				Ergebnis.Add(AusZeile(Zeile, False))
			Next

			Return Ergebnis
		End Function

		''' <summary>
		''' Eine Abfrage einschließlich ihrer Definition laden; Nothing, wenn sie nicht existiert
		''' oder für den Nutzer nicht sichtbar ist.
		''' </summary>
		Public Function Laden(ByVal GUID_Query As String) As clsGespeicherteAbfrage
			' The visibility filter applies here too, so another user's unshared query returns
			' Nothing even when the row exists.
			If GUID_Empty(GUID_Query) OrElse Not IstVerfuegbar Then Return Nothing

			Dim DS As DataSet = _App.NetObjects.Access.GetDataSet(_App.Database.OLEDBConnection,
				"SELECT GUID_Query, GUID_User, QueryName, Description, QueryDefinition, Flag_Shared, " &
				"Date_Changed FROM tblUserQuerys WHERE GUID_Query=" & GuidSql(GUID_Query) &
				" AND " & Sichtbar(),
				_App.Database.CommandTimeOut, False, _App.Database.OLEDBTransaction, True, 0)
			If DS Is Nothing OrElse DS.Tables.Count = 0 OrElse DS.Tables(0).Rows.Count = 0 Then Return Nothing

			Return AusZeile(DS.Tables(0).Rows(0), True)
		End Function


		''' <summary>
		''' Eigene Abfrage unseres Nutzers mit gegebenem Titel (Nothing, wenn keine vorhanden).
		''' Groß- und Kleinschreibung sowie umgebende Leerzeichen werden nicht unterschieden.
		''' </summary>
		Public Function EigeneMitTitel(ByVal Titel As String) As clsGespeicherteAbfrage

			' Titel must not be Nothing, because Trim is called on it. Each call reloads the whole
			' list from the database.
			Return Liste.FirstOrDefault(Function(z) z.IstEigene AndAlso
				String.Equals(z.Titel.Trim, Titel.Trim, StringComparison.CurrentCultureIgnoreCase))
		End Function

		''' <summary>
		''' Zeile aus der Datenbank in das Objekt übertragen. MitDefinition legt fest, ob die
		''' Definition mit übertragen werden soll.
		''' </summary>
		Private Function AusZeile(ByVal Zeile As DataRow, ByVal MitDefinition As Boolean) As clsGespeicherteAbfrage

			Dim Ergebnis As New clsGespeicherteAbfrage With {
				.GUID_Query = FormatGUID_Std(NZ(Zeile("GUID_Query"), "").ToString),
				.GUID_User = FormatGUID_Std(NZ(Zeile("GUID_User"), "").ToString),
				.Titel = NZ(Zeile("QueryName"), "").ToString.Trim,
				.Beschreibung = NZ(Zeile("Description"), "").ToString.Trim,
				.Freigegeben = AlsBoolean(Zeile("Flag_Shared"))
			}
			With Ergebnis
				' Ownership is computed against the current user on every load and is not read
				' from a column.
				.IstEigene = GUID_Equal(.GUID_User, _App.User.GUID_User)
				If MitDefinition Then .Definition = NZ(Zeile("QueryDefinition"), "").ToString
				' If Date_Changed is null or not a date, Geaendert keeps its default value.
				If IsDate(Zeile("Date_Changed")) Then .Geaendert = CDate(Zeile("Date_Changed"))
			End With

			Return Ergebnis
		End Function

		''' <summary>
		''' Abfrage anlegen (GUID_Query leer) oder bestehende aktualisieren. Als Datenbankadmin
		''' darf Freigegeben frei gesetzt werden, für andere übernimmt die Prozedur bei bestehenden
		''' Abfragen den Wert aus der Datenbank. MitDefinition legt fest, ob die Definition
		''' geschrieben wird.
		''' </summary>
		Public Function Speichern(ByVal Abfrage As clsGespeicherteAbfrage, Optional ByVal MitDefinition As Boolean = True) As Boolean
			If Abfrage Is Nothing OrElse Not IstVerfuegbar Then Return False

			Dim DBMS As NORNERIO.Standard.BaseClasses.Enums.eDBMS = _App.Database.DBMS
			Dim OLEDBConnection As Object = _App.Database.OLEDBConnection

			Dim IstOleDB As Boolean = (DBMS = NORNERIO.Standard.BaseClasses.Enums.eDBMS.OLEDB)

			' If the GUID is set but the row is missing or not visible, c is Nothing and an INSERT
			' follows that keeps the given GUID.
			Dim c As clsGespeicherteAbfrage = If(GUID_Empty(Abfrage.GUID_Query), Nothing, Laden(Abfrage.GUID_Query))
			Dim sbSQL As New Text.StringBuilder

			If c Is Nothing Then
				'Neue Abfrage
				If GUID_Empty(Abfrage.GUID_Query) Then Abfrage.GUID_Query = Guid.NewGuid.ToString
				Abfrage.GUID_User = _App.User.GUID_User
				Abfrage.IstEigene = True
				' Only database administrators can create a query that is already shared.
				If Not IstDatenbankadmin Then Abfrage.Freigegeben = False

				sbSQL.Append("INSERT INTO tblUserQuerys (GUID_Query,GUID_User,QueryName,Description,QueryDefinition," &
							 "Flag_Shared,Date_Create,Date_Changed) VALUES (")
				sbSQL.Append(GuidSql(Abfrage.GUID_Query) & "," & GuidSql(Abfrage.GUID_User) & "," & TextSql(Abfrage.Titel) & ",")
				' On OLEDB both long text columns start as NULL and are written after the INSERT
				' through UpdateTableCLOBItem.
				sbSQL.Append(If(IstOleDB, "NULL", TextSql(Abfrage.Beschreibung)) & "," & If(IstOleDB, "NULL", TextSql(Abfrage.Definition)) & ",")
				sbSQL.Append(CStr(FormatBoolean(Abfrage.Freigegeben, OLEDBConnection)) & "," &
							 FormatDate(Now, OLEDBConnection, True) & "," &
							 FormatDate(Now, OLEDBConnection, True) & ")")
			Else
				'Bestehende Abfrage ändern
				If Not KannAendern(c) Then Return False
				' The caller's value is overwritten, so the object passed in shows the sharing
				' state that is actually stored.
				If Not IstDatenbankadmin Then Abfrage.Freigegeben = c.Freigegeben

				sbSQL.Append("UPDATE tblUserQuerys SET QueryName=" & TextSql(Abfrage.Titel))
				If Not IstOleDB Then sbSQL.Append(",Description=" & TextSql(Abfrage.Beschreibung))
				' With MitDefinition False, the stored definition stays unchanged, for example
				' when only renaming.
				If MitDefinition AndAlso Not IstOleDB Then sbSQL.Append(",QueryDefinition=" & TextSql(Abfrage.Definition))
				sbSQL.Append(",Flag_Shared=" & CStr(FormatBoolean(Abfrage.Freigegeben, OLEDBConnection)) &
						",Date_Changed=" & FormatDate(Now, OLEDBConnection, True))
				sbSQL.Append(" WHERE GUID_Query=" & GuidSql(Abfrage.GUID_Query))
			End If

			' Zero affected rows counts as failure, and the long text columns are then not
			' written.
			If _App.NetObjects.Access.Execute(OLEDBConnection, sbSQL.ToString, _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, True) <= 0 Then Return False

			If IstOleDB Then
				Dim Where As String = "GUID_Query=" & GuidSql(Abfrage.GUID_Query)
				_App.NetObjects.Access.UpdateTableCLOBItem(OLEDBConnection, cTabelle, "Description",
					Abfrage.Beschreibung.Trim, Where, _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, "")
				' A new row always gets its definition, even when MitDefinition is False.
				If MitDefinition OrElse c Is Nothing Then
					_App.NetObjects.Access.UpdateTableCLOBItem(OLEDBConnection, cTabelle, "QueryDefinition",
						Abfrage.Definition, Where, _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, "")
				End If

			End If
			Return True

		End Function

		''' <summary>
		''' Abfrage löschen.
		''' </summary>
		Public Function Loeschen(ByVal GUID_Query As String) As Boolean
			' Laden returns Nothing for an empty or invisible GUID, and KannAendern then refuses,
			' so only visible, changeable queries are deleted.
			Dim c As clsGespeicherteAbfrage = Laden(GUID_Query)
			If Not KannAendern(c) Then Return False

			Dim sbSQL As String = "DELETE FROM tblUserQuerys WHERE GUID_Query=" & GuidSql(GUID_Query)
			Return _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, sbSQL,
				_App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, True) > 0
		End Function

		''' <summary>
		''' Freigabe einer Abfrage setzen; nur als Datenbankadmin erlaubt.
		''' </summary>
		Public Function SetzeFreigabe(ByVal GUID_Query As String, ByVal Freigegeben As Boolean) As Boolean

			' Because Laden filters by visibility, an administrator can only toggle queries they
			' own or that are already shared.
			If Not IstDatenbankadmin Then Return False
			Dim c As clsGespeicherteAbfrage = Laden(GUID_Query)
			If c Is Nothing Then Return False

			Dim OLEDBConnection As Object = _App.Database.OLEDBConnection
			Dim sbSQL As String = "UPDATE tblUserQuerys SET Flag_Shared=" & CStr(FormatBoolean(Freigegeben, OLEDBConnection)) &
				",Date_Changed=" & FormatDate(Now, OLEDBConnection, True) &
				" WHERE GUID_Query=" & GuidSql(GUID_Query)
			Return _App.NetObjects.Access.Execute(OLEDBConnection, sbSQL, _App.Database.CommandTimeOut,
				_App.Database.OLEDBTransaction, True) > 0
		End Function

		''' <summary>
		''' WHERE-Bedingung für die sichtbaren Abfragen.
		''' </summary>
		Private Function Sichtbar() As String

			' Comparing with 0 matches any nonzero numeric flag as shared.
			Return "(GUID_User=" & GuidSql(_App.User.GUID_User) & " OR Flag_Shared<>0)"
		End Function

		''' <summary>
		''' SQL-Wert einer GUID mit datenbankspezifischer Begrenzung.
		''' </summary>
		Private Function GuidSql(ByVal Wert As String) As String

			Return FormatGUID(Wert, _App.Database.DBMS, ",", True)
		End Function

		''' <summary>
		''' Text als SQL-Literal mit Schutz der einfachen Anführungszeichen.
		''' </summary>
		Private Function TextSql(ByVal Wert As String) As String

			' Null characters are removed and the text is trimmed; empty or blank input becomes
			' the NULL literal, not an empty string.
			Dim w As String = If(Wert, "").Replace(Chr(0), "").Trim
			If w = "" Then Return "NULL"

			Select Case _App.Database.DBMS
				Case NORNERIO.Standard.BaseClasses.Enums.eDBMS.SQLServer,
					NORNERIO.Standard.BaseClasses.Enums.eDBMS.OLEDB
					' The N prefix marks a Unicode literal; doubling single quotes turns O'Neil
					' into N'O''Neil'.
					Return "N'" & w.Replace("'", "''") & "'"
				Case Else
					Return "'" & w.Replace("'", "''") & "'"
			End Select

		End Function

		''' <summary>
		''' Boolean aus Datenbankwert; wandelt auch numerische Flags über Decimal um.
		''' </summary>
		Private Shared Function AlsBoolean(ByVal Wert As Object) As Boolean

			If Wert Is Nothing OrElse Wert Is DBNull.Value Then Return False
			If TypeOf (Wert) Is Boolean Then Return CBool(Wert)

			Dim d As Decimal
			' Parsing uses the current culture: "1" and "-1" give True and "0" gives False, while
			' text such as "True" fails to parse and gives False.
			If Decimal.TryParse(Wert.ToString, d) Then Return d <> 0
			Return False
		End Function

	End Class

End Namespace
