Imports System.Security.Cryptography
Imports System.Text


Namespace GHDiamond.Web.UsersOnline

    Public NotInheritable Class PasswordHelper

        ''' <summary>
        ''' SHA-256 of the user's ID, name and password, so that two users with one password
        ''' store different hashes.
        ''' </summary>
        Public Shared Function ComputeHash(ByVal ID_User As Integer, ByVal Username As String, ByVal Password As String) As Byte()
            Using sha As SHA256 = SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(String.Format("{0}:{1}:{2}", ID_User, Username, Password)))
            End Using
        End Function

    End Class

End Namespace
