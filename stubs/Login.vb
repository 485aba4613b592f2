''' <summary>
''' Stand-in for the program's sign-in page, which is not part of this code. It keeps no users and no
''' passwords: it puts the user name and the pharmacy code that are entered into the session, then sends
''' the user back to the ReturnUrl that CheckSession gave.
''' </summary>
Public Class Login
    Inherits Page
    Implements SessionState.IRequiresSessionState

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If Request.HttpMethod = "POST" Then
            Session("UserName") = Request.Form("UserName")
            Session("PHCode") = Request.Form("PHCode")
            Response.Redirect(Request.QueryString("ReturnUrl"))
        End If
    End Sub

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        writer.Write("<html><body><form method=""post"">User name <input name=""UserName"" /> Pharmacy code <input name=""PHCode"" /> <input type=""submit"" value=""Sign in"" /></form></body></html>")
    End Sub
End Class
