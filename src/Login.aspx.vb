' Login page. A request from a user who is already signed in is redirected to Default.aspx. The OK
' button passes the credentials to Manager.Login and then runs the same redirect check, so a
' failed login leaves the user on this page.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports GHDiamond.Web.UsersOnline


Partial Public Class Login
    Inherits System.Web.UI.Page


    Private Sub Login_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoginRedirect()
    End Sub


    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim Username As String = Me.f_Username.Text
        Dim Password As String = Me.f_Password.Text
        Dim Save As Boolean = Me.f_Save.Checked

        ' Only the username is trimmed; the password is passed exactly as typed.
        If (Username Is Nothing) Then Return
        Username = Username.Trim()

        If (String.IsNullOrEmpty(Username) OrElse String.IsNullOrEmpty(Password)) Then Return

        ' Benutzer im System anmelden
        Manager.Login(Username, Password, Save)

        LoginRedirect()
    End Sub


#Region "Private Methods"

    Private Sub LoginRedirect()
        Dim Current = IUser.Current()

        ' A missing user, or one with an ID of zero or less, counts as a guest and stays on the
        ' page.
        If (Current Is Nothing) OrElse (Current.ID_User <= 0) Then
            Return
        End If

        ' Redirect to main page
        Response.Redirect("Default.aspx")
    End Sub

#End Region


End Class
