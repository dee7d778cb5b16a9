' Declares the User page, which adds no members or behaviour beyond Page.
Imports System.Web.UI

Public Class User
    Inherits Page

End Class
