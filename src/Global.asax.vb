Imports System.Data

Imports GHDiamond.Web.UsersOnline
Imports UsersOnline.DAL


Public Class Global_asax
    Inherits HttpApplication


    ''' <summary>
    ''' Hands the Manager the site's user class and its credential check.
    ''' </summary>
    Private Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Manager.NewInstance = AddressOf UserInfo.NewInstance
        Manager.CheckLogin = AddressOf CheckLogin
    End Sub


    ''' <summary>
    ''' The ID of the user whose stored hash is the hash of this password, else 0.
    ''' </summary>
    Private Shared Function CheckLogin(ByVal Username As String, ByVal Password As String) As Integer
        Using adapter As New UsersAdapter()
            Using dr As IDataReader = adapter.Select(Username)
                If (dr Is Nothing) Then Return 0

                Dim ID_User As Integer = CInt(dr("ID_User"))
                Dim stored = TryCast(dr("Password"), Byte())

                If (stored Is Nothing) Then Return 0
                If (Not stored.SequenceEqual(PasswordHelper.ComputeHash(ID_User, CStr(dr("Username")), Password))) Then Return 0

                Return ID_User
            End Using
        End Using
    End Function

End Class
