Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace GHDiamond.Web.UI.WebControls

    ''' <summary>
    ''' Shows a small math task, e.g. "3 + 4 =". Text is its result; both are kept in the view
    ''' state, so that a postback is checked against the task that was shown. Each rendering
    ''' shows a new task.
    ''' </summary>
    Public Class Captcha
        Inherits WebControl

        Private Shared ReadOnly m_Random As New Random()


        Public ReadOnly Property Text() As String
            Get
                Return Convert.ToString(ViewState("Result"))
            End Get
        End Property


        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)

            Dim a, b As Integer
            SyncLock m_Random
                a = m_Random.Next(1, 10)
                b = m_Random.Next(1, 10)
            End SyncLock

            ViewState("Task") = String.Format("{0} + {1} =", a, b)
            ViewState("Result") = (a + b).ToString()
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.WriteEncodedText(Convert.ToString(ViewState("Task")))
        End Sub

    End Class

End Namespace
