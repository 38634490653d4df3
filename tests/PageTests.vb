' Drives the page over HTTP as a browser does, on the host that the README's test command starts.
Public Class PageTests
    ''' <summary>
    ''' Four folders up from the test binaries is the repository root, which holds
    ''' src/App_Data/portal.db and src/web.config.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' The PORT environment variable overrides the default port 8080, so the tests must be pointed
    ''' at the same port the host listens on.
    ''' </summary>
    Private Shared ReadOnly Address As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/admin/passwordresetportal/passwordpolicies/default.aspx"
    ''' <summary>
    ''' Redirects are not followed, so tests can read a 302 and its Location header instead of the
    ''' page it leads to.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})

    Public Sub New()
        ' xUnit creates a new PageTests for each test, so every test starts with policy 1 alone at
        ' order 1, plus policies 2 and 3 whose last values, 2 and 3, give the order 1,2,3 that the
        ' tests expect.
        Query("DELETE FROM PR_PasswordPolicies WHERE PasswordPolicyID > 1; DELETE FROM PR_PasswordPoliciesACL; DELETE FROM GridSettings; DELETE FROM PR_UserAccounts; DELETE FROM PR_SecurityGroups; UPDATE PR_PasswordPolicies SET PolicyOrder = 1; " &
              "INSERT INTO PR_PasswordPolicies VALUES (2, 'Strong & Long', 'For admins', 2, 3, 4, 5, 16, 0, 2), (3, 'Third', '', 1, 1, 1, 1, 10, 1, 3)")
    End Sub

    ' The first column of the result, joined by commas.
    Private Shared Function Query(sql As String) As String
        ' The test reads and writes the same SQLite file as the site, so changes made here show on
        ' the next request.
        Using connection As New SqliteConnection("Data Source=" & Root & "/src/App_Data/portal.db")
            connection.Open()
            Dim command = connection.CreateCommand()
            command.CommandText = sql
            Dim values As New List(Of String)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    values.Add(reader(0).ToString())
                End While
            End Using
            Return String.Join(",", values)
        End Using
    End Function

    Private Shared Sub AddPoliciesUpTo(last As Integer)
        ' The recursive CTE counts i from 4 up to last, each row taking order i; for example, last
        ' = 11 adds policies 4 to 11, eleven in all with the three from the constructor.
        Query("WITH RECURSIVE n(i) AS (SELECT 4 UNION ALL SELECT i + 1 FROM n WHERE i < " & last & ") INSERT INTO PR_PasswordPolicies SELECT i, 'Policy ' || i, '', 1, 1, 1, 1, 8, 0, i FROM n")
    End Sub

    Private Function Open(Optional user As String = "admin") As HttpResponseMessage
        ' The sign-in module keeps only the name before the colon, so the password text can be
        ' anything.
        client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(user & ":any password")))
        Return client.GetAsync(Address).Result
    End Function

    ' Posts the form back with its hidden fields, the event's target and argument, and fields given as name, value.
    Private Function PostBack(page As HttpResponseMessage, target As String, argument As String, ParamArray fields() As String) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String)
        ' The pattern depends on ASP.NET writing hidden inputs as type, name, id, value; values
        ' are decoded because FormUrlEncodedContent encodes them again.
        For Each field As Match In Regex.Matches(Text(page), "<input type=""hidden"" name=""([^""]+)"" id=""[^""]+"" value=""([^""]*)""")
            form(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        ' Fields come in name and value pairs; an odd count throws IndexOutOfRangeException on the
        ' last name.
        For index = 0 To fields.Length - 1 Step 2
            form(fields(index)) = fields(index + 1)
        Next
        Return client.PostAsync(Address, New FormUrlEncodedContent(form)).Result
    End Function

    Private Shared Function Text(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Private Shared Function PolicyNames(response As HttpResponseMessage) As String
        ' Names are taken from the GridHyperlink anchors still HTML-encoded, which is why the
        ' expected strings carry &amp;.
        Return String.Join(",", Regex.Matches(Text(response), "class=""GridHyperlink"" href=""[^""]*"">([^<]*)<").Cast(Of Match)().Select(Function(name) name.Groups(1).Value))
    End Function

    <Fact>
    Public Sub ListsThePoliciesInTheirOrderWithTheirColumnsAndStyling()
        Query("UPDATE PR_PasswordPolicies SET PolicyOrder = 4 WHERE PasswordPolicyID = 1")
        Dim page = Open()
        Assert.Equal("Strong &amp; Long,Third,Default Password Policy", PolicyNames(page))
        Assert.Matches("(?s)Strong &amp; Long.*For admins.*>2</td><td align=""center"">3</td>.*>5</td>.*>16</td>.*no\.png", Text(page))
        Assert.Matches("(?s)<head>.*\.BaseColor \{ background-color: #\w+; \}.*</head>", Text(page))
    End Sub

    <Fact>
    Public Sub SendsAUserWithoutTheRoleAway()
        Query("INSERT INTO SecurityAdminRoles VALUES ('bob', 'PR Other Role')")
        Dim page = Open("bob")
        Assert.Equal(HttpStatusCode.Found, page.StatusCode)
        Assert.EndsWith("/error/nonsecurityadmin.aspx", page.Headers.Location.ToString())
    End Sub

    <Fact>
    Public Sub DisablesChangesOnAPassiveNode()
        Dim settings = Path.Combine(Root, "src/web.config"), original = File.ReadAllText(settings)
        Try
            File.WriteAllText(settings, original.Replace("key=""PassiveNode"" value=""False""", "key=""PassiveNode"" value=""True"""))
            Threading.Thread.Sleep(3000)
            Dim page = Open()
            Assert.Contains("class=""aspNetDisabled stLink_Disabled""", Text(page))
            Assert.Matches("<select name=""GridActionsComboBox""[^>]* disabled=""disabled""", Text(page))
            ' That text would be the postback link for the third menu item, Delete, so its absence
            ' means no enabled Delete link is rendered.
            Assert.DoesNotContain("RadMenu1','2'", Text(page))
            ' Dropping row 2 onto row 0 would reorder the policies if allowed, so an unchanged
            ' 1,2,3 shows the drop was refused.
            Dim dropped = PostBack(page, "RadGrid1", "2,0")
            Assert.Equal("1,2,3", Query("SELECT PasswordPolicyID FROM PR_PasswordPolicies ORDER BY PolicyOrder"))
            Assert.DoesNotContain("Successfully Reordered", Text(dropped))
        Finally
            File.WriteAllText(settings, original)
            Threading.Thread.Sleep(3000)
        End Try
    End Sub

    <Fact>
    Public Sub ExpandingAPolicyShowsWhomItAppliesTo()
        Query("INSERT INTO PR_UserAccounts VALUES ('jsmith', 'John', 'Smith'); INSERT INTO PR_SecurityGroups VALUES (7, 'Help Desk'); " &
              "INSERT INTO PR_PasswordPoliciesACL VALUES (2, 'jsmith', NULL), (2, NULL, 7), (3, '0', 0)")
        Dim page = Text(Open())
        ' RadGrid1_n1 is the nested row of policy 2 (ItemIndex 1); its group entry comes before
        ' its user entry, and both sit before policy 3's nested row.
        Assert.Matches("(?s)id=""RadGrid1_n1"".*Help Desk\s*\(AD Security Group\).*John Smith\s*\(jsmith\).*id=""RadGrid1_n2""", page)
        ' Policy 3's single ACL row ('0', 0) lists as all users and groups, and none of policy 2's
        ' entries leak into it.
        Assert.Matches("(?s)id=""RadGrid1_n2""((?!jsmith).)*All Users &amp; Security Groups", page)
        Assert.Matches("(?s)<tr id=""RadGrid1_i1"".*?<a href=""#"" onclick=", page)
    End Sub

    <Fact>
    Public Sub ClickingAPolicyNameOpensItsEditPage()
        ' Row controls are named "i" plus ItemIndex, so i1 is policy 2 in the starting order.
        Dim clicked = PostBack(Open(), "RadGrid1$i1$LinkButton1", "")
        Assert.EndsWith("/edit.aspx?PasswordPolicyID=2", clicked.Headers.Location.ToString())
    End Sub

    <Fact>
    Public Sub AddOpensTheAddPage()
        Assert.EndsWith("/add.aspx", PostBack(Open(), "AddButton", "").Headers.Location.ToString())
    End Sub

    <Fact>
    Public Sub DeletesAPolicyFromItsMenu()
        Query("INSERT INTO PR_PasswordPoliciesACL VALUES (3, '0', 0)")
        ' Row i2 is policy 3; argument "2" is the third menu item in render order, and the post
        ' removes both the policy and its ACL row.
        Dim deleted = PostBack(Open(), "RadGrid1$i2$RadMenu1", "2")
        Assert.Equal("Default Password Policy,Strong &amp; Long", PolicyNames(deleted))
        Assert.Equal("", Query("SELECT PasswordPolicyID FROM PR_PasswordPoliciesACL"))
    End Sub

    <Fact>
    Public Sub TheDefaultPolicyCannotBeDeleted()
        Dim page = Open()
        ' The default policy's Delete item is rendered disabled, so posting its index anyway must
        ' leave all three policies.
        Assert.Matches("(?s)RadGrid1_i0_RadMenu1.*?<span style=""color:gray""><img [^>]*> Delete Policy</span>", Text(page))
        PostBack(page, "RadGrid1$i0$RadMenu1", "2")
        Assert.Equal("1,2,3", Query("SELECT PasswordPolicyID FROM PR_PasswordPolicies"))
    End Sub

    <Fact>
    Public Sub ApplyPolicyToUsersOpensThePermissionsPage()
        Dim clicked = PostBack(Open(), "RadGrid1$i1$RadMenu1", "1")
        ' The policy name reaches the URL form-encoded, with the space as + and & as %26.
        Assert.EndsWith("/permissions.aspx?PasswordPolicyID=2&policyname=Strong+%26+Long", clicked.Headers.Location.ToString())
    End Sub

    <Fact>
    Public Sub DroppingARowSavesTheOrderUpAndDown()
        ' Policy 3 at index 2 moves by 0 - 2 = -2 to place 0, giving 3,1,2; then "0,1" moves
        ' policy 3 from 0 to 1, giving 1,3,2.
        Dim up = PostBack(Open(), "RadGrid1", "2,0")
        Assert.Equal("3,1,2", Query("SELECT PasswordPolicyID FROM PR_PasswordPolicies ORDER BY PolicyOrder"))
        Assert.Contains("displayPopupMessage('Password Policy Successfully Reordered.')", Text(up))
        PostBack(up, "RadGrid1", "0,1")
        Assert.Equal("1,3,2", Query("SELECT PasswordPolicyID FROM PR_PasswordPolicies ORDER BY PolicyOrder"))
    End Sub

    <Fact>
    Public Sub GridLayoutActionsSaveTheSizeForTheNextVisit()
        ' The saved size "2" pages two rows, so only the first two policies show.
        Query("INSERT INTO GridSettings VALUES ('admin', 'PasswordPolicies', '', '2')")
        Dim page = Open()
        Assert.Equal("Default Password Policy,Strong &amp; Long", PolicyNames(page))
        Dim saved = PostBack(page, "GridActionsComboBox", "", "GridActionsComboBox", "Save")
        Assert.Equal("2", Query("SELECT GridSize FROM GridSettings"))
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.')", Text(saved))
        ' Choosing "0" turns paging off, so all three policies show and "0" is saved.
        Dim all = PostBack(saved, "GridActionsComboBox", "", "GridActionsComboBox", "0")
        Assert.Equal("0", Query("SELECT GridSize FROM GridSettings"))
        Assert.Equal("Default Password Policy,Strong &amp; Long,Third", PolicyNames(all))
        PostBack(all, "GridActionsComboBox", "", "GridActionsComboBox", "30")
        Assert.Equal("30", Query("SELECT GridSize FROM GridSettings"))
        Query("UPDATE GridSettings SET GridSize = '0'")
        ' With the saved size "0" there is no paging, so all eleven policies show on one page.
        AddPoliciesUpTo(11)
        Assert.Equal(11, PolicyNames(Open()).Split(","c).Length)
    End Sub

    <Fact>
    Public Sub ThePagerShowsTheNextPage()
        AddPoliciesUpTo(11)
        Dim page = Open()
        ' With no saved size, paging falls to 10 rows, so 11 policies give (11 + 9) \ 10 = 2
        ' pages, and Page$1 shows only the eleventh.
        Assert.Equal(10, PolicyNames(page).Split(","c).Length)
        Assert.Equal("Policy 11", PolicyNames(PostBack(page, "RadGrid1", "Page$1")))
    End Sub
End Class
