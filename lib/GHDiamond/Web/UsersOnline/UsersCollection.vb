Namespace GHDiamond.Web.UsersOnline

    ''' <summary>
    ''' How many guests and members are online.
    ''' </summary>
    Public Class IReport

        Private ReadOnly m_GuestCount As Integer
        Private ReadOnly m_MemeberCount As Integer


        Friend Sub New(ByVal GuestCount As Integer, ByVal MemeberCount As Integer)
            m_GuestCount = GuestCount
            m_MemeberCount = MemeberCount
        End Sub


        Public ReadOnly Property GuestCount() As Integer
            Get
                Return m_GuestCount
            End Get
        End Property

        Public ReadOnly Property MemeberCount() As Integer
            Get
                Return m_MemeberCount
            End Get
        End Property

    End Class


    ''' <summary>
    ''' The online visitors, one entry a browser, keyed by the online password that its cookie
    ''' holds. Entries not seen for 20 minutes leave.
    ''' </summary>
    Public Class UsersCollection

        Private Shared ReadOnly m_Timeout As TimeSpan = TimeSpan.FromMinutes(20)

        Private ReadOnly m_Users As New Dictionary(Of Int64, IUser)


        ''' <summary>
        ''' The entry of this key, a new guest when there is none; counts the request and records
        ''' its IP address.
        ''' </summary>
        Friend Function Visit(ByVal OnlinePassword As Int64, ByVal IPAddress As String, ByVal Now As DateTime) As IUser
            SyncLock m_Users
                Dim user As IUser = Nothing

                If (Not m_Users.TryGetValue(OnlinePassword, user)) Then
                    user = Manager.NewGuest(OnlinePassword)
                    m_Users.Add(OnlinePassword, user)
                End If

                user.m_RequestCount += 1
                user.m_IPAddress = IPAddress
                user.m_LastSeen = Now

                Return user
            End SyncLock
        End Function

        ''' <summary>
        ''' Puts user in the place of the entry with its key; the entry's request count, IP
        ''' address and time go on.
        ''' </summary>
        Friend Sub Replace(ByVal user As IUser)
            SyncLock m_Users
                Dim old As IUser = Nothing

                If (m_Users.TryGetValue(user.m_OnlinePassword, old)) Then
                    user.m_RequestCount = old.m_RequestCount
                    user.m_IPAddress = old.m_IPAddress
                    user.m_LastSeen = old.m_LastSeen
                End If

                m_Users(user.m_OnlinePassword) = user
            End SyncLock
        End Sub


        ''' <summary>
        ''' Guests are the entries with an ID of zero or less, members the others.
        ''' </summary>
        Public Function Report() As IReport
            Dim users = CreateSnapshot(False)
            Dim members = users.Count(Function(u) u.ID_User > 0)

            Return New IReport(users.Length - members, members)
        End Function

        Public Function CreateSnapshot(ByVal membersOnly As Boolean) As IUser()
            SyncLock m_Users
                Dim expired = DateTime.UtcNow - m_Timeout

                For Each key In m_Users.Where(Function(p) p.Value.m_LastSeen < expired).Select(Function(p) p.Key).ToList()
                    m_Users.Remove(key)
                Next

                Return m_Users.Values.Where(Function(u) Not membersOnly OrElse u.ID_User > 0).ToArray()
            End SyncLock
        End Function

    End Class

End Namespace
