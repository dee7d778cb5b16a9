' Creates users and looks them up through stored procedures. Insert runs Users_INSERT and takes
' the new ID from its scalar result. It then stores a password hash built from that ID, the
' username and the password, and both steps run in one transaction on the instance's connection.
' Both Select overloads go through one private method, which receives either the ID or the
' username, with the other argument set to -1 or Nothing. That method returns a reader already
' placed on the single row.
Imports System.Data
Imports System.Data.SqlClient

Imports GHDiamond.Data
Imports GHDiamond.Web.UsersOnline


Namespace DAL

    Public Class UsersAdapter
        Inherits TypedDataAdapter


#Region "SQL"

        Private Const SQL_SP_INSERT As String = "Users_INSERT"
        Private Const SQL_SP_SELECT As String = "Users_SELECT"

        Private Const SQL_SP_PASSUPDATE As String = "Users_Password_UPDATE"

#End Region

        Private m_Connection As SqlConnection = General.CreateConnection()


        Public Sub New()
            MyBase.m_Connection = m_Connection
        End Sub


#Region "Insert"

        Public Function Insert(ByVal Username As String, ByVal Password As String, ByVal EMail As String) As Integer
            Try
                If (String.IsNullOrEmpty(Username) OrElse String.IsNullOrEmpty(Password)) Then Return 0

                Dim ID_User As Integer = 0

                Using cmd As New SqlCommand(SQL_SP_INSERT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure

                    With cmd.Parameters
                        .Add("@Username", SqlDbType.NVarChar).Value = Username
                        .Add("@EMail", SqlDbType.VarChar).Value = EMail.ToParameterValue()
                    End With

                    ConnectionOpen()
                    ' Both procedures run in one transaction; until Commit, closing the
                    ' connection rolls the user row back.
                    cmd.Transaction = m_Connection.BeginTransaction()

                    ' User ID ist der Rückgabewert
                    '
                    ID_User = CInt(cmd.ExecuteScalar())
                    ' A DBNull result has already failed in CInt and gone to the catch. A zero or
                    ' negative ID also returns 0, without Commit being called.
                    If (ID_User <= 0) Then Return 0

                    ' Passwort als Hash abspeichern
                    '
                    cmd.CommandText = SQL_SP_PASSUPDATE

                    With cmd.Parameters
                        ' The parameters are cleared so that @Username and @EMail from the insert
                        ' are not sent to the password procedure. The command type and the open
                        ' transaction stay as they are.
                        .Clear()

                        .Add("@ID_User", SqlDbType.Int).Value = ID_User
                        .Add("@OldPassword", SqlDbType.VarBinary).Value = DBNull.Value
                        ' The hash depends on the new ID, so it can only be written after the
                        ' insert returns. @OldPassword is DBNull because the new user has no
                        ' earlier password.
                        .Add("@NewPassword", SqlDbType.VarBinary).Value = PasswordHelper.ComputeHash(ID_User, Username, Password)
                    End With

                    cmd.ExecuteNonQuery()
                    ' Commit runs only after both statements succeed. An exception in
                    ' ExecuteNonQuery skips it and goes to the catch.
                    cmd.Transaction.Commit()

                End Using

                Return ID_User

            Catch ex As Exception
                OnException(ex)

            End Try

            ' 0 is the failure value on every path, so callers should test for a result greater
            ' than 0.
            Return 0
        End Function

#End Region

#Region "Select"

        Public Function [Select](ByVal ID_User As Integer) As IDataReader
            ' Passing Nothing as the username makes the ID the lookup key.
            Return [Select](ID_User, Nothing)
        End Function

        Public Function [Select](ByVal Username As String) As IDataReader
            ' Passing -1 as the ID makes the username the lookup key.
            Return [Select](-1, Username)
        End Function

        Private Function [Select](ByVal ID_User As Integer, ByVal Username As String) As IDataReader
            Try
                ' For example, Select(0) and Select(-1, "") both return Nothing without a query.
                If (ID_User <= 0 AndAlso String.IsNullOrEmpty(Username)) Then Return Nothing

                Using cmd As New SqlCommand(SQL_SP_SELECT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure

                    With cmd.Parameters
                        .Add("@ID_User", SqlDbType.Int).Value = ID_User
                        .Add("@Username", SqlDbType.NVarChar).Value = Username.ToParameterValue()
                    End With

                    ConnectionOpen()

                    Dim dr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)

                    If (dr Is Nothing) Then Return Nothing

                    ' The open reader, placed on its row, is returned, and the caller reads
                    ' columns from it directly. The caller takes ownership of the reader and must
                    ' dispose it.
                    If (dr.HasRows AndAlso dr.Read()) Then
                        Return dr
                    End If

                    ' When there is no row, the reader is disposed here and the method returns
                    ' Nothing.
                    dr.Dispose()
                End Using

            Catch ex As Exception
                OnException(ex)

            End Try

            Return Nothing
        End Function

#End Region


    End Class

End Namespace
