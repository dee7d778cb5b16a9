' Supplies SQL connections for the data layer. The "CSMain" connection string is read from web
' configuration once and cached in a module field, and each call wraps it in a new SqlConnection.
Imports System.Data.SqlClient
Imports System.Web.Configuration


Namespace DAL

    Module General

        Private m_ConnectionString As String


        Public Function CreateConnection() As SqlConnection

            If (m_ConnectionString Is Nothing) Then

                Dim connectionString As String = WebConfigurationManager.ConnectionStrings("CSMain").ConnectionString

                ' An empty setting is not cached, so the next call reads the configuration again.
                If (String.IsNullOrEmpty(connectionString)) Then
                    Return Nothing
                End If

                m_ConnectionString = connectionString
            End If

            Return New SqlConnection(m_ConnectionString)
        End Function

        Public Sub OnException(ByVal ex As Exception)

        End Sub


    End Module

End Namespace
