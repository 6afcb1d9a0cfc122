' Shared helpers of the billing pages.
Public Class GenFunction

    ' A new session for a browser that still sends a session cookie means the old session timed
    ' out: send the user to the login page.
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        Dim cookie As String = context.Request.Headers("Cookie")
        If context.Session.IsNewSession AndAlso cookie IsNot Nothing AndAlso cookie.IndexOf("ASP.NET_SessionId") >= 0 Then
            context.Response.Redirect(FormsAuthentication.LoginUrl)
        End If
    End Sub

    ' Runs the script in the browser once the page has loaded.
    Public Sub RunScript(ByVal page As System.Web.UI.Page, ByVal script As String, ByVal addScriptTags As Boolean)
        page.ClientScript.RegisterStartupScript(page.GetType(), script, script, addScriptTags)
    End Sub

    ' Appends an entry to App_Data/ErrorLog.txt.
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal detail1 As String, ByVal detail2 As String)
        Dim folder As String = HttpContext.Current.Server.MapPath("~/App_Data")
        Directory.CreateDirectory(folder)
        File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & _
            vbCrLf & ex.ToString() & vbCrLf & detail1 & " " & detail2 & vbCrLf & vbCrLf)
    End Sub

End Class
