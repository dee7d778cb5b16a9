Imports System.Text.RegularExpressions


<Assembly: CollectionBehavior(DisableTestParallelization:=True)>


''' <summary>
''' The pages, through the running site.
''' </summary>
Public Class SiteTests

    ''' <summary>
    ''' A new Browser makes its first request here, so the page shows the guest ID 0, the loopback
    ''' IP and a request count of 1.
    ''' </summary>
    <Fact>
    Public Sub GuestSeesHimselfAndTheCounters()
        Dim browser As New Browser()

        Dim page = browser.Get("Default.aspx")
        Assert.Contains("ID User: 0<br/>Username: Guest<br/>IP: 127.0.0.1<br/>RequestCount: 1<", page)
        ' The guest count is matched as any positive number because other Browser instances from
        ' earlier tests may still be counted; the assembly attribute runs tests one at a time.
        Assert.Matches("Guests Online: [1-9]\d*<br/>Members Online: 0<", page)

        ' A second request from the same Browser instance must raise the count to 2, so the count
        ' follows that browser rather than the page.
        Assert.Contains("RequestCount: 2<", browser.Get("Default.aspx"))
    End Sub

    <Fact>
    Public Sub UserPageOpensWithTheMaster()
        Dim page = New Browser().Get("User.aspx?id=1")

        Assert.Contains("<h1>User</h1>", page)
        Assert.Contains("Guests Online:", page)
    End Sub

    <Fact>
    Public Sub RegisterChecksTheFormTheCaptchaAndTheName()
        Dim browser As New Browser()
        Dim name = DataTests.NewName()
        ' Fields are flat name/value pairs; each post appends more pairs with Concat.
        Dim fields = {"f_Username", name, "f_Password", "pw", "f_Password2", "pw", "f_EMail", name & "@example.com", "btnOK", "OK"}

        browser.Get("Register.aspx")
        ' The extra f_Password2 "other" makes the two passwords differ, and the form must stay on
        ' Register.aspx without reaching the account-creation message.
        browser.Post(fields.Concat({"f_Password2", "other", "f_CaptchaValue", CaptchaResult(browser.Page)}).ToArray())
        Assert.EndsWith("/Register.aspx", browser.Url.AbsolutePath)
        Assert.DoesNotContain("Cannot create", browser.Page)

        ' A captcha answer of "0" must be rejected with the math-task message.
        browser.Post(fields.Concat({"f_CaptchaValue", "0"}).ToArray())
        Assert.Contains("You have not entered the correct result of the math task.", browser.Page)

        ' The captcha task is read from the page the last post returned, not from the first one.
        browser.Post(fields.Concat({"f_CaptchaValue", CaptchaResult(browser.Page)}).ToArray())
        Assert.EndsWith("/Login.aspx", browser.Url.AbsolutePath)

        browser.Get("Register.aspx")
        ' Registering the same name a second time must fail with the account-creation error.
        browser.Post(fields.Concat({"f_CaptchaValue", CaptchaResult(browser.Page)}).ToArray())
        Assert.Contains("Cannot create new user account.", browser.Page)
    End Sub

    <Fact>
    Public Sub LoginNeedsTheRightPasswordAndSaveKeepsTheCookie()
        Dim browser As New Browser()
        Dim name As String = Nothing
        ' The member is stored with "secret", so "wrong" must leave the browser on Login.aspx as
        ' guest 0.
        Dim ID_User = Login(browser, "wrong", True, name)
        Assert.EndsWith("/Login.aspx", browser.Url.AbsolutePath)
        Assert.Contains("ID User: 0<", browser.Page)

        browser.Post("f_Username", name, "f_Password", "secret", "f_Save", "on", "btnOK", "OK")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
        Assert.Contains(String.Format("ID User: {0}<br/>Username: {1}<", ID_User, name), browser.Page)
        ' With f_Save "on", the UsersOnline cookie must expire more than a day from now.
        Assert.True(browser.Cookies.GetCookies(Browser.Site)("UsersOnline").Expires > DateTime.Now.AddDays(1))

        ' A logged-in member who opens Login.aspx is sent on to Default.aspx.
        browser.Get("Login.aspx")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)

        browser.Post("__EVENTTARGET", "ctl00$btnLogOff")
    End Sub

    <Fact>
    Public Sub TwoBrowsersCountAGuestAndAMemberUntilTheMemberLogsOff()
        Dim member As New Browser()
        Dim guest As New Browser()
        Dim name As String = Nothing
        Dim ID_User = Login(member, "secret", False, name)
        Assert.EndsWith("/Default.aspx", member.Url.AbsolutePath)
        ' Without f_Save the cookie has no expiry, which shows up as DateTime.MinValue.
        Assert.Equal(DateTime.MinValue, member.Cookies.GetCookies(Browser.Site)("UsersOnline").Expires)

        guest.Get("Default.aspx")
        Assert.Matches("Guests Online: [1-9]\d*<br/>Members Online: 1<", guest.Page)
        Assert.Contains(String.Format("<a href='User.aspx?id={0}'>{1}</a>", ID_User, name), guest.Page)

        ' Posting the log-off button's event target ends the member's login, and the guest's next
        ' page must show zero members.
        member.Post("__EVENTTARGET", "ctl00$btnLogOff")
        Assert.EndsWith("/Default.aspx", member.Url.AbsolutePath)
        Assert.Contains("ID User: 0<br/>Username: Guest<", member.Page)
        Assert.Contains("Members Online: 0<", guest.Get("Default.aspx"))
    End Sub


    ''' <summary>
    ''' The regex takes the two numbers from text such as "3 + 4 =&lt;" after the f_Captcha element
    ''' and returns their sum, "7"; if nothing matches, CInt on an empty group throws.
    ''' </summary>
    Private Shared Function CaptchaResult(ByVal page As String) As String
        Dim task = Regex.Match(page, "f_Captcha"">(\d+) \+ (\d+) =<")
        Return (CInt(task.Groups(1).Value) + CInt(task.Groups(2).Value)).ToString()
    End Function

    ''' <summary>
    ''' Stores a new member with the password "secret" and logs in with the password given.
    ''' </summary>
    Private Shared Function Login(ByVal browser As Browser, ByVal password As String, ByVal save As Boolean, ByRef name As String) As Integer
        name = DataTests.NewName()
        Dim ID_User = DataTests.Insert(name)

        browser.Get("Login.aspx")
        ' An empty f_Save value stands for the unchecked box.
        browser.Post("f_Username", name, "f_Password", password, "f_Save", If(save, "on", ""), "btnOK", "OK")

        Return ID_User
    End Function

End Class
