' Fills the master page's labels on each load. They show the current user's details (or an error
' text for a guest), the guest and member counts from a report on the online-users collection, and
' a link to User.aspx for each user in a snapshot of that collection. Text that comes from users
' is HTML-encoded because Label.Text renders markup as it is.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Imports GHDiamond.Web.UsersOnline


Partial Public Class MasterPage
    Inherits System.Web.UI.MasterPage


    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim user = IUser.Current()

        ' User info
        '
        If (user Is Nothing) Then
            Me.lblUser.Text = "Username: Err-Guest"
        Else
            Me.lblUser.Text = String.Format("ID User: {0}<br/>Username: {1}<br/>IP: {2}<br/>RequestCount: {3}", _
                user.ID_User, HttpUtility.HtmlEncode(user.Username), HttpUtility.HtmlEncode(Convert.ToString(user.IPAddress)), user.RequestCount)
        End If


        ' Counter with user online information
        '
        Dim report As IReport = Manager.UsersCollection.Report()

        Me.lblCounter.Text = String.Format("Guests Online: {0}<br/>Members Online: {1}", report.GuestCount, report.MemeberCount)


        ' Online User list
        '
        Dim sb = New StringBuilder()

        sb.Append("Currently Active Users (users online list): ")

        For Each user In Manager.UsersCollection.CreateSnapshot(True)
            ' The numeric ID goes into the query string unencoded, while the username is encoded.
            sb.AppendFormat("<a href='User.aspx?id={0}'>{1}</a>" & vbCrLf, user.ID_User, HttpUtility.HtmlEncode(user.Username))
        Next

        Me.lblOnlines.Text = sb.ToString()
    End Sub

    ''' <summary>
    ''' Logging off and then redirecting reloads the page, so the labels show the new state as a
    ''' guest.
    ''' </summary>
    Private Sub btnLogOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogOff.Click
        Manager.LogOff()

        Me.Response.Redirect("Default.aspx")
    End Sub


End Class
