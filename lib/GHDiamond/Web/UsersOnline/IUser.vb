Imports System.Web


Namespace GHDiamond.Web.UsersOnline

    <Flags()>
    Public Enum UserFlags
        None = 0
        ''' <summary>The login is kept in a persistent cookie.</summary>
        Persistent = 1
    End Enum


    ''' <summary>
    ''' A visitor of the site: one entry a browser in the users collection.
    ''' </summary>
    Public MustInherit Class IUser

        Private ReadOnly m_ID_User As Integer
        Private ReadOnly m_Username As String

        Friend ReadOnly m_OnlinePassword As Int64
        Friend ReadOnly m_UserFlags As UserFlags

        Friend m_IPAddress As String
        Friend m_RequestCount As Integer
        Friend m_LastSeen As DateTime


        Protected Sub New(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Int64, ByVal UserFlags As UserFlags)
            m_ID_User = ID_User
            m_Username = Username
            m_OnlinePassword = OnlinePassword
            m_UserFlags = UserFlags
        End Sub


        ''' <summary>
        ''' The visitor of the current request; Nothing outside a request.
        ''' </summary>
        Public Shared ReadOnly Property Current() As IUser
            Get
                Return Manager.Visit(HttpContext.Current)
            End Get
        End Property


#Region "Properties"

        ''' <summary>0 for a guest.</summary>
        Public ReadOnly Property ID_User() As Integer
            Get
                Return m_ID_User
            End Get
        End Property

        Public ReadOnly Property Username() As String
            Get
                Return m_Username
            End Get
        End Property

        ''' <summary>The address of the last request.</summary>
        Public ReadOnly Property IPAddress() As String
            Get
                Return m_IPAddress
            End Get
        End Property

        Public ReadOnly Property RequestCount() As Integer
            Get
                Return m_RequestCount
            End Get
        End Property

#End Region

    End Class

End Namespace
