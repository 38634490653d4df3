' Shows the list of password policies in a Telerik grid and lets a security admin open, add,
' delete or reorder them, or apply them to users. Page_Load checks the session and role on the
' first request only, then loads the saved grid layout. NeedDataSource supplies the rows, and
' ItemDataBound packs each row's ID and name into its menu items for RadMenu1_ItemClick to split.
' A true PassiveNode session flag disables the add, layout and delete controls and skips
' reordering.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Passwordstate

Public Class admin_passwordresetportal_passwordpolicies_default
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents SqlDataSource2 As Global.System.Web.UI.WebControls.SqlDataSource
    Protected WithEvents AddButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents GridActionsComboBox As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents GridActions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = System.Environment.NewLine & Common.ReturnCSSStyling()

            Passwordstate.GridSetting.LoadGridSettings("PasswordPolicies", Session("ScreenResolution"), RadGrid1)

            ' Check if current user should even be here
            If Not SecurityAdmin.QueryIfSecurityAdminRole("PR Password Policies") Then
                ' Passing True ends the response here, so the passive-node code below never runs
                ' for a user without the role.
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' If this node is Passive, we want to disable a lot of the site
            If Session("PassiveNode") = True Then
                ' The client click is cleared and a disabled style is applied so the link neither
                ' posts back nor looks active.
                GridActionsComboBox.Enabled = False
                AddButton.Enabled = False
                AddButton.OnClientClick = Nothing
                AddButton.CssClass = "stLink_Disabled"
            End If
        End If
    End Sub


    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand
        ' Query the Type of button click
        Select Case e.CommandName
            Case "EditPolicy"
                Response.Redirect("edit.aspx?PasswordPolicyID=" & e.CommandArgument)
        End Select
    End Sub


    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged
        Dim size As String = GridActionsComboBox.SelectedValue

        ' "0" turns paging off. "Save" keeps the current page size and stores it. Any other value
        ' is taken as a row count, so "50" turns paging on with 50 rows per page and stores 50.
        Select Case size
            Case "0"
                RadGrid1.AllowPaging = False
            Case "Save"
                size = RadGrid1.PageSize
            Case Else
                RadGrid1.AllowPaging = True
                RadGrid1.PageSize = size
        End Select

        GridSetting.SaveGridSettings("PasswordPolicies", Session("ScreenResolution"), RadGrid1, size)

        ' Returns to the first page before rebinding, so the grid opens at the start under the new
        ' paging setting.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()
        ' Puts the combo box back on its prompt entry after the action has run.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim runJavaScript As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", runJavaScript, True)
    End Sub


    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)
        ' The value was built in RadGrid1_ItemDataBound as ID¿Name. For example, "7¿Staff" splits
        ' into "7" and "Staff".
        Dim ItemValues As String() = e.Item.Value.Split("¿"c)
        Dim Action As String = e.Item.Text

        ' The action is chosen by the item's display text, so these strings must match the texts
        ' looked up with FindItemByText in RadGrid1_ItemDataBound.
        Select Case Action
            Case "Delete Policy"
                PasswordResetPortal.PasswordPolicy.DeletePasswordPolicy(ItemValues(0))
                RadGrid1.Rebind()

            Case "Apply Policy to Users"
                ' Only the policy name is URL-encoded, since it is free text. The ID is appended
                ' as it is.
                Dim permissionsUrl As String = "permissions.aspx?PasswordPolicyID=" & ItemValues(0) & "&policyname=" & HttpContext.Current.Server.UrlEncode(ItemValues(1))
                Response.Redirect(permissionsUrl)
        End Select
    End Sub


    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound
        ' Here we are going to dynmaically populate the Value field of the menu item so it can carry a
        ' Foreign Key value for which we can go and delete the password policy with...
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim DataItem As Telerik.Web.UI.GridDataItem = e.Item
            Dim menu As Telerik.Web.UI.RadMenu = DirectCast(e.Item.FindControl("RadMenu1"), Telerik.Web.UI.RadMenu)
            ' DataKeyValues only holds fields declared as data keys of the table view, so both
            ' PasswordPolicyID and PolicyName must be listed there.
            Dim PasswordPolicyID As String = DataItem.OwnerTableView.DataKeyValues(DataItem.ItemIndex)("PasswordPolicyID").ToString
            Dim PolicyName As String = DataItem.OwnerTableView.DataKeyValues(DataItem.ItemIndex)("PolicyName").ToString

            Dim ItemValue As String = PasswordPolicyID & "¿" & PolicyName

            menu.FindItemByText("Delete Policy").Value = ItemValue
            menu.FindItemByText("Apply Policy to Users").Value = ItemValue

            ' The policy with ID "1" can never be deleted from the menu. Passive nodes also lose
            ' Delete for every row, but Apply stays enabled.
            If PasswordPolicyID = "1" Then
                menu.FindItemByText("Delete Policy").Enabled = False
            End If

            If Session("PassiveNode") = True Then
                menu.FindItemByText("Delete Policy").Enabled = False
            End If
        End If
    End Sub


    Protected Sub RadGrid_RowDrop(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridDragDropEventArgs)
        ' Acts only when a row from this grid is dropped onto a data row of this same grid, not
        ' onto an HTML element or another grid.
        If String.IsNullOrEmpty(e.HtmlElement) AndAlso e.DraggedItems(0).OwnerGridID = RadGrid1.ClientID AndAlso Not e.DestDataItem Is Nothing AndAlso e.DestDataItem.OwnerGridID = RadGrid1.ClientID Then
            If Session("PassiveNode") = False Then
                Dim runJavaScript As String
                ' A larger source index means moving up: dragging index 4 onto index 1 gives 4 >
                ' 1, so it calls Up. Dragging 1 onto 4 calls Down, and equal indexes also go to
                ' Down.
                If e.DraggedItems(0).ItemIndex > e.DestDataItem.ItemIndex Then
                    PasswordResetPortal.PasswordPolicy.ReorderPasswordPolicyUp(e.DraggedItems(0).ItemIndex.ToString(), e.DestDataItem.ItemIndex.ToString(), e.DraggedItems(0).GetDataKeyValue("PasswordPolicyID"))
                Else
                    PasswordResetPortal.PasswordPolicy.ReorderPasswordPolicyDown(e.DraggedItems(0).ItemIndex.ToString(), e.DestDataItem.ItemIndex.ToString(), e.DraggedItems(0).GetDataKeyValue("PasswordPolicyID"))
                End If

                ' Rebinding raises NeedDataSource, so the grid reloads rows in their new order.
                RadGrid1.Rebind()

                runJavaScript = "displayPopupMessage('Password Policy Successfully Reordered.');"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", runJavaScript, True)
            End If
        End If
    End Sub


    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        ' Every Rebind on this page comes back through here, so this is the only place the grid's
        ' rows are loaded.
        RadGrid1.DataSource = PasswordResetPortal.PasswordPolicy.QueryPasswordPolicy("")
    End Sub


    Protected Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Response.Redirect("add.aspx")
    End Sub


    Protected Sub RadGrid1_PreRender(sender As Object, e As EventArgs) Handles RadGrid1.PreRender
        Dim master As Telerik.Web.UI.GridTableView = RadGrid1.MasterTableView
        ' When a nested view's Label1 is empty, the parent row's expand cell is cleared, so rows
        ' without detail text show no expand control.
        For Each item As Telerik.Web.UI.GridNestedViewItem In master.GetItems(Telerik.Web.UI.GridItemType.NestedView)
            Dim objLabel As Label = DirectCast(item.FindControl("Label1"), Label)
            If objLabel.Text = "" Then
                Dim ParentRowItem As Telerik.Web.UI.GridDataItem = item.ParentItem
                Dim cell As TableCell = ParentRowItem("ExpandColumn")
                cell.Controls.Clear()
            End If
        Next
    End Sub
End Class
