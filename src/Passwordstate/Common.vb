Namespace Passwordstate
    Public Class Common
        ' A session that holds no user yet is filled for the signed-in user.
        Public Shared Sub QuerySessionStatus(pageUrl As String)
            Dim session = HttpContext.Current.Session
            ' UserID and PassiveNode are read only while the session has no UserID, so both keep
            ' their first values for the rest of the session.
            If session("UserID") Is Nothing Then
                session("UserID") = HttpContext.Current.User.Identity.Name
                ' A missing PassiveNode setting counts as "False"; a value that CBool cannot
                ' parse, such as "yes", throws InvalidCastException.
                session("PassiveNode") = CBool(If(ConfigurationManager.AppSettings("PassiveNode"), "False"))
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            ' The setting goes into the CSS as written; a missing one joins as an empty string and
            ' gives "background-color: ;".
            Return "<style type=""text/css"">.BaseColor { background-color: " & ConfigurationManager.AppSettings("BaseColor") & "; }</style>"
        End Function

        ' Runs the SQL through the provider of the page's connection string, the values as @p0, @p1 ...
        Friend Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
            Dim settings = ConfigurationManager.ConnectionStrings("PasswordstateConnectionString")
            Dim factory = DbProviderFactories.GetFactory(settings.ProviderName)
            Using connection = factory.CreateConnection()
                connection.ConnectionString = settings.ConnectionString
                Dim command = factory.CreateCommand()
                command.Connection = connection
                command.CommandText = sql
                For index = 0 To values.Length - 1
                    Dim parameter = factory.CreateParameter()
                    ' The value at index i becomes @pi, so one SQL batch may reuse a name in
                    ' several statements, as the GridSettings save does.
                    parameter.ParameterName = "@p" & index
                    parameter.Value = values(index)
                    command.Parameters.Add(parameter)
                Next
                connection.Open()
                Dim table As New DataTable
                ' DELETE and UPDATE statements also run through ExecuteReader; callers that only
                ' change rows ignore the returned table.
                table.Load(command.ExecuteReader())
                Return table
            End Using
        End Function
    End Class
End Namespace
