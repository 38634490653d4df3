' Stand-in for IIS's Windows authentication, which can't be had here: an HTTP Basic header names the
' request's user, whatever the password; a request without one is answered 401 with a Basic challenge.
Public Class BasicSignInModule
    Implements IHttpModule

    Public Sub Init(application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.AuthenticateRequest,
            Sub()
                Dim header = application.Request.Headers("Authorization")
                If header IsNot Nothing AndAlso header.StartsWith("Basic ") Then
                    Dim name = Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring(6))).Split(":"c)(0)
                    application.Context.User = New GenericPrincipal(New GenericIdentity(name, "Basic"), New String() {})
                Else
                    application.Response.StatusCode = 401
                    application.Response.AddHeader("WWW-Authenticate", "Basic realm=""Password Reset Portal""")
                    application.CompleteRequest()
                End If
            End Sub
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
