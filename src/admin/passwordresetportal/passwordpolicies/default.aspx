<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="default.aspx.vb" Inherits="admin_passwordresetportal_passwordpolicies_default" ViewStateEncryptionMode="Always" %>


<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <link href="~/App_Themes/Menu.Metro.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.12.4.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8537.min.js"></script>
<title></title>
    <asp:Literal runat="server" id="litHead"></asp:Literal>
    <telerik:RadCodeBlock runat="server"><%= Telerik.Web.SkinRegistrar.GetWebResourceUrl(Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png") %></telerik:RadCodeBlock>
    <telerik:RadCodeBlock runat="server" ID="RadCodeBlock1">
    <script type="text/javascript">

        function GridActionsIndexChanging(sender, args) {

            var grid = $find("<%= RadGrid1.ClientID %>");

            if ((args.get_item().get_value() === "Save")) {
                window.location = "/admin/passwordresetportal/passwordpolicies/save_layout?gridname=" + grid.get_id();
                args.set_cancel(true);
            }
            else if (args.get_item().get_value() === "10") {
                grid.get_masterTableView().set_pageSize(10);
                args.set_cancel(true);
            }
            else if (args.get_item().get_value() === "20") {
                grid.get_masterTableView().set_pageSize(20);
                args.set_cancel(true);
            }
            else if (args.get_item().get_value() === "30") {
                grid.get_masterTableView().set_pageSize(30);
                args.set_cancel(true);
            }
            else if (args.get_item().get_value() === "40") {
                grid.get_masterTableView().set_pageSize(40);
                args.set_cancel(true);
            }
            else if (args.get_item().get_value() === "50") {
                grid.get_masterTableView().set_pageSize(50);
                args.set_cancel(true);
            }
            else if (args.get_item().get_value() === "0") {
                grid.get_masterTableView().set_pageSize(10000);
                args.set_cancel(true);
            }
        }

    </script>
    </telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
     <telerik:RadScriptManager runat="server" ID="RadScriptManager1" AsyncPostBackTimeout="3600"></telerik:RadScriptManager>
    <telerik:RadAjaxManager runat="server" ID="RadAjaxManager1" AsyncPostBackTimeout="3600">
        <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="RadGrid1" >
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>
        </AjaxSettings>
    </telerik:RadAjaxManager>
    <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel runat="server" ID="MainPanel" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">
     <div class="title"><asp:Image runat="server" ID="Image2" ImageUrl="~/images/black-strength-policies-16.png" ImageAlign="Baseline" />&nbsp;Password Policies</div> 
    <div class="line" style="width: 250px;"></div> 
    Listed below are all the Password Policies which can be used for the Password Reset Portal. Please note:
    <br /><br />
    1. You cannot delete the 'Default Password Policy'<br />
    2. You need to apply appropriate permissions to the policies <br />
    3. If more than once policy is applied to a user, you can change the order by dragging and dropping the Order icon.  Policies lower in the grid will take effect compared to policies higher in the grid.

    <br /><br /><br />
     <Telerik:RadGrid ID="RadGrid1" runat="Server" AllowPaging="True" 
                    AllowSorting="True" Skin="Metro" AutoGenerateColumns="False" 
                    AllowColumnResize="True" PageSize="10"
                    ShowStatusBar="true" EnableLinqExpressions="false" OnRowDrop="RadGrid_RowDrop">
        
                    <MasterTableView DataKeyNames="PasswordPolicyID,PolicyName" ClientDataKeyNames="PasswordPolicyID,PolicyName" AllowFilteringByColumn="false" 
                                        PagerStyle-Mode="Advanced" HierarchyLoadMode="ServerBind">
                        <NestedViewTemplate>
        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->
        <asp:Label runat="server" ID="Label1" Visible="false" Text='<%# Bind("PasswordPolicyID") %>' />
        
        <asp:Repeater runat="server" ID="Repeater1" DataSourceID="SqlDataSource2">
            <ItemTemplate>
             
                 <div style="padding-left: 83px; padding-bottom: 5px;">
                     <asp:Image runat="server"  ID="SecurityGroupImage" BorderWidth="0" Style="vertical-align: middle; width: 12px; height: 12px;"
                         ImageUrl='<%# IIf(System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserID").ToString) = "0", "~/images/allusers_12x12.png", IIf(System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserID").ToString) = "", "~/images/securitygroups.png", "~/images/useraccount.png")) %>' />
                     <%# System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Name")) %> 
                     <%# IIf(System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserID").ToString) = "0", "", IIf(System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserID").ToString) = "", "(AD Security Group)", "(" & System.Web.HttpUtility.HtmlEncode(Eval("UserID")) & ")")) %>
                     <br />
                </div>

          </ItemTemplate>
        </asp:Repeater>
    </NestedViewTemplate>
                        <Columns>
                            <telerik:GridTemplateColumn HeaderText="Actions" UniqueName="ActionsColumn" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Left" HeaderStyle-Width="60" ItemStyle-Width="60">
                                <ItemTemplate>
        <telerik:RadMenu ID="RadMenu1" runat="server" Skin="Metro" style="padding-left: 15px; z-index: 10;" 
                                         OnClientItemClicking="onGridMenuClicked" BorderColor="Transparent" BackColor="Transparent" ForeColor="Transparent" ClickToOpen="true"
                                         OnItemClick="RadMenu1_ItemClick" ExpandAnimation-Duration="1" CollapseAnimation-Duration="1" Value="RootMenu">
                                        <Items>
                                            <telerik:RadMenuItem runat="server" style="height:18px; margin-top: -2px; cursor: pointer;"  ImageUrl="~/images/action3.png" HoveredImageUrl="~/images/action3_hover.png" 
                                                ExpandedImageUrl="~/images/action3_expanded.png" PostBack="false" GroupSettings-OffsetY="2" GroupSettings-OffsetX="1" >
                                                <Items>
                                                    <telerik:RadMenuItem runat="server" style="cursor: pointer;" FocusedCssClass="BaseColor"  
                                                         Text="Apply Policy to Users" ImageUrl="~/images/black-user-accounts-16.png" >
                                                    </telerik:RadMenuItem>

                                                    <telerik:RadMenuItem runat="server" style="cursor: pointer;" FocusedCssClass="BaseColor" 
                                                        Text="Delete Policy" ImageUrl="~/images/black-delete-16.png">
                                                    </telerik:RadMenuItem>
                                                </Items>
                                            </telerik:RadMenuItem>
                                        </Items>
                                    </telerik:RadMenu>
                    </ItemTemplate>
                            </telerik:GridTemplateColumn>

                            <telerik:GridDragDropColumn HeaderStyle-Width="65" Visible="true" HeaderText="Order" />

                                <telerik:GridTemplateColumn DataField="PasswordPolicyID" UniqueName="PasswordPolicyID" SortExpression="PasswordPolicyID" HeaderText="PasswordPolicyID" DataType="System.Int16" Visible="false">
                                    <ItemStyle/>
                                    <ItemTemplate><%#Eval("PasswordPolicyID")%></ItemTemplate>
                                </telerik:GridTemplateColumn>


                               <telerik:GridTemplateColumn UniqueName="PolicyName" DataField="PolicyName" SortExpression="PolicyName" HeaderText="Policy Name" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                                   <ItemTemplate>
            <asp:LinkButton runat="server" ID="LinkButton1" CssClass="GridHyperlink" CommandArgument='<%# Eval("PasswordPolicyID")  %>' CommandName="EditPolicy"><%# System.Web.HttpUtility.HtmlEncode(Eval("PolicyName")) %></asp:LinkButton>
            &nbsp;<asp:Image runat="server" ImageAlign="AbsBottom" id="BalloonHelp" ImageUrl="~/images/comment.png" ToolTip='<%# System.Web.HttpUtility.HtmlEncode(Eval("PolicyDescription")) %>' />
            </ItemTemplate>   
                                </telerik:GridTemplateColumn>

                                <telerik:GridTemplateColumn DataField="MinimumLowerCaseCharacters" UniqueName="MinimumLowerCaseCharacters" HeaderText="Min Lowercase" DataType="System.Int16" ShowSortIcon="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                                    <ItemStyle/>
                                    <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("MinimumLowerCaseCharacters")) %></ItemTemplate>
                                </telerik:GridTemplateColumn>

                                <telerik:GridTemplateColumn DataField="MinimumUpperCaseCharacters" UniqueName="MinimumUpperCaseCharacters" HeaderText="Min Uppercase" DataType="System.Int16" ShowSortIcon="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                                    <ItemStyle/>
                                    <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("MinimumUpperCaseCharacters")) %></ItemTemplate>
                                </telerik:GridTemplateColumn>

                                <telerik:GridTemplateColumn DataField="MinimumNumericCharacters" UniqueName="MinimumNumericCharacters" HeaderText="Min Numerics" DataType="System.Int16" ShowSortIcon="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                                    <ItemStyle/>
                                    <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("MinimumNumericCharacters")) %></ItemTemplate>
                                </telerik:GridTemplateColumn>

                                <telerik:GridTemplateColumn DataField="MinimumSymbolCharacters" UniqueName="MinimumSymbolCharacters" HeaderText="Min Symbols" DataType="System.Int16" ShowSortIcon="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                                    <ItemStyle/>
                                    <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("MinimumSymbolCharacters")) %></ItemTemplate>
                                </telerik:GridTemplateColumn>

                                <telerik:GridTemplateColumn DataField="PreferredPasswordLength" UniqueName="PreferredPasswordLength" HeaderText="Preferred Length" DataType="System.Int16" ShowSortIcon="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                                    <ItemStyle/>
                                    <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("PreferredPasswordLength")) %></ItemTemplate>
                                </telerik:GridTemplateColumn>

                                <telerik:GridTemplateColumn DataField="RequiresUpperAndLowerCase" UniqueName="RequiresUpperAndLowerCase" HeaderText="Requires Upper/Lower" DataType="System.String" ShowSortIcon="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                                    <ItemStyle/>
                                    <ItemTemplate><asp:Image runat="server"  ID="Image1" BorderWidth="0" Style="vertical-align: middle;"  ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "RequiresUpperAndLowerCase") = "True", "/images/yes.png", "~/images/no.png") %>' />
        </ItemTemplate>
                                </telerik:GridTemplateColumn>

                            </Columns>

                    <NestedViewSettings DataSourceID="SqlDataSource2">
                                <ParentTableRelation>
                                    <telerik:GridRelationFields DetailKeyField="PasswordPolicyID" MasterKeyField="PasswordPolicyID" />
                                </ParentTableRelation>
                    </NestedViewSettings>

                </MasterTableView>
                
         

        <GroupingSettings CaseSensitive="False" />
        <ClientSettings EnableRowHoverStyle="true" AllowRowsDragDrop="true">
            <Selecting AllowRowSelect="True" EnableDragToSelectRows="false"></Selecting>
            <Resizing AllowResizeToFit="True" AllowColumnResize="True" AllowRowResize="false" ResizeGridOnColumnResize="false" ClipCellContentOnResize="false" EnableRealTimeResize="false"></Resizing>
        </ClientSettings>
        <FilterMenu Skin="Metro" EnableTheming="True">
            <CollapseAnimation Duration="200" Type="OutQuint" />
        </FilterMenu>
                
    </Telerik:RadGrid>
 <asp:SqlDataSource runat="server" ID="SqlDataSource2" ProviderName="System.Data.SqlClient" ConnectionString="<%$ ConnectionStrings:PasswordstateConnectionString %>"
        SelectCommand="SELECT PR_PasswordPolicies.PasswordPolicyID, PR_UserAccounts.UserID, COALESCE(PR_UserAccounts.FirstName, '') + ' ' + COALESCE(PR_UserAccounts.Surname, '') AS Name FROM [PR_UserAccounts] INNER JOIN [PR_PasswordPoliciesACL] ON PR_PasswordPoliciesACL.UserID = PR_UserAccounts.UserID INNER JOIN [PR_PasswordPolicies] ON PR_PasswordPolicies.PasswordPolicyID = PR_PasswordPoliciesACL.PasswordPolicyID WHERE PR_PasswordPolicies.PasswordPolicyID = @PasswordPolicyID UNION SELECT PR_PasswordPolicies.PasswordPolicyID, '' AS UserID, PR_SecurityGroups.SecurityGroupName As Name FROM [PR_SecurityGroups] INNER JOIN [PR_PasswordPoliciesACL] ON PR_PasswordPoliciesACL.SecurityGroupID = PR_SecurityGroups.SecurityGroupID INNER JOIN [PR_PasswordPolicies] ON PR_PasswordPolicies.PasswordPolicyID = PR_PasswordPoliciesACL.PasswordPolicyID WHERE PR_PasswordPolicies.PasswordPolicyID = @PasswordPolicyID UNION SELECT PR_PasswordPolicies.PasswordPolicyID, '0' AS UserID, 'All Users & Security Groups' As Name FROM [PR_PasswordPolicies] INNER JOIN [PR_PasswordPoliciesACL] ON PR_PasswordPolicies.PasswordPolicyID = PR_PasswordPoliciesACL.PasswordPolicyID  WHERE PR_PasswordPoliciesACL.UserID = '0' AND PR_PasswordPoliciesACL.SecurityGroupID = 0 AND PR_PasswordPolicies.PasswordPolicyID = @PasswordPolicyID ORDER BY Name">
        <SelectParameters>
            <asp:Parameter Name="PasswordPolicyID" />
        </SelectParameters>
    </asp:SqlDataSource>
    <div style="margin-top: 8px;">
    <asp:LinkButton runat="server" ID="AddButton" CssClass="stLink"  CausesValidation="false" ToolTip="Add a new Password Policy">Add</asp:LinkButton>&nbsp;|&nbsp;
    <div id="GridActions" runat="server" style="display:inline;">
        <telerik:RadComboBox runat="server" ID="GridActionsComboBox" Skin="Metro" Width="160px" AutoPostBack="true" OnClientSelectedIndexChanging="GridActionsIndexChanging">
            <Items>
                <telerik:RadComboBoxItem runat="server" Text="Grid Layout Actions..." Font-Italic="true" />
                <telerik:RadComboBoxItem runat="server" Text="Save Grid Layout" Value="Save" ImageUrl="/images/black-save-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 10 Records" Value="10" ImageUrl="/images/black-bars-10-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 20 Records" Value="20" ImageUrl="/images/black-bars-20-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 30 Records" Value="30" ImageUrl="/images/black-bars-30-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 40 Records" Value="40" ImageUrl="/images/black-bars-40-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 50 Records" Value="50" ImageUrl="/images/black-bars-50-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to All Records" Value="0" ImageUrl="/images/black-bars-all-16.png" />
            </Items>
        </telerik:RadComboBox>
    </div>
    </div>
    </div>
            </div>
    </telerik:RadAjaxPanel>
    </div>
    
    </form>
</body>
</html>
