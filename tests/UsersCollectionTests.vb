Imports GHDiamond.Web.UsersOnline


Public Class UsersCollectionTests

    <Fact>
    Public Sub ReportAndSnapshotCountGuestsAndMembersApartAndDropIdleEntries()
        ' The visit keys 1, 2 and 3 identify separate entries.
        Dim users As New UsersCollection()

        users.Visit(1, "127.0.0.1", DateTime.UtcNow)
        users.Visit(2, "127.0.0.1", DateTime.UtcNow)
        ' The Replace call is expected to turn entry 2 into a member named "ann".
        users.Replace(User.NewInstance(7, "ann", 2, UserFlags.None))
        ' A visit 21 minutes old must count neither as guest nor member.
        users.Visit(3, "127.0.0.1", DateTime.UtcNow.AddMinutes(-21))

        Dim report = users.Report()
        Assert.Equal(1, report.GuestCount)
        Assert.Equal(1, report.MemeberCount)

        ' CreateSnapshot(True) must list only "ann", while False must give two entries.
        Assert.Equal(New String() {"ann"}, users.CreateSnapshot(True).Select(Function(u) u.Username).ToArray())
        Assert.Equal(2, users.CreateSnapshot(False).Length)
    End Sub

End Class
