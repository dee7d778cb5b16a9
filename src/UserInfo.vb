Imports UsersOnline.DAL

Imports GHDiamond.Web.UsersOnline


Public Class UserInfo
    Inherits GHDiamond.Web.UsersOnline.User


    ''' <summary>
    ''' Nothing for guests. For members it is sorted, because IsInRole uses a binary search.
    ''' </summary>
    Private ReadOnly m_Roles As String()


    Protected Sub New(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Int64, ByVal UserFlags As UserFlags)
        MyBase.New(ID_User, Username, OnlinePassword, UserFlags)

        ' Get all roles
        '
        If (Me.ID_User <= 0) Then
            ' Guests have no roles
            '
        Else
            Using adapter As New RolesAdapter
                m_Roles = adapter.SelectRoleNames(ID_User)
            End Using

            ' BinarySearch in IsInRole needs this sort order and uses the same comparer,
            ' which ignores case.
            Array.Sort(m_Roles, StringComparer.OrdinalIgnoreCase)
        End If

    End Sub


    Public Overrides Function IsInRole(ByVal role As String) As Boolean
        If (String.IsNullOrEmpty(role)) Then Return False

        ' The argument is lowercased for "user" and "guest"; stored names are compared
        ' without regard to case.
        role = role.ToLower()

        ' "user" and "guest" are answered from the ID alone, without the stored roles.
        If (ID_User > 0 AndAlso role = "user") OrElse (ID_User <= 0 AndAlso role = "guest") Then
            Return True
        End If

        If (m_Roles Is Nothing) Then Return False

        Return (Array.BinarySearch(m_Roles, role, StringComparer.OrdinalIgnoreCase) >= 0)
    End Function


    Public Overloads Shared Function NewInstance(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Int64, ByVal UserFlags As UserFlags) As IUser
        Return New UserInfo(ID_User, Username, OnlinePassword, UserFlags)
    End Function


    Public Overloads Shared ReadOnly Property Current() As UserInfo
        Get
            ' Nothing when the current user was not created as a UserInfo.
            Return TryCast(IUser.Current(), UserInfo)
        End Get
    End Property

End Class
