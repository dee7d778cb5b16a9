Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class _Default
    Inherits System.Web.UI.Page

End Class
