' Adds and removes links between users and roles through stored procedures, and reads a user's
' role names with a join query. Each instance gets its own connection from
' General.CreateConnection and passes it to the base class, so the base class's ConnectionOpen can
' open it before a command runs. The methods return False or an empty array instead of throwing,
' and they pass any exception to OnException.
Imports System.Data
Imports System.Data.SqlClient

Imports GHDiamond.Data


Namespace DAL

    Public Class RolesAdapter
        Inherits TypedDataAdapter

#Region "SQL"

        Private Const SQL_SP_INSERT As String = "Roles_INSERT"
        Private Const SQL_SP_DELETE As String = "Roles_DELETE"


        Private Const SQL_SELECT_ROLENAMES As String = "SELECT Roles.RoleName FROM Users_Roles INNER JOIN Roles ON Users_Roles.ID_Role = Roles.ID_Role WHERE (Users_Roles.ID_User = @ID_User);"

#End Region


        ''' <summary>
        ''' The field initializer runs before the constructor body, so this value is already set
        ''' when the constructor copies it into the base class.
        ''' </summary>
        Private m_Connection As SqlConnection = General.CreateConnection()


        Public Sub New()
            MyBase.m_Connection = m_Connection
        End Sub


#Region "Insert"

        Public Function Insert(ByVal ID_User As Integer, ByVal ID_Role As Integer) As Boolean
            Try
                ' A non-positive ID is rejected before the database is touched. For example,
                ' Insert(0, 3) returns False without running any command.
                If (ID_User <= 0 OrElse ID_Role <= 0) Then Return False

                Using cmd As New SqlCommand(SQL_SP_INSERT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure

                    With cmd.Parameters
                        .Add("@ID_User", SqlDbType.Int).Value = ID_User
                        .Add("@ID_Role", SqlDbType.Int).Value = ID_Role
                    End With

                    ConnectionOpen()

                    ' The result is True only when the procedure reports at least one affected
                    ' row. If the procedure changes nothing, or reports -1 under SET NOCOUNT ON,
                    ' the result is False.
                    Return (cmd.ExecuteNonQuery() > 0)
                End Using

            Catch ex As Exception
                OnException(ex)

            End Try

            ' This line is reached only after an exception, because every other path returns
            ' earlier.
            Return False
        End Function


#End Region

#Region "Delete"

        Public Function Delete(ByVal ID_User As Integer, ByVal ID_Role As Integer) As Boolean
            Try
                If (ID_User <= 0 OrElse ID_Role <= 0) Then Return False

                Using cmd As New SqlCommand(SQL_SP_DELETE, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure

                    With cmd.Parameters
                        .Add("@ID_User", SqlDbType.Int).Value = ID_User
                        .Add("@ID_Role", SqlDbType.Int).Value = ID_Role
                    End With

                    ConnectionOpen()

                    Return (cmd.ExecuteNonQuery() > 0)
                End Using

            Catch ex As Exception
                OnException(ex)

            End Try

            Return False
        End Function


#End Region

#Region "Select"

        Public Function SelectRoleNames(ByVal ID_User As Integer) As String()
            ' An ID of zero or less is treated as a guest, which gets the single role "Guest"
            ' without a query.
            If (ID_User <= 0) Then
                Return New String() {"Guest"}
            End If

            Try
                Dim roles As New List(Of String)

                Using cmd As New SqlCommand(SQL_SELECT_ROLENAMES, m_Connection)
                    cmd.CommandType = CommandType.Text

                    With cmd.Parameters
                        .Add("@ID_User", SqlDbType.Int).Value = ID_User
                    End With

                    ConnectionOpen()

                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If (dr Is Nothing) Then Return New String() {}

                        ' Create a SqlDataReader loop
                        '
                        Do While dr.Read()
                            ' TryCast gives Nothing for a DBNull value, so NULL role names are
                            ' skipped along with empty ones.
                            Dim roleName = TryCast(dr(0), String)

                            If Not String.IsNullOrEmpty(roleName) Then
                                roles.Add(roleName)
                            End If
                        Loop
                    End Using

                End Using

                ' If no row produced a name, control falls through to the same empty array that
                ' the error path returns.
                If (roles.Count > 0) Then Return roles.ToArray()

            Catch ex As Exception
                OnException(ex)

            End Try

            Return New String() {}
        End Function

#End Region


    End Class

End Namespace
