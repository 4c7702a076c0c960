''' <summary>The common functions of the screens.</summary>
Public Class GenFunction
    Private Shared ReadOnly DateCulture As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>Sends a browser that has no signed-in user to the sign-in page, which brings it back here.</summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context.Session("UserCode") Is Nothing Then
            context.Response.Redirect(FormsAuthentication.LoginUrl & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
        End If
    End Sub

    ''' <summary>Runs the script in the browser after this request, on a full load or a partial postback.
    ''' allowRepeat: True runs every call's script; False runs a script that is already registered in this request once.</summary>
    Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal allowRepeat As Boolean)
        Dim key As String = If(allowRepeat, Guid.NewGuid().ToString(), script)
        ScriptManager.RegisterStartupScript(page, page.GetType(), key, script, True)
    End Sub

    Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return CDate(value).ToString(format, DateCulture)
    End Function

    ''' <summary>Parses text in exactly that format into the date; leaves the date as it was when it does not parse.</summary>
    Public Sub ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String)
        Dim parsed As Date
        If Date.TryParseExact(text, format, DateCulture, DateTimeStyles.None, parsed) Then value = parsed
    End Sub

    Public Function GetClientIPAddress() As String
        Dim request As HttpRequest = HttpContext.Current.Request
        Dim forwarded As String = request.Headers("X-Forwarded-For")
        If Not String.IsNullOrEmpty(forwarded) Then Return forwarded.Split(","c)(0).Trim()
        Return request.UserHostAddress
    End Function

    ''' <summary>Appends a dated line with the message and the exception to App_Data/Error.log.</summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal screen As String)
        Dim folder As String = HttpContext.Current.Server.MapPath("~/App_Data")
        Directory.CreateDirectory(folder)
        File.AppendAllText(Path.Combine(folder, "Error.log"), String.Join(" ", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), message, userCode, screen, ex) & Environment.NewLine)
    End Sub
End Class
