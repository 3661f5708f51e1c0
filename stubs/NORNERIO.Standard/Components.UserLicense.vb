' Stand-in for the maker's general library: NORNERIO.Standard.Components.clsUserLicense (asks the licence/sign-in server).

Namespace NORNERIO.Standard.Components

    ''' <summary>
    ''' Checks a user account at the licence/sign-in server. That service can't be had here, so the
    ''' check always refuses: no setting, address or answer grants a licence.
    ''' </summary>
    Public Class clsUserLicense

        Public Enum eLicenseStatus
            Unknown = 0
            Valid = 1
            Invalid = 2
            Expired = 3
            NoConnection = 4
        End Enum

        Public Structure udtLicenseData
            Public Status As eLicenseStatus
            Public Message As String
        End Structure

        ''' <summary>False when the check must not ask the user for sign-in data.</summary>
        Public Property IsQueryLogin As Boolean = True
        Public Property Username As String = ""
        Public Property AccessToken As String = ""
        Public Property RefreshToken As String = ""

        Public Function HasLicense(User As String, Password As String) As udtLicenseData
            Return New udtLicenseData With {.Status = eLicenseStatus.NoConnection, .Message = "Der Lizenzserver ist nicht erreichbar."}
        End Function

    End Class

End Namespace
