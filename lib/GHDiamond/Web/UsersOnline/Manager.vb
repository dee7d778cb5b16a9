Imports System.Security.Cryptography
Imports System.Web


Namespace GHDiamond.Web.UsersOnline

    ''' <summary>
    ''' Keeps the online users and signs visitors in and out. The site hands it, at its start,
    ''' the factory of its user class and its credential check.
    ''' </summary>
    Public NotInheritable Class Manager

        Private Const COOKIE_NAME As String = "UsersOnline"
        Private Const ITEM_KEY As String = "GHDiamond.Web.UsersOnline.IUser"

        Private Shared ReadOnly m_UsersCollection As New UsersCollection()


        ''' <summary>Creates the entries: guests, and members at Login.</summary>
        Public Shared Property NewInstance As Func(Of Integer, String, Int64, UserFlags, IUser) = AddressOf User.NewInstance

        ''' <summary>Returns the ID of the user whose name and password match, else 0.</summary>
        Public Shared Property CheckLogin As Func(Of String, String, Integer)


        Public Shared ReadOnly Property UsersCollection() As UsersCollection
            Get
                Return m_UsersCollection
            End Get
        End Property


        ''' <summary>
        ''' Makes the visitor the member whose name and password the credential check accepts;
        ''' with Save the cookie outlives the browser session.
        ''' </summary>
        Public Shared Sub Login(ByVal Username As String, ByVal Password As String, ByVal Save As Boolean)
            Dim current = IUser.Current()
            If (current Is Nothing OrElse CheckLogin Is Nothing) Then Return

            Dim ID_User As Integer = CheckLogin(Username, Password)
            If (ID_User <= 0) Then Return

            SetUser(NewInstance(ID_User, Username, current.m_OnlinePassword, If(Save, UserFlags.Persistent, UserFlags.None)))
        End Sub

        ''' <summary>
        ''' Makes the visitor a guest again.
        ''' </summary>
        Public Shared Sub LogOff()
            Dim current = IUser.Current()
            If (current Is Nothing) Then Return

            SetUser(NewGuest(current.m_OnlinePassword))
        End Sub


#Region "Friend Methods"

        ''' <summary>A guest: ID 0, named "Guest".</summary>
        Friend Shared Function NewGuest(ByVal OnlinePassword As Int64) As IUser
            Return NewInstance(0, "Guest", OnlinePassword, UserFlags.None)
        End Function

        ''' <summary>
        ''' The entry of the request's browser, found once a request by its cookie; a browser
        ''' without one gets a new online password in a new cookie.
        ''' </summary>
        Friend Shared Function Visit(ByVal context As HttpContext) As IUser
            If (context Is Nothing) Then Return Nothing

            Dim user = TryCast(context.Items(ITEM_KEY), IUser)
            If (user IsNot Nothing) Then Return user

            Dim OnlinePassword As Int64
            Dim cookie As HttpCookie = context.Request.Cookies(COOKIE_NAME)
            Dim known As Boolean = (cookie IsNot Nothing AndAlso Int64.TryParse(cookie.Value, OnlinePassword))

            If (Not known) Then
                Dim bytes(7) As Byte
                Using rng As New RNGCryptoServiceProvider()
                    rng.GetBytes(bytes)
                End Using
                OnlinePassword = BitConverter.ToInt64(bytes, 0)
            End If

            user = m_UsersCollection.Visit(OnlinePassword, context.Request.UserHostAddress, DateTime.UtcNow)
            context.Items(ITEM_KEY) = user

            If (Not known) Then SetCookie(context, user)

            Return user
        End Function

#End Region

#Region "Private Methods"

        Private Shared Sub SetUser(ByVal user As IUser)
            Dim context = HttpContext.Current

            m_UsersCollection.Replace(user)
            context.Items(ITEM_KEY) = user

            SetCookie(context, user)
        End Sub

        Private Shared Sub SetCookie(ByVal context As HttpContext, ByVal user As IUser)
            Dim cookie As New HttpCookie(COOKIE_NAME, user.m_OnlinePassword.ToString())
            cookie.HttpOnly = True

            If ((user.m_UserFlags And UserFlags.Persistent) <> 0) Then
                cookie.Expires = DateTime.Now.AddDays(30)
            End If

            context.Response.Cookies.Set(cookie)
        End Sub

#End Region

    End Class

End Namespace
