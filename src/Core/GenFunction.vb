Namespace Cylaza.Sysatro.CAS.Core

    Public Class GenFunction

        ' A visitor who has not signed in goes to the sign-in page (appSettings SignInUrl), which brings them back.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserCode") Is Nothing Then
                context.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("SignInUrl")) &
                                          "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
            End If
        End Sub

        ' Registers the script with the ScriptManager, so that it runs after full and async postbacks:
        ' at the end of the form when isStartup, else where the form begins.
        Public Sub RunScript(page As Page, script As String, isStartup As Boolean)
            Dim key As String = Guid.NewGuid().ToString()
            If isStartup Then
                ScriptManager.RegisterStartupScript(page, page.GetType(), key, script, True)
            Else
                ScriptManager.RegisterClientScriptBlock(page, page.GetType(), key, script, True)
            End If
        End Sub

        Public Function GetDateString(value As DateTime, format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ' False, with value DateTime.MinValue, when the text is not a date in that format.
        Public Function ConvertToDate(text As String, ByRef value As DateTime, format As String) As Boolean
            Return DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, value)
        End Function

        Public Sub AddToLogFile(message As String, ex As Exception, ParamArray details() As String)
            Call New AppSettings().SaveTextToFile(message, ex, details)
        End Sub

    End Class

End Namespace
