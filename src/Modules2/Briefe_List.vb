' Letters module: lists tblBriefe as a list, grouped by recipient, or only letters with e-mail.
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls.DevEx

    Public Class Briefe_List
        Inherits ctlModulListe

        Public Enum eBriefeDisplayMode
            Gruppe
            Liste
            Mail
        End Enum

        Public Event RefreshStatusBar()

        Private _DisplayMode As eBriefeDisplayMode = eBriefeDisplayMode.Liste

        ''' <summary>Key under which the view is remembered (kept for the caller).</summary>
        Public Property RegistryType As String = ""
        Public Property MaxItems As Integer
        Public Property WhereClause As String = ""

        Private _FilterGedruckt As Boolean?

        ''' <summary>Nothing = all letters, True = printed ones, False = not printed ones.</summary>
        Public Property FilterGedruckt As Boolean?
            Get
                Return _FilterGedruckt
            End Get
            Set(value As Boolean?)
                _FilterGedruckt = value
                RefreshData(True)
            End Set
        End Property

        Public Property DisplayMode As eBriefeDisplayMode
            Get
                Return _DisplayMode
            End Get
            Set(value As eBriefeDisplayMode)
                If _DisplayMode = value Then Return
                _DisplayMode = value
                RefreshData(True)
            End Set
        End Property

        Public Sub RefreshData(IsForce As Boolean)
            Dim Bedingung As String = If(If(WhereClause, "").Trim = "", "1 = 1", WhereClause)
            If _FilterGedruckt.HasValue Then Bedingung &= If(_FilterGedruckt.Value, " AND Flag_Gedruckt <> 0", " AND Flag_Gedruckt = 0")
            Dim Sql As String
            Select Case _DisplayMode
                Case eBriefeDisplayMode.Gruppe
                    Sql = "SELECT Empfaenger, COUNT(*) AS Anzahl FROM tblBriefe WHERE " & Bedingung & " GROUP BY Empfaenger ORDER BY Empfaenger"
                Case eBriefeDisplayMode.Mail
                    Sql = "SELECT GUID_Brief, Datum, Empfaenger, EMail, Betreff, Flag_Gedruckt FROM tblBriefe WHERE " & Bedingung &
                          " AND EMail IS NOT NULL AND EMail <> @p0 ORDER BY Datum DESC"
                Case Else
                    Sql = "SELECT GUID_Brief, Datum, Empfaenger, EMail, Betreff, Flag_Gedruckt FROM tblBriefe WHERE " & Bedingung & " ORDER BY Datum DESC"
            End Select
            Zeige(clsModulDaten.Tabelle(_App, MaxItems, Sql, If(_DisplayMode = eBriefeDisplayMode.Mail, New Object() {""}, New Object() {})))
            RaiseEvent RefreshStatusBar()
        End Sub

        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent RefreshStatusBar()
        End Sub
    End Class

End Namespace
