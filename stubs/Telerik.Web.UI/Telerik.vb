' Stand-in for Telerik UI for ASP.NET AJAX: only the types and members that recordedsessions.aspx
' and its code-behind use, rendered as plain HTML (no skins, sorting, filtering or AJAX updates).
Namespace Global.Telerik.Web
    Public Class SkinRegistrar
        Public Shared Function GetWebResourceUrl(page As Page, type As Type, name As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, name)
        End Function
    End Class
End Namespace

' Keeps the markup attributes that a non-control item has no property for.
Public Class MarkupItem
    Implements IAttributeAccessor
    Private ReadOnly attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Function GetAttribute(key As String) As String Implements IAttributeAccessor.GetAttribute
        Return If(attributes.ContainsKey(key), attributes(key), Nothing)
    End Function

    Public Sub SetAttribute(key As String, value As String) Implements IAttributeAccessor.SetAttribute
        attributes(key) = value
    End Sub
End Class

Public Class ControlItem
    Inherits MarkupItem
    Public Property Text As String = ""
    Public Property Value As String = ""
    Public Property ImageUrl As String
End Class

Public Class RadComboBoxItem
    Inherits ControlItem
End Class

Public Class RadMenuItem
    Inherits ControlItem
    Public ReadOnly Property Items As New List(Of RadMenuItem)
End Class

Public Class RadCodeBlock
    Inherits Control
End Class

Public Class RadScriptManager
    Inherits Control
    Public Property AsyncPostBackTimeout As Integer
End Class

Public Class RadAjaxManager
    Inherits Control
    Public Property AsyncPostBackTimeout As Integer
    Public Property AjaxSettings As ITemplate
    Public ReadOnly Property ResponseScripts As New List(Of String)

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        For Each script In ResponseScripts
            writer.Write("<script type=""text/javascript"">" & script & "</script>")
        Next
    End Sub
End Class

Public Class RadAjaxPanel
    Inherits Panel
End Class

Friend Module ClientEvents
    ' Calls the page's own client handler with the members it uses; posts back unless it cancelled.
    Function ClientCall(control As Control, handler As String, text As String, value As String, argument As String) As String
        ' The page's client handler receives objects that offer only findItemByValue, get_item and
        ' set_cancel, unlike Telerik, which passes its full client-side sender and event
        ' arguments.
        control.Page.ClientScript.RegisterStartupScript(GetType(ClientEvents), "radFire", "function radFire(h,t,v){var c=false;if(h)window[h]({findItemByValue:function(){return{close:function(){}}}}," &
            "{get_item:function(){return{get_text:function(){return t},get_value:function(){return v}}},set_cancel:function(x){c=x}});return !c}", True)
        Return String.Format("if(radFire('{0}',{1},{2})){3}", handler, text, value, control.Page.ClientScript.GetPostBackEventReference(control, argument))
    End Function

    Function ImageTag(control As Control, url As String) As String
        Return If(String.IsNullOrEmpty(url), "", "<img src=""" & control.ResolveUrl(url) & """ />")
    End Function
End Module

Public Class RadMenuEventArgs
    Inherits EventArgs
    Public Property Item As RadMenuItem
End Class

Public Class RadMenu
    Inherits WebControl
    Implements IPostBackEventHandler
    Public Property OnClientItemClicking As String
    Public ReadOnly Property Items As New List(Of RadMenuItem)
    Public Property ExpandAnimation As ITemplate
    Public Property CollapseAnimation As ITemplate
    Public Event ItemClick(sender As Object, e As RadMenuEventArgs)

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        For i = 0 To Items.Count - 1
            ' A top-level item renders only as its image, with no text and no link, and only its
            ' child items can be clicked, unlike Telerik's RadMenu, where top-level items show
            ' their text and respond to clicks.
            writer.Write(ImageTag(Me, Items(i).ImageUrl))
            For j = 0 To Items(i).Items.Count - 1
                Dim item = Items(i).Items(j)
                writer.Write("<a href=""#"" onclick=""" & ClientCall(Me, OnClientItemClicking, "'" & item.Text & "'", "'" & item.Value & "'", i & ":" & j) &
                             ";return false"">" & ImageTag(Me, item.ImageUrl) & HttpUtility.HtmlEncode(item.Text) & "</a> ")
            Next
        Next
    End Sub

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim path = eventArgument.Split(":"c)
        RaiseEvent ItemClick(Me, New RadMenuEventArgs With {.Item = Items(path(0)).Items(path(1))})
    End Sub
End Class

Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
    Public Property Value As String
End Class

Public Class RadComboBox
    Inherits WebControl
    Implements IPostBackEventHandler
    Public Property OnClientSelectedIndexChanging As String
    Public ReadOnly Property Items As New List(Of RadComboBoxItem)
    Public Property SelectedIndex As Integer
    Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<select name=""" & UniqueID & "$Input"" onchange=""" & ClientCall(Me, OnClientSelectedIndexChanging, "this.options[this.selectedIndex].text", "this.value", "") &
                     ";else this.selectedIndex=" & SelectedIndex & """>")
        For i = 0 To Items.Count - 1
            writer.Write("<option value=""" & Items(i).Value & """" & If(i = SelectedIndex, " selected", "") & ">" & HttpUtility.HtmlEncode(Items(i).Text) & "</option>")
        Next
        writer.Write("</select>")
    End Sub

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim value = Page.Request.Form(UniqueID & "$Input")
        SelectedIndex = Items.FindIndex(Function(item) item.Value = value)
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs With {.Value = value})
    End Sub
End Class

Public Class GridColumn
    Inherits MarkupItem
    Public Property DataField As String
    Public Property HeaderText As String
    Public Property Visible As Boolean = True
End Class

Public Class GridTemplateColumn
    Inherits GridColumn
    <TemplateContainer(GetType(GridDataItem))>
    Public Property ItemTemplate As ITemplate
End Class

''' <summary>
''' Adds nothing to GridColumn, so its cells show the value's default text and a date format given
''' in markup has no effect, unlike Telerik, which applies the column's format.
''' </summary>
Public Class GridDateTimeColumn
    Inherits GridColumn
End Class

Public Class GridTableView
    Inherits MarkupItem
    Public Property DataKeyNames As String = ""
    Public ReadOnly Property Columns As New List(Of GridColumn)
End Class

Public Class GridDataItem
    Inherits TableRow
    Implements INamingContainer, IDataItemContainer
    Public Property DataItem As Object Implements IDataItemContainer.DataItem
    Public Property ItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex

    Public Function GetDataKeyValue(keyName As String) As Object
        Return ViewState(keyName)
    End Function

    Friend Sub Bind(data As Object, keyNames As String)
        DataItem = data
        For Each key In keyNames.Split(","c)
            ViewState(key.Trim()) = DataBinder.Eval(data, key.Trim())
        Next
        DataBind()
    End Sub
End Class

Public Class GridCommandEventArgs
    Inherits CommandEventArgs

    Public Sub New(e As CommandEventArgs)
        MyBase.New(e)
    End Sub
End Class

Public Class RadGrid
    Inherits WebControl
    Implements INamingContainer, IPostBackEventHandler
    Public Property PageSize As Integer = 10
    Public Property AllowPaging As Boolean
    Public Property CurrentPageIndex As Integer
    Public Property DataSource As Object
    Public ReadOnly Property MasterTableView As New GridTableView
    ''' <summary>
    ''' ClientSettings, GroupingSettings and FilterMenu are accepted from markup but never read, so
    ''' none of those settings take effect, unlike Telerik, which applies them.
    ''' </summary>
    Public Property ClientSettings As ITemplate
    Public Property GroupingSettings As ITemplate
    Public Property FilterMenu As ITemplate
    Public Event NeedDataSource(sender As Object, e As EventArgs)
    Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)
    Private rowCount, pageCount As Integer

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Table)
    End Sub

    Private ReadOnly Property VisibleColumns As IEnumerable(Of GridColumn)
        Get
            Return MasterTableView.Columns.Where(Function(column) column.Visible)
        End Get
    End Property

    Protected Overrides Function SaveViewState() As Object
        Return New Object() {MyBase.SaveViewState(), PageSize, AllowPaging, CurrentPageIndex, rowCount, pageCount}
    End Function

    Protected Overrides Sub LoadViewState(state As Object)
        MyBase.LoadViewState(state(0))
        PageSize = state(1) : AllowPaging = state(2) : CurrentPageIndex = state(3) : rowCount = state(4) : pageCount = state(5)
    End Sub

    ' Binds on the first visit; on a postback rebuilds the rows from view state so that their controls raise their events.
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If Page.IsPostBack Then CreateRows(Nothing) Else Rebind()
    End Sub

    Public Sub Rebind()
        RaiseEvent NeedDataSource(Me, EventArgs.Empty)
        Dim rows = CType(If(TypeOf DataSource Is IListSource, CType(DataSource, IListSource).GetList(), DataSource), IEnumerable).Cast(Of Object)().ToList()
        Dim size = If(AllowPaging, PageSize, Math.Max(rows.Count, 1))
        pageCount = Math.Max(1, (rows.Count + size - 1) \ size)
        CurrentPageIndex = Math.Min(CurrentPageIndex, pageCount - 1)
        ClearChildViewState()
        CreateRows(rows.Skip(CurrentPageIndex * size).Take(size).ToList())
    End Sub

    Private Sub CreateRows(data As List(Of Object))
        Controls.Clear()
        If data IsNot Nothing Then rowCount = data.Count
        For i = 0 To rowCount - 1
            Dim item As New GridDataItem With {.ID = "r" & i, .ItemIndex = i}
            Controls.Add(item)
            For Each column In VisibleColumns
                Dim cell As New TableCell
                item.Cells.Add(cell)
                If TypeOf column Is GridTemplateColumn Then
                    CType(column, GridTemplateColumn).ItemTemplate.InstantiateIn(cell)
                ElseIf data IsNot Nothing Then
                    cell.Text = DataBinder.Eval(data(i), column.DataField, "{0}")
                End If
            Next
            If data IsNot Nothing Then item.Bind(data(i), MasterTableView.DataKeyNames)
        Next
    End Sub

    Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
        If TypeOf args Is CommandEventArgs Then RaiseEvent ItemCommand(Me, New GridCommandEventArgs(args))
        Return True
    End Function

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        CurrentPageIndex = eventArgument
        Rebind()
    End Sub

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        writer.Write("<tr>")
        For Each column In VisibleColumns
            writer.Write("<th>" & HttpUtility.HtmlEncode(column.HeaderText) & "</th>")
        Next
        writer.Write("</tr>")
        RenderChildren(writer)
        If pageCount < 2 Then Return
        writer.Write("<tr><td colspan=""" & VisibleColumns.Count() & """>Page:")
        For i = 0 To pageCount - 1
            writer.Write(If(i = CurrentPageIndex, " <b>" & (i + 1) & "</b>", " <a href=""" & Page.ClientScript.GetPostBackClientHyperlink(Me, i) & """>" & (i + 1) & "</a>"))
        Next
        writer.Write("</td></tr>")
    End Sub
End Class
