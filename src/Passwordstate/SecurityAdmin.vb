Namespace Passwordstate
    Public Class SecurityAdmin
        Public Shared Function QueryIfSecurityAdminRole(roleName As String) As Boolean
            ' The user is the session's UserID that Common.QuerySessionStatus fills; a row for
            ' that user under another role name gives False.
            Return Common.Query("SELECT RoleName FROM SecurityAdminRoles WHERE UserID = @p0 AND RoleName = @p1", HttpContext.Current.Session("UserID"), roleName).Rows.Count > 0
        End Function
    End Class
End Namespace
