Namespace Cylaza.Sysatro.CAS.Core

    Public Class AppSettings

        ' Appends the text, its details and the exception to App_Data/Log.txt.
        Public Sub SaveTextToFile(text As String, ex As Exception, ParamArray details() As String)
            ' The timestamp is local time on a 24-hour clock. With no details, String.Join gives
            ' an empty string, so the text is followed by a trailing space.
            Dim line As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & " " & String.Join(" ", details)
            ' The exception's full text goes on the lines after the entry.
            If ex IsNot Nothing Then line &= Environment.NewLine & ex.ToString()
            ' AppendAllText creates the file if it is absent. MapPath needs the site's hosting
            ' environment.
            IO.File.AppendAllText(Hosting.HostingEnvironment.MapPath("~/App_Data/Log.txt"), line & Environment.NewLine)
        End Sub

    End Class

End Namespace
