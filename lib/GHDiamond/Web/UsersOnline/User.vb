Namespace GHDiamond.Web.UsersOnline

    Public Class User
        Inherits IUser


        Protected Sub New(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Int64, ByVal UserFlags As UserFlags)
            MyBase.New(ID_User, Username, OnlinePassword, UserFlags)
        End Sub


        ''' <summary>
        ''' A plain user knows no roles; a site's user class answers from its own.
        ''' </summary>
        Public Overridable Function IsInRole(ByVal role As String) As Boolean
            Return False
        End Function


        Public Shared Function NewInstance(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Int64, ByVal UserFlags As UserFlags) As IUser
            Return New User(ID_User, Username, OnlinePassword, UserFlags)
        End Function

    End Class

End Namespace
