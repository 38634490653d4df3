Namespace Passwordstate.PasswordResetPortal
    Public Class PasswordPolicy
        ' The policies in their order; "" gives all of them.
        Public Shared Function QueryPasswordPolicy(passwordPolicyID As String) As DataTable
            Return Common.Query("SELECT PasswordPolicyID, PolicyName, PolicyDescription, MinimumLowerCaseCharacters, MinimumUpperCaseCharacters, MinimumNumericCharacters, MinimumSymbolCharacters, PreferredPasswordLength, RequiresUpperAndLowerCase FROM PR_PasswordPolicies WHERE @p0 = '' OR PasswordPolicyID = @p0 ORDER BY PolicyOrder", passwordPolicyID)
        End Function

        Public Shared Sub DeletePasswordPolicy(passwordPolicyID As String)
            Common.Query("DELETE FROM PR_PasswordPoliciesACL WHERE PasswordPolicyID = @p0; DELETE FROM PR_PasswordPolicies WHERE PasswordPolicyID = @p0", passwordPolicyID)
        End Sub

        ' The indexes are the two rows' places on the grid's page: the policy moves by their difference.
        Public Shared Sub ReorderPasswordPolicyUp(draggedIndex As String, destIndex As String, passwordPolicyID As String)
            MovePolicy(passwordPolicyID, CInt(destIndex) - CInt(draggedIndex))
        End Sub

        Public Shared Sub ReorderPasswordPolicyDown(draggedIndex As String, destIndex As String, passwordPolicyID As String)
            MovePolicy(passwordPolicyID, CInt(destIndex) - CInt(draggedIndex))
        End Sub

        ' The policies that it passes shift by one, and the whole order is saved.
        Private Shared Sub MovePolicy(passwordPolicyID As String, offset As Integer)
            Dim order = Common.Query("SELECT PasswordPolicyID FROM PR_PasswordPolicies ORDER BY PolicyOrder").Rows.Cast(Of DataRow)().Select(Function(row) row(0).ToString()).ToList()
            Dim place = order.IndexOf(passwordPolicyID) + offset
            order.Remove(passwordPolicyID)
            order.Insert(place, passwordPolicyID)
            For index = 0 To order.Count - 1
                Common.Query("UPDATE PR_PasswordPolicies SET PolicyOrder = @p0 WHERE PasswordPolicyID = @p1", index + 1, order(index))
            Next
        End Sub
    End Class
End Namespace
