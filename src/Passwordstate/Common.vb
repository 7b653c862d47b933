Namespace Passwordstate

    ''' <summary>
    ''' Shared helpers for the site's pages.
    ''' </summary>
    Public Class Common

        ''' <summary>
        ''' The visitor's address for the current request: the first entry of X-Forwarded-For when a
        ''' proxy in front of the site set one, else the address of the connection.
        ''' </summary>
        Public Shared Function GetIPAddress() As String
            Dim request As HttpRequest = HttpContext.Current.Request
            Dim forwardedFor As String = request.Headers("X-Forwarded-For")
            If Not String.IsNullOrEmpty(forwardedFor) Then
                Return forwardedFor.Split(","c)(0).Trim()
            End If
            Return request.UserHostAddress
        End Function

        ''' <summary>
        ''' The site's own styling, as one style element built from the settings in web.config.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Dim settings As NameValueCollection = WebConfigurationManager.AppSettings
            Return "<style type=""text/css"">" & vbCrLf &
                "    .PageBackground { background-color: " & settings("PageBackgroundColour") & "; }" & vbCrLf &
                "    body { font-family: " & settings("FontFamily") & "; font-size: " & settings("FontSize") & "; }" & vbCrLf &
                "</style>"
        End Function

    End Class

End Namespace
