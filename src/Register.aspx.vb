' Handles the registration form's OK button. After page validation and a case-insensitive captcha
' match, it trims the username and inserts the user through UsersAdapter. On a failed captcha or
' insert it shows a resource error message in lblMsg; on success it redirects to the login page.
Imports GHDiamond.Web.UI.WebControls
Imports System.Web.UI
Imports UsersOnline.DAL

Public Class Register
    Inherits Page

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click

        If Not IsValid Then Return

        If Not String.Compare(f_CaptchaValue.Text, f_Captcha.Text, StringComparison.OrdinalIgnoreCase) = 0 Then
            'Captcha not OK
            lblMsg.Visible = True
            lblMsg.Text = My.Resources.Resources.Msg_Error_Captcha
            Return
        End If
        Dim Username As String = f_Username.Text
        If Username Is Nothing Then Return
        Username = Username.Trim
        If String.IsNullOrEmpty(Username) Then Return

        Dim intNewID As Integer
        Using adapter As New UsersAdapter()
            intNewID = adapter.Insert(Username, f_Password.Text, f_EMail.Text)
        End Using
        ' A returned ID of zero or less counts as a failed insert, and the page stays open.
        If intNewID <= 0 Then
            'User not inserted
            lblMsg.Visible = True
            lblMsg.Text = My.Resources.Resources.Msg_Error_UserInsert
            Return
        End If

        'Go to Login page
        Response.Redirect("Login.aspx")
    End Sub


End Class
