Imports System.Data
Imports System.Data.SqlClient


Namespace GHDiamond.Data

    ''' <summary>
    ''' Base of the typed data adapters: holds the connection that a derived adapter sets and
    ''' closes it on Dispose.
    ''' </summary>
    Public MustInherit Class TypedDataAdapter
        Implements IDisposable

        Protected m_Connection As SqlConnection


        Protected Sub ConnectionOpen()
            If (m_Connection.State <> ConnectionState.Open) Then
                m_Connection.Open()
            End If
        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose
            If (m_Connection IsNot Nothing) Then
                m_Connection.Dispose()
            End If
        End Sub

    End Class

End Namespace
