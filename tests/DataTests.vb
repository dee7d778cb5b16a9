Imports GHDiamond.Web.UsersOnline
Imports UsersOnline
Imports UsersOnline.DAL


''' <summary>
''' The DAL through the SQL Server stand-in, with the site's connection string.
''' </summary>
Public Class DataTests

    ''' <summary>
    ''' "u" plus 12 hex digits of a new GUID gives a 13-character name that no earlier run has
    ''' likely taken.
    ''' </summary>
    Friend Shared Function NewName() As String
        Return "u" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ''' <summary>
    ''' Every test user has the password "secret" and an address built from its name; Insert's
    ''' result is taken as the new ID.
    ''' </summary>
    Friend Shared Function Insert(ByVal name As String) As Integer
        Using adapter As New UsersAdapter()
            Return adapter.Insert(name, "secret", name & "@example.com")
        End Using
    End Function


    <Fact>
    Public Sub InsertStoresTheUserAndSelectFindsItByIDAndByName()
        ' A Cyrillic letter, outside the code page of VarChar parameters.
        Dim name = NewName() & ChrW(&H416)
        Dim ID_User = Insert(name)
        Assert.True(ID_User > 0)

        Using adapter As New UsersAdapter()
            Using dr = adapter.Select(ID_User)
                ' The name only matches if its Cyrillic letter survives the round trip.
                Assert.Equal(name, dr("Username"))
                ' The stored password is expected to be the hash of the returned ID, the name and
                ' "secret".
                Assert.Equal(PasswordHelper.ComputeHash(ID_User, name, "secret"), CType(dr("Password"), Byte()))
            End Using

            Using dr = adapter.Select(name)
                Assert.Equal(ID_User, CInt(dr("ID_User")))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InsertGivesZeroForAnEmptyFieldOrATakenName()
        Dim name = NewName()
        Assert.True(Insert(name) > 0)

        Using adapter As New UsersAdapter()
            Assert.Equal(0, adapter.Insert("", "secret", "empty@example.com"))
            Assert.Equal(0, adapter.Insert(NewName(), "", "empty@example.com"))
            ' The same name with a new address must still give 0, so the name alone blocks the
            ' insert.
            Assert.Equal(0, adapter.Insert(name, "secret", name & "@example.org"))
        End Using
    End Sub

    <Fact>
    Public Sub RolesAreGivenListedAndTakenAndUserInfoAnswersFromThem()
        Dim name = NewName()
        Dim ID_User = Insert(name)

        Using roles As New RolesAdapter()
            Assert.True(roles.Insert(ID_User, 1))
            Assert.Equal(New String() {"Admin"}, roles.SelectRoleNames(ID_User))

            Dim member = CType(UserInfo.NewInstance(ID_User, name, 1, UserFlags.None), UserInfo)
            ' The asserts expect IsInRole to ignore case and an Admin to count as "user" as well,
            ' but not as "guest".
            Assert.True(member.IsInRole("admin"))
            Assert.True(member.IsInRole("user"))
            Assert.False(member.IsInRole("guest"))

            Assert.True(roles.Delete(ID_User, 1))
            ' A second Delete of the same role finds nothing and must give False.
            Assert.False(roles.Delete(ID_User, 1))
            Assert.Empty(roles.SelectRoleNames(ID_User))
        End Using
    End Sub

    <Fact>
    Public Sub NonPositiveIDsGiveFalseAndTheGuestRole()
        Using roles As New RolesAdapter()
            Assert.False(roles.Insert(0, 1))
            Assert.False(roles.Delete(1, 0))
            ' ID 0 is the ID Manager gives guests, so its only role name is "Guest".
            Assert.Equal(New String() {"Guest"}, roles.SelectRoleNames(0))
        End Using

        Assert.True(CType(UserInfo.NewInstance(0, "Guest", 1, UserFlags.None), UserInfo).IsInRole("guest"))
    End Sub

End Class
