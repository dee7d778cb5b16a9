<Assembly: CollectionBehavior(DisableTestParallelization:=True)>


''' <summary>
''' The pages, through the running site.
''' </summary>
Public Class SiteTests

    <Fact>
    Public Sub GuestSeesHimselfAndTheCounters()
        Dim browser As New Browser()

        Dim page = browser.Get("Default.aspx")
        Assert.Contains("ID User: 0<br/>Username: Guest<br/>IP: 127.0.0.1<br/>RequestCount: 1<", page)
        Assert.Matches("Guests Online: [1-9]\d*<br/>Members Online: 0<", page)

        Assert.Contains("RequestCount: 2<", browser.Get("Default.aspx"))
    End Sub

    <Fact>
    Public Sub UserPageOpensWithTheMaster()
        Dim page = New Browser().Get("User.aspx?id=1")

        Assert.Contains("<h1>User</h1>", page)
        Assert.Contains("Guests Online:", page)
    End Sub

End Class
