' Stand-in for the Telerik ASP.NET AJAX controls (Telerik.Web.UI): the grid, written from what the page calls.
' It binds on every request before postback events, then filters, sorts and pages a DataTable into plain table rows.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Enum GridItemType
        Item
        NestedView
    End Enum

    Public MustInherit Class GridColumn
        Public Property UniqueName As String = ""
        Public Property HeaderText As String = ""
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn
        Public Property DataField As String = ""
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn

        <TemplateContainer(GetType(GridDataItem)), PersistenceMode(PersistenceMode.InnerProperty)>
        Public Property ItemTemplate As ITemplate
    End Class

    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Public Property ItemIndex As Integer
        Public Property ItemType As GridItemType
        Public Property OwnerTableView As GridTableView
        Public Property DataItem As Object Implements IDataItemContainer.DataItem

        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property
    End Class

    Public Class GridDataItem
        Inherits GridItem

        Friend ReadOnly ColumnCells As New Dictionary(Of String, TableCell)

        Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
            Get
                Return ColumnCells(columnUniqueName)
            End Get
        End Property

        Public Function GetDataKeyValue(keyName As String) As Object
            Return OwnerTableView.DataKeyValues(ItemIndex)(keyName)
        End Function
    End Class

    Public Class GridNestedViewItem
        Inherits GridItem
        Public Property ParentItem As GridDataItem
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs

        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As GridItem
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>The filter functions the grid offers; the page may remove some before Init.</summary>
    Public Class GridFilterMenu
        Public ReadOnly Property Items As New List(Of RadMenuItem)

        Public Sub New()
            For Each name As String In {"NoFilter", "Contains", "DoesNotContain", "StartsWith", "EndsWith", "EqualTo", "NotEqualTo", "GreaterThan", "LessThan",
                                        "GreaterThanOrEqualTo", "LessThanOrEqualTo", "Between", "NotBetween", "IsEmpty", "NotIsEmpty", "IsNull", "NotIsNull"}
                Items.Add(New RadMenuItem With {.Text = name})
            Next
        End Sub
    End Class

    <ParseChildren(True)>
    Public Class GridTableView
        Friend Owner As RadGrid

        <TypeConverter(GetType(StringArrayConverter))>
        Public Property DataKeyNames As String() = {}

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Columns As New List(Of GridColumn)

        <TemplateContainer(GetType(GridNestedViewItem)), PersistenceMode(PersistenceMode.InnerProperty)>
        Public Property NestedViewTemplate As ITemplate

        Public ReadOnly Property DataKeyValues As New List(Of Hashtable)
        Public ReadOnly Property SortExpressions As New List(Of String)
        ''' <summary>
        ''' Nothing in this stub reads this list, so adding expressions groups no rows, unlike
        ''' Telerik's RadGrid, where they group the rows.
        ''' </summary>
        Public ReadOnly Property GroupByExpressions As New List(Of String)

        Public Function GetItems(itemType As GridItemType) As GridItem()
            Return Owner.Controls.OfType(Of GridItem)().Where(Function(item) item.ItemType = itemType).ToArray()
        End Function
    End Class

    <ParseChildren(True)>
    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)

        Private RowCount As Integer

        Public Sub New()
            MasterTableView.Owner = Me
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property MasterTableView As New GridTableView
        Public ReadOnly Property FilterMenu As New GridFilterMenu
        Public Property DataSource As Object
        Public Property AllowSorting As Boolean
        Public Property AllowFilteringByColumn As Boolean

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

        Private ReadOnly Property BoundFields As IEnumerable(Of String)
            Get
                Return MasterTableView.Columns.OfType(Of GridBoundColumn)().Select(Function(column) column.DataField)
            End Get
        End Property

        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState)
            MasterTableView.SortExpressions.AddRange(CStr(ViewState("Sort")).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ViewState("Sort") = String.Join(",", MasterTableView.SortExpressions)
            Return MyBase.SaveViewState()
        End Function

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Rebind()
        End Sub

        Public Sub Rebind()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            Controls.Clear()
            MasterTableView.DataKeyValues.Clear()

            Dim view As New DataView(CType(DataSource, DataTable)) With {.Sort = String.Join(",", MasterTableView.SortExpressions)}
            Dim rows As List(Of DataRowView) = view.Cast(Of DataRowView)().Where(AddressOf PassesFilters).ToList()
            RowCount = rows.Count
            If AllowPaging Then
                CurrentPageIndex = Math.Max(0, Math.Min(CurrentPageIndex, (RowCount - 1) \ PageSize))
                rows = rows.Skip(CurrentPageIndex * PageSize).Take(PageSize).ToList()
            End If
            For index As Integer = 0 To rows.Count - 1
                AddItem(index, rows(index))
            Next
        End Sub

        Private Sub AddItem(index As Integer, row As DataRowView)
            Dim keys As New Hashtable
            For Each name As String In MasterTableView.DataKeyNames
                keys(name) = row(name)
            Next
            MasterTableView.DataKeyValues.Add(keys)

            Dim item As New GridDataItem With {.ID = "i" & index, .ItemIndex = index, .OwnerTableView = MasterTableView, .DataItem = row, .EnableViewState = False}
            Controls.Add(item)
            Dim nested As GridNestedViewItem = Nothing
            If MasterTableView.NestedViewTemplate IsNot Nothing Then
                nested = New GridNestedViewItem With {.ID = "n" & index, .ItemIndex = index, .ItemType = GridItemType.NestedView, .OwnerTableView = MasterTableView,
                                                      .DataItem = row, .ParentItem = item, .EnableViewState = False}
                Controls.Add(nested)
                Dim expand As New HyperLink With {.Text = "+", .NavigateUrl = "#"}
                expand.Attributes("onclick") = String.Format("var r=document.getElementById('{0}');r.style.display=r.style.display=='none'?'':'none';return false;", nested.ClientID)
                AddCell(item, "ExpandColumn").Controls.Add(expand)
            End If

            For Each column As GridColumn In MasterTableView.Columns
                If TypeOf column Is GridBoundColumn Then
                    Dim field As String = CType(column, GridBoundColumn).DataField
                    AddCell(item, If(column.UniqueName <> "", column.UniqueName, field)).Text = HttpUtility.HtmlEncode(row(field).ToString())
                Else
                    CType(column, GridTemplateColumn).ItemTemplate.InstantiateIn(AddCell(item, column.UniqueName))
                End If
            Next
            item.DataBind()
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))

            If nested IsNot Nothing Then
                nested.Style("display") = "none"
                Dim cell As New TableCell With {.ColumnSpan = MasterTableView.Columns.Count + 1}
                nested.Cells.Add(cell)
                MasterTableView.NestedViewTemplate.InstantiateIn(cell)
                nested.DataBind()
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(nested))
            End If
        End Sub

        Private Shared Function AddCell(item As GridDataItem, uniqueName As String) As TableCell
            Dim cell As New TableCell
            item.Cells.Add(cell)
            item.ColumnCells(uniqueName) = cell
            Return cell
        End Function

        Private Function PassesFilters(row As DataRowView) As Boolean
            Return BoundFields.All(Function(field) Passes(row(field), If(ViewState("FilterFn:" & field), "NoFilter"), If(ViewState("Filter:" & field), "")))
        End Function

        Private Shared Function Passes(cell As Object, filterFunction As String, value As String) As Boolean
            Dim text As String = cell.ToString()
            Dim bounds As String() = value.Split(" "c)
            Select Case filterFunction
                Case "Contains" : Return text.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0
                Case "DoesNotContain" : Return text.IndexOf(value, StringComparison.OrdinalIgnoreCase) < 0
                Case "StartsWith" : Return text.StartsWith(value, StringComparison.OrdinalIgnoreCase)
                Case "EndsWith" : Return text.EndsWith(value, StringComparison.OrdinalIgnoreCase)
                Case "EqualTo" : Return Compare(text, value) = 0
                Case "NotEqualTo" : Return Compare(text, value) <> 0
                Case "GreaterThan" : Return Compare(text, value) > 0
                Case "LessThan" : Return Compare(text, value) < 0
                Case "GreaterThanOrEqualTo" : Return Compare(text, value) >= 0
                Case "LessThanOrEqualTo" : Return Compare(text, value) <= 0
                Case "Between" : Return Compare(text, bounds.First()) >= 0 AndAlso Compare(text, bounds.Last()) <= 0
                Case "NotBetween" : Return Not Passes(cell, "Between", value)
                Case "IsEmpty" : Return text = ""
                Case "NotIsEmpty" : Return text <> ""
                Case "IsNull" : Return IsDBNull(cell)
                Case "NotIsNull" : Return Not IsDBNull(cell)
                Case Else : Return True
            End Select
        End Function

        ''' <summary>Compares as numbers when both sides are numbers, else as text.</summary>
        Private Shared Function Compare(text As String, value As String) As Integer
            Dim a, b As Double
            If Double.TryParse(text, a) AndAlso Double.TryParse(value, b) Then Return a.CompareTo(b)
            Return String.Compare(text, value, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim parts As String() = eventArgument.Split(":"c)
            Select Case parts(0)
                Case "Sort"
                    Dim sorts As List(Of String) = MasterTableView.SortExpressions
                    ' Each clicked column keeps its own entry and a repeat click only flips ASC
                    ' and DESC, so rows sort on several columns at once and never return to
                    ' unsorted. Telerik's RadGrid by default sorts on one column and clears the
                    ' sort on a third click.
                    Dim i As Integer = sorts.FindIndex(Function(s) s.StartsWith(parts(1) & " "))
                    If i < 0 Then
                        sorts.Add(parts(1) & " ASC")
                    Else
                        sorts(i) = parts(1) & If(sorts(i).EndsWith(" ASC"), " DESC", " ASC")
                    End If
                Case "Page"
                    CurrentPageIndex = CInt(parts(1))
                Case "Filter"
                    For Each field As String In BoundFields
                        ViewState("Filter:" & field) = Page.Request.Form(UniqueID & "$Filter$" & field)
                        ViewState("FilterFn:" & field) = Page.Request.Form(UniqueID & "$FilterFn$" & field)
                    Next
                    CurrentPageIndex = 0
            End Select
            Rebind()
        End Sub

        Private Function PostBackLink(argument As String, text As String) As String
            Return String.Format("<a href=""{0}"">{1}</a>", HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, argument)), HttpUtility.HtmlEncode(text))
        End Function

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            Dim expandColumn As String = If(MasterTableView.NestedViewTemplate IsNot Nothing, "<th></th>", "")
            writer.Write("<table id=""{0}"" class=""grid""><tr>{1}", ClientID, expandColumn)
            For Each column As GridColumn In MasterTableView.Columns
                ' Only bound columns get a sort link here, and further down a filter box. In
                ' Telerik's RadGrid, a template column can also sort and filter through its
                ' SortExpression and DataField, which this stub's GridTemplateColumn lacks.
                Dim field As String = If(TryCast(column, GridBoundColumn)?.DataField, "")
                Dim sort As String = MasterTableView.SortExpressions.Find(Function(s) s.StartsWith(field & " "))
                writer.Write("<th>{0}{1}</th>", If(AllowSorting AndAlso field <> "", PostBackLink("Sort:" & field, column.HeaderText), HttpUtility.HtmlEncode(column.HeaderText)),
                             If(field <> "" AndAlso sort IsNot Nothing, " " & sort.Substring(field.Length + 1), ""))
            Next
            writer.Write("</tr>")

            If AllowFilteringByColumn Then
                writer.Write("<tr>{0}", expandColumn.Replace("th>", "td>"))
                For Each column As GridColumn In MasterTableView.Columns
                    writer.Write("<td>")
                    If TypeOf column Is GridBoundColumn Then
                        Dim field As String = CType(column, GridBoundColumn).DataField
                        writer.Write("<input type=""text"" name=""{0}$Filter${1}"" value=""{2}"" /><select name=""{0}$FilterFn${1}"">", UniqueID, field, HttpUtility.HtmlAttributeEncode(ViewState("Filter:" & field)))
                        For Each filterItem As RadMenuItem In FilterMenu.Items
                            writer.Write("<option{0}>{1}</option>", If(filterItem.Text = CStr(ViewState("FilterFn:" & field)), " selected=""selected""", ""), filterItem.Text)
                        Next
                        writer.Write("</select>")
                    End If
                    writer.Write("</td>")
                Next
                writer.Write("<td>{0}</td></tr>", PostBackLink("Filter", "Filter"))
            End If

            RenderChildren(writer)

            If AllowPaging AndAlso RowCount > PageSize Then
                writer.Write("<tr><td colspan=""{0}"">", MasterTableView.Columns.Count + 1)
                For page As Integer = 0 To (RowCount - 1) \ PageSize
                    writer.Write(If(page = CurrentPageIndex, String.Format("<b>{0}</b> ", page + 1), PostBackLink("Page:" & page, (page + 1).ToString()) & " "))
                Next
                writer.Write("</td></tr>")
            End If
            writer.Write("</table>")
        End Sub
    End Class

End Namespace
