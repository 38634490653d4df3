' Stand-in for the Telerik Web UI controls, a commercial package that no registry here serves. Written
' from what the password policies page uses: server-side rendering and postbacks only. Telerik's
' client-side script framework is not rebuilt: client handler names in the markup are carried but not
' run, and AJAX requests are plain postbacks.
Namespace Telerik.Web
    Public Class SkinRegistrar
        Public Shared Function GetWebResourceUrl(page As Page, type As Type, name As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, name)
        End Function
    End Class
End Namespace

Namespace Telerik.Web.UI
    Public Class RadCodeBlock
        Inherits PlaceHolder
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ' Carries its AjaxSettings; requests stay plain postbacks, so it renders nothing.
    <ParseChildren(True)>
    Public Class RadAjaxManager
        Inherits WebControl
        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

    ' Takes the markup attributes that the server side has no use for.
    <ParseChildren(True)>
    Public Class MarkupObject
        Implements IAttributeAccessor

        Public Function GetAttribute(key As String) As String Implements IAttributeAccessor.GetAttribute
            Return Nothing
        End Function

        Public Sub SetAttribute(key As String, value As String) Implements IAttributeAccessor.SetAttribute
        End Sub
    End Class

    Public Class ControlItem
        Inherits MarkupObject
        Public Property Text As String
        Public Property Value As String
        Public Property ImageUrl As String
        Public Property Enabled As Boolean = True
    End Class

    Public Class RadMenuItem
        Inherits ControlItem
        Public Property PostBack As Boolean = True
        Public ReadOnly Property Items As New List(Of RadMenuItem)
    End Class

    Public Class RadComboBoxItem
        Inherits ControlItem

        Public Shadows Property Value As String
            Get
                Return If(MyBase.Value, Text)
            End Get
            Set(value As String)
                MyBase.Value = value
            End Set
        End Property
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs
        Public Property Item As RadMenuItem
    End Class

    ' Renders every item; an enabled item that posts back is a link whose click raises ItemClick.
    <ParseChildren(True)>
    Public Class RadMenu
        Inherits WebControl
        Implements IPostBackEventHandler
        Public ReadOnly Property Items As New List(Of RadMenuItem)
        Public Event ItemClick(sender As Object, e As RadMenuEventArgs)

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        ' Every item at any depth, in the order they are rendered; a postback names one by its place here.
        Private Iterator Function AllItems(items As List(Of RadMenuItem)) As IEnumerable(Of RadMenuItem)
            For Each item In items
                Yield item
                For Each child In AllItems(item.Items)
                    Yield child
                Next
            Next
        End Function

        Public Function FindItemByText(text As String) As RadMenuItem
            Return AllItems(Items).FirstOrDefault(Function(item) item.Text = text)
        End Function

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim index = 0
            For Each item In AllItems(Items)
                Dim link = item.Enabled AndAlso item.PostBack
                ' Items render as one flat run of divs, each child straight after its parent;
                ' Telerik's RadMenu renders nested ul and li lists instead.
                writer.Write("<div>" & If(link, "<a href=""" & Page.ClientScript.GetPostBackClientHyperlink(Me, index.ToString()) & """>", If(item.Enabled, "<span>", "<span style=""color:gray"">")))
                If item.ImageUrl <> "" Then writer.Write("<img src=""" & ResolveUrl(item.ImageUrl) & """ /> ")
                writer.Write(HttpUtility.HtmlEncode(item.Text) & If(link, "</a>", "</span>") & "</div>")
                index += 1
            Next
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim item = AllItems(Items).ElementAt(CInt(eventArgument))
            If item.Enabled AndAlso item.PostBack Then RaiseEvent ItemClick(Me, New RadMenuEventArgs With {.Item = item})
        End Sub
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    ' A select whose changed selection raises SelectedIndexChanged.
    <ParseChildren(True)>
    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler
        Public ReadOnly Property Items As New List(Of RadComboBoxItem)
        Public Property AutoPostBack As Boolean
        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        Private Property SelectedIndex As Integer
            Get
                Return If(ViewState("SelectedIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Public Property SelectedValue As String
            Get
                Return Items(SelectedIndex).Value
            End Get
            Set(value As String)
                SelectedIndex = Items.FindIndex(Function(item) item.Value = value)
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                ' This stub renders a native select; Telerik's RadComboBox renders a div with a
                ' text input and its own drop-down list.
                Return HtmlTextWriterTag.Select
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For index = 0 To Items.Count - 1
                writer.Write(String.Format("<option value=""{0}""{1}>{2}</option>", HttpUtility.HtmlAttributeEncode(Items(index).Value), If(index = SelectedIndex, " selected", ""), HttpUtility.HtmlEncode(Items(index).Text)))
            Next
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim index = Items.FindIndex(Function(item) item.Value = postCollection(postDataKey))
            If index < 0 OrElse index = SelectedIndex Then Return False
            SelectedIndex = index
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub
    End Class

    Public Enum GridItemType
        Item
        NestedView
    End Enum

    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer
        Public Property OwnerTableView As GridTableView
        Public Property ItemType As GridItemType
        Public Property ItemIndex As Integer
        Public Property DataItem As Object

        Public ReadOnly Property OwnerGridID As String
            Get
                Return OwnerTableView.Owner.ClientID
            End Get
        End Property
    End Class

    Public Class GridEditableItem
        Inherits GridItem

        Public Function GetDataKeyValue(keyName As String) As Object
            Return OwnerTableView.DataKeyValues(ItemIndex)(keyName)
        End Function
    End Class

    Public Class GridDataItem
        Inherits GridEditableItem

        ' A column's cell by its UniqueName; the first cell, "ExpandColumn", holds the nested view's expander.
        Default Public ReadOnly Property Item(uniqueName As String) As TableCell
            Get
                Return Cells(If(uniqueName = "ExpandColumn", 0, OwnerTableView.Columns.FindIndex(Function(column) column.UniqueName = uniqueName) + 1))
            End Get
        End Property
    End Class

    Public Class GridNestedViewItem
        Inherits GridItem
        Public Property ParentItem As GridDataItem

        ' Its data-bound controls bind with the row, and again at PreRender where they must: the nested view's
        ' data source selects this row's details both times.
        Protected Overrides Sub OnPreRender(e As EventArgs)
            OwnerTableView.Owner.DetailsItem = Me
            MyBase.OnPreRender(e)
        End Sub
    End Class

    Public Class GridColumn
        Inherits MarkupObject
        Public Property HeaderText As String
        Public Property UniqueName As String
        Public Property Visible As Boolean = True
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn
        <TemplateContainer(GetType(GridDataItem))>
        Public Property ItemTemplate As ITemplate
    End Class

    ' The row's drag handle.
    Public Class GridDragDropColumn
        Inherits GridColumn
    End Class

    Public Class GridRelationFields
        Public Property MasterKeyField As String
        Public Property DetailKeyField As String
    End Class

    Public Class GridNestedViewSettings
        Inherits MarkupObject
        Public Property DataSourceID As String
        Public ReadOnly Property ParentTableRelation As New List(Of GridRelationFields)
    End Class

    Public Class GridTableView
        Inherits MarkupObject
        Friend Owner As RadGrid
        ' Comma-separated; each data row's values of these are kept in DataKeyValues by its ItemIndex.
        Public Property DataKeyNames As String
        Public ReadOnly Property DataKeyValues As New List(Of Hashtable)
        Public ReadOnly Property Columns As New List(Of GridColumn)
        <TemplateContainer(GetType(GridNestedViewItem))>
        Public Property NestedViewTemplate As ITemplate
        Public ReadOnly Property NestedViewSettings As New GridNestedViewSettings

        Public Function GetItems(itemType As GridItemType) As GridItem()
            Return Owner.Rows.OfType(Of GridItem)().Where(Function(item) item.ItemType = itemType).ToArray()
        End Function
    End Class

    Public Class GridClientSettings
        Inherits MarkupObject
        Public Property AllowRowsDragDrop As Boolean
        Public ReadOnly Property Selecting As New MarkupObject
        Public ReadOnly Property Resizing As New MarkupObject
    End Class

    Public Class GridFilterMenu
        Inherits MarkupObject
        Public ReadOnly Property CollapseAnimation As New MarkupObject
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public Property Item As GridItem
    End Class

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs
        Public Property Item As GridItem

        Public Sub New(item As GridItem, e As CommandEventArgs)
            MyBase.New(e)
            Me.Item = item
        End Sub
    End Class

    Public Class GridDragDropEventArgs
        Inherits EventArgs
        Public Property DraggedItems As List(Of GridDataItem)
        Public Property DestDataItem As GridDataItem
        ''' <summary>
        ''' This stub never sets HtmlElement, so it is always ""; in Telerik it names the HTML
        ''' element that a row is dropped onto outside the grid.
        ''' </summary>
        Public Property HtmlElement As String = ""
    End Class

    ' A table bound anew on every request before postback events are raised, so that the controls in its
    ' rows raise theirs.
    <ParseChildren(True)>
    Public Class RadGrid
        Inherits Table
        Implements INamingContainer, IPostBackEventHandler
        ''' <summary>
        ''' This stub renders the grid as a bare table; Telerik's RadGrid wraps its table in a div
        ''' with a separate header and pager.
        ''' </summary>
        Public ReadOnly Property MasterTableView As New GridTableView With {.Owner = Me}
        Public ReadOnly Property ClientSettings As New GridClientSettings
        Public ReadOnly Property GroupingSettings As New MarkupObject
        Public ReadOnly Property FilterMenu As New GridFilterMenu
        Public Property DataSource As Object
        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
        Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)
        Public Event RowDrop(sender As Object, e As GridDragDropEventArgs)

        Public Property AllowPaging As Boolean
            Get
                Return If(ViewState("AllowPaging"), False)
            End Get
            Set(value As Boolean)
                ViewState("AllowPaging") = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return If(ViewState("PageSize"), 10)
            End Get
            Set(value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return If(ViewState("CurrentPageIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("CurrentPageIndex") = value
            End Set
        End Property

        Friend DetailsItem As GridNestedViewItem

        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            Dim settings = MasterTableView.NestedViewSettings
            If settings.DataSourceID <> "" Then AddHandler DirectCast(NamingContainer.FindControl(settings.DataSourceID), SqlDataSource).Selecting, AddressOf SelectDetails
        End Sub

        ' The parameter of each DetailKeyField takes the MasterKeyField value of the row whose nested view binds.
        ' It is set on the command: a changed select parameter would make every bound nested view bind anew.
        Private Sub SelectDetails(sender As Object, e As SqlDataSourceSelectingEventArgs)
            For Each relation In MasterTableView.NestedViewSettings.ParentTableRelation
                e.Command.Parameters("@" & relation.DetailKeyField).Value = DataBinder.Eval(DetailsItem.DataItem, relation.MasterKeyField)
            Next
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' This stub raises NeedDataSource on every load; Telerik's RadGrid raises it only when
            ' it needs data, such as on first load, on Rebind or on paging, and otherwise restores
            ' rows from ViewState.
            Rebind()
        End Sub

        Public Sub Rebind()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            ' Only an IListSource, such as a DataTable or DataSet, passes this cast; a plain list
            ' or array throws InvalidCastException here, whereas Telerik's RadGrid also accepts
            ' any IEnumerable.
            Dim data = DirectCast(DataSource, ComponentModel.IListSource).GetList()
            Rows.Clear()
            MasterTableView.DataKeyValues.Clear()
            Dim header As New TableRow()
            header.Cells.Add(New TableHeaderCell())
            For Each column In MasterTableView.Columns
                Dim cell As New TableHeaderCell With {.Text = column.HeaderText, .Visible = column.Visible}
                cell.ApplyStyle(column.HeaderStyle)
                header.Cells.Add(cell)
            Next
            Rows.Add(header)
            Dim first = If(AllowPaging, CurrentPageIndex * PageSize, 0)
            For index = 0 To If(AllowPaging, Math.Min(PageSize, data.Count - first), data.Count) - 1
                AddItem(index, data(first + index))
            Next
            Dim pages = (data.Count + PageSize - 1) \ PageSize
            If AllowPaging AndAlso pages > 1 Then
                Dim pager As New TableCell With {.ColumnSpan = MasterTableView.Columns.Count + 1}
                pager.Text = String.Join(" ", Enumerable.Range(0, pages).Select(Function(p) If(p = CurrentPageIndex, CStr(p + 1), "<a href=""" & Page.ClientScript.GetPostBackClientHyperlink(Me, "Page$" & p) & """>" & (p + 1) & "</a>")))
                Rows.Add(New TableRow())
                Rows(Rows.Count - 1).Cells.Add(pager)
            End If
        End Sub

        Private Sub AddItem(index As Integer, dataItem As Object)
            Dim view = MasterTableView
            Dim keys As New Hashtable
            For Each name In view.DataKeyNames.Split(","c)
                keys(name) = DataBinder.Eval(dataItem, name)
            Next
            view.DataKeyValues.Add(keys)
            Dim item As New GridDataItem With {.ID = "i" & index, .OwnerTableView = view, .ItemIndex = index, .DataItem = dataItem}
            Dim expand As New TableCell
            item.Cells.Add(expand)
            For Each column In view.Columns
                Dim cell As New TableCell With {.Visible = column.Visible}
                cell.ApplyStyle(column.ItemStyle)
                If TypeOf column Is GridTemplateColumn Then
                    DirectCast(column, GridTemplateColumn).ItemTemplate.InstantiateIn(cell)
                ElseIf ClientSettings.AllowRowsDragDrop Then
                    cell.Text = "&#8801;"
                    cell.Attributes("draggable") = "true"
                    cell.Attributes("ondragstart") = "event.dataTransfer.setData('text','" & index & "')"
                End If
                item.Cells.Add(cell)
            Next
            If ClientSettings.AllowRowsDragDrop Then
                item.Attributes("ondragover") = "event.preventDefault()"
                item.Attributes("ondrop") = Page.ClientScript.GetPostBackEventReference(Me, "@").Replace("'@'", "event.dataTransfer.getData('text')+'," & index & "'")
            End If
            Rows.Add(item)
            item.DataBind()
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs With {.Item = item})
            If view.NestedViewTemplate Is Nothing Then Return

            Dim nested As New GridNestedViewItem With {.ID = "n" & index, .OwnerTableView = view, .ItemType = GridItemType.NestedView, .ItemIndex = index, .DataItem = dataItem, .ParentItem = item}
            nested.Style("display") = "none"
            nested.Cells.Add(New TableCell With {.ColumnSpan = view.Columns.Count + 1})
            view.NestedViewTemplate.InstantiateIn(nested.Cells(0))
            Rows.Add(nested)
            DetailsItem = nested
            nested.DataBind()
            expand.Controls.Add(New LiteralControl("<a href=""#"" onclick=""var row = this.parentNode.parentNode.nextElementSibling; row.style.display = row.style.display ? '' : 'none'; return false"">+</a>"))
        End Sub

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            If TypeOf args IsNot CommandEventArgs Then Return False
            RaiseEvent ItemCommand(Me, New GridCommandEventArgs(DirectCast(source, Control).NamingContainer, args))
            Return True
        End Function

        ' "Page$N" shows page N; "dragged,destination" is a row dropped onto another by their ItemIndex.
        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            If eventArgument.StartsWith("Page$") Then
                CurrentPageIndex = CInt(eventArgument.Substring(5))
                Rebind()
            Else
                Dim items = MasterTableView.GetItems(GridItemType.Item)
                Dim indexes = eventArgument.Split(","c)
                ' DraggedItems always holds exactly one row in this stub; Telerik's RadGrid passes
                ' every selected row when several are dragged together.
                RaiseEvent RowDrop(Me, New GridDragDropEventArgs With {.DraggedItems = New List(Of GridDataItem) From {items(CInt(indexes(0)))}, .DestDataItem = items(CInt(indexes(1)))})
            End If
        End Sub
    End Class
End Namespace
