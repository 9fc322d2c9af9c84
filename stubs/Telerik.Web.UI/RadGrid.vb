' Stand-in for Telerik's RadGrid (grid, table views, columns, items, event arguments): only the members this
' application calls. The grid renders an HTML table: header, one row per data row (declared columns plus columns
' generated from the data), each row's first detail table (bound through DetailTableDataBind, always shown when
' it has rows) and a footer. ItemDataBound is raised for the master table's items and footer. DataBind/Rebind
' bind once, just before rendering (or when Items are read), so ItemDataBound runs once per request. On postback
' the rows are rebuilt from the data kept in view state (without data-binding events), so template controls
' raise ItemCommand.
Imports System.ComponentModel

Namespace Telerik.Web.UI
    Public Enum GridItemType
        Item
        AlternatingItem
        Header
        Footer
    End Enum

    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer
        Private ReadOnly _type As GridItemType, _index As Integer
        Friend Sub New(ByVal Type As GridItemType, ByVal Index As Integer)
            _type = Type : _index = Index
        End Sub
        Public ReadOnly Property ItemType As GridItemType
            Get
                Return _type
            End Get
        End Property
        Public Property DataItem As Object
        Private ReadOnly Property IDataItemContainer_DataItem As Object Implements IDataItemContainer.DataItem
            Get
                Return DataItem
            End Get
        End Property
        Private ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
            Get
                Return _index
            End Get
        End Property
        Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal args As EventArgs) As Boolean
            If TypeOf args Is CommandEventArgs AndAlso Not TypeOf args Is GridCommandEventArgs Then
                RaiseBubbleEvent(Me, New GridCommandEventArgs(Me, args))
                Return True
            End If
            Return False
        End Function
    End Class

    Public Class GridDataItem
        Inherits GridItem
        Friend Keys As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New(ByVal Type As GridItemType, ByVal Index As Integer)
            MyBase.New(Type, Index)
        End Sub
        ' The value of a DataKeyNames field for this row.
        Public Function GetDataKeyValue(ByVal keyName As String) As Object
            Dim v As Object = Nothing
            If Keys.TryGetValue(keyName, v) Then Return v
            Return Nothing
        End Function
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As GridItem
        Friend Sub New(ByVal Item As GridItem)
            Me.Item = Item
        End Sub
    End Class

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs
        Public ReadOnly Property Item As GridItem
        Friend Sub New(ByVal Item As GridItem, ByVal e As CommandEventArgs)
            MyBase.New(e)
            Me.Item = Item
        End Sub
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsFromDetailTable As Boolean
        Friend Sub New(ByVal IsFromDetailTable As Boolean)
            Me.IsFromDetailTable = IsFromDetailTable
        End Sub
    End Class

    Public Class GridDetailTableDataBindEventArgs
        Inherits EventArgs
        Public ReadOnly Property DetailTableView As GridTableView
        Friend Sub New(ByVal View As GridTableView)
            DetailTableView = View
        End Sub
    End Class

    ' Columns. UniqueName defaults to DataField; OrderIndex sets the order (declared columns first, by position).
    Public MustInherit Class GridColumn
        Private _name As String
        Public Property UniqueName As String
            Get
                Return If(_name, "")
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property HeaderText As String
        Public Property Visible As Boolean = True
        Public Property OrderIndex As Integer
        Friend Overridable Sub InitHeader(ByVal cell As TableCell, ByVal item As GridItem)
            cell.Text = HttpUtility.HtmlEncode(If(HeaderText, UniqueName))
        End Sub
        Friend Overridable Sub InitFooter(ByVal cell As TableCell, ByVal item As GridItem)
        End Sub
        Friend MustOverride Sub InitCell(ByVal cell As TableCell, ByVal item As GridDataItem, ByVal ColIndex As Integer)
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn
        Private _field As String
        Public Property DataField As String
            Get
                Return _field
            End Get
            Set(ByVal value As String)
                _field = value
                If UniqueName = "" Then UniqueName = value
            End Set
        End Property
        Friend Overrides Sub InitHeader(ByVal cell As TableCell, ByVal item As GridItem)
            cell.Text = HttpUtility.HtmlEncode(If(HeaderText, DataField))
        End Sub
        Friend Overrides Sub InitCell(ByVal cell As TableCell, ByVal item As GridDataItem, ByVal ColIndex As Integer)
            Dim v As Object = DataBinder.GetPropertyValue(item.DataItem, DataField)
            cell.Text = HttpUtility.HtmlEncode(If(IsDBNull(v) OrElse v Is Nothing, "", CStr(v)))
        End Sub
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn
        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridItem))> Public Property ItemTemplate As ITemplate
        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridItem))> Public Property FooterTemplate As ITemplate
        Friend Overrides Sub InitFooter(ByVal cell As TableCell, ByVal item As GridItem)
            If FooterTemplate IsNot Nothing Then FooterTemplate.InstantiateIn(cell)
        End Sub
        Friend Overrides Sub InitCell(ByVal cell As TableCell, ByVal item As GridDataItem, ByVal ColIndex As Integer)
            If ItemTemplate IsNot Nothing Then ItemTemplate.InstantiateIn(cell)
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits ObjectModel.Collection(Of GridColumn)
        Public Function FindByUniqueName(ByVal UniqueName As String) As GridColumn
            Return Me.FirstOrDefault(Function(c) String.Equals(c.UniqueName, UniqueName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class GridTableViewCollection
        Inherits ObjectModel.Collection(Of GridTableView)
    End Class

    Public Class GridTableView
        Friend Grid As RadGrid, Auto As New List(Of GridColumn), Indexed As Boolean, FooterItem As GridItem
        Public Property DataSource As Object
        <TypeConverter(GetType(StringArrayConverter))> Public Property DataKeyNames As String() = New String() {}
        Public Property AutoGenerateColumns As Boolean = True
        Public Property ShowFooter As Boolean
        Public Property Name As String
        Public Property NoMasterRecordsText As String = "No records to display."
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Columns As New GridColumnCollection
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property DetailTables As New GridTableViewCollection
        Friend _items As New List(Of GridDataItem)
        Public ReadOnly Property Items As List(Of GridDataItem)
            Get
                If Grid IsNot Nothing AndAlso ParentItem Is Nothing Then Grid.BindNow()
                Return _items
            End Get
        End Property
        Public Property ParentItem As GridDataItem

        ' A view of the same settings and columns for one parent row.
        Friend Function CloneFor(ByVal Parent As GridDataItem) As GridTableView
            Dim v As GridTableView = MemberwiseClone()
            v.ParentItem = Parent : v.DataSource = Nothing : v.Auto = New List(Of GridColumn) : v.FooterItem = Nothing : v._items = New List(Of GridDataItem)
            Return v
        End Function

        Public ReadOnly Property AutoGeneratedColumns As GridColumn()
            Get
                If Grid IsNot Nothing AndAlso ParentItem Is Nothing Then Grid.PrepareColumns()
                Return Auto.ToArray()
            End Get
        End Property

        Friend ReadOnly Property AllColumns As IEnumerable(Of GridColumn)
            Get
                Return Columns.Concat(Auto).OrderBy(Function(c) c.OrderIndex)
            End Get
        End Property

        Public Function GetColumn(ByVal UniqueName As String) As GridColumn
            Dim c As GridColumn = AllColumns.FirstOrDefault(Function(x) String.Equals(x.UniqueName, UniqueName, StringComparison.OrdinalIgnoreCase))
            If c Is Nothing Then Throw New ArgumentException("No column with UniqueName '" & UniqueName & "'.")
            Return c
        End Function

        ' Numbers declared columns by position, then generates bound columns for the data's fields (kept while
        ' the fields stay the same, so OrderIndex and Visible settings last).
        Friend Sub SetupColumns(ByVal dt As DataTable)
            If Not Indexed Then
                For i As Integer = 0 To Columns.Count - 1
                    Columns(i).OrderIndex = i
                Next
                Indexed = True
            End If
            If Not AutoGenerateColumns OrElse dt Is Nothing Then Return
            Dim Names As String() = dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
            If Names.SequenceEqual(Auto.Select(Function(c) c.UniqueName)) Then Return
            SetAuto(Names)
        End Sub

        Friend Sub SetAuto(ByVal Names As IEnumerable(Of String))
            Auto.Clear()
            For Each n As String In Names
                Auto.Add(New GridBoundColumn With {.DataField = n, .OrderIndex = Columns.Count + Auto.Count})
            Next
        End Sub

        Public Sub ExportToExcel()
            Grid.Export(Me, False)
        End Sub

        Public Sub ExportToPdf()
            Grid.Export(Me, True)
        End Sub
    End Class

    Public Class GridExportSettings
        Public Property FileName As String = "RadGridExport"
        Public Property OpenInNewWindow As Boolean
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer

        Private ReadOnly _master As New GridTableView With {.Grid = Me}
        Private Pending As Boolean, Details As ArrayList, DetailPos As Integer
        Public Event NeedDataSource(ByVal sender As Object, ByVal e As GridNeedDataSourceEventArgs)
        Public Event ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs)
        Public Event ItemCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs)
        Public Event DetailTableDataBind(ByVal sender As Object, ByVal e As GridDetailTableDataBindEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property MasterTableView As GridTableView
            Get
                Return _master
            End Get
        End Property
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property ExportSettings As New GridExportSettings
        Public Property DataSource As Object
            Get
                Return _master.DataSource
            End Get
            Set(ByVal value As Object)
                _master.DataSource = value
            End Set
        End Property
        Public Property AutoGenerateColumns As Boolean
            Get
                Return _master.AutoGenerateColumns
            End Get
            Set(ByVal value As Boolean)
                _master.AutoGenerateColumns = value
            End Set
        End Property
        Public Property ShowFooter As Boolean
            Get
                Return _master.ShowFooter
            End Get
            Set(ByVal value As Boolean)
                _master.ShowFooter = value
            End Set
        End Property

        ' Rows to show: a DataTable (its DefaultView), DataView, DataSet (first table) or any list.
        Private Shared Function Rows(ByVal src As Object) As IEnumerable
            If TypeOf src Is DataSet Then src = CType(src, DataSet).Tables(0)
            If TypeOf src Is DataTable Then Return CType(src, DataTable).DefaultView
            Return If(TryCast(src, IEnumerable), New Object() {})
        End Function
        Private Shared Function Snapshot(ByVal src As Object) As DataTable
            If TypeOf src Is DataSet Then Return CType(src, DataSet).Tables(0)
            If TypeOf src Is DataView Then Return CType(src, DataView).ToTable()
            Return TryCast(src, DataTable)
        End Function

        Friend Sub PrepareColumns()
            _master.SetupColumns(Snapshot(_master.DataSource))
        End Sub

        Public Overrides Sub DataBind()
            OnDataBinding(EventArgs.Empty)
            PrepareColumns()
            Pending = True
        End Sub

        Public Sub Rebind()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs(False))
            DataBind()
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            If Not Pending AndAlso Not Page.IsPostBack AndAlso ViewState("m") Is Nothing Then Rebind()
            BindNow()
            MyBase.OnPreRender(e)
        End Sub

        Friend Sub BindNow()
            If Not Pending Then Return
            Pending = False
            Details = New ArrayList
            ViewState("m") = Snapshot(_master.DataSource)
            Build(_master.DataSource, True)
            ViewState("d") = Details
        End Sub

        Private Sub Build(ByVal Src As Object, ByVal Binding As Boolean)
            Controls.Clear()
            DetailPos = 0
            Dim t As New Table With {.ID = "t", .CssClass = "rgMasterTable"}
            Controls.Add(t)
            BuildView(_master, t, Src, Binding, "")
        End Sub

        Private Sub BuildView(ByVal v As GridTableView, ByVal t As Table, ByVal Src As Object, ByVal Binding As Boolean, ByVal Prefix As String)
            v.SetupColumns(Snapshot(Src))
            v._items.Clear()
            Dim Cols As GridColumn() = v.AllColumns.Where(Function(c) c.Visible).ToArray(), i As Integer = 0
            Dim h As New GridItem(GridItemType.Header, -1) With {.ID = Prefix & "h", .CssClass = "rgHeader"}
            t.Rows.Add(h)
            For Each c As GridColumn In Cols
                Dim cell As New TableHeaderCell
                h.Cells.Add(cell)
                c.InitHeader(cell, h)
            Next
            If Binding Then h.DataBind()
            For Each r As Object In Rows(Src)
                Dim it As New GridDataItem(IIf(i Mod 2 = 0, GridItemType.Item, GridItemType.AlternatingItem), i) With {.ID = Prefix & "i" & i, .DataItem = r, .CssClass = IIf(i Mod 2 = 0, "rgRow", "rgAltRow")}
                For Each k As String In v.DataKeyNames
                    it.Keys(k.Trim()) = DataBinder.GetPropertyValue(r, k.Trim())
                Next
                t.Rows.Add(it)
                v._items.Add(it)
                For n As Integer = 0 To Cols.Length - 1
                    Dim cell As New TableCell
                    it.Cells.Add(cell)
                    Cols(n).InitCell(cell, it, n)
                Next
                If Binding Then
                    it.DataBind()
                    ' Header items and detail-table items get no ItemDataBound here, whereas
                    ' Telerik's RadGrid raises it for those too.
                    If v Is _master Then RaiseEvent ItemDataBound(Me, New GridItemEventArgs(it))
                End If
                If v.DetailTables.Count > 0 Then
                    Dim dv As GridTableView = v.DetailTables(0).CloneFor(it), dt As DataTable
                    If Binding Then
                        ' Raised for every row while binding, because detail tables are always
                        ' expanded here; by default Telerik's RadGrid raises it only when a row is
                        ' expanded.
                        RaiseEvent DetailTableDataBind(Me, New GridDetailTableDataBindEventArgs(dv))
                        dt = Snapshot(If(dv.DataSource, v.DetailTables(0).DataSource))
                        Details.Add(dt)
                    Else
                        dt = If(DetailPos < Details.Count, Details(DetailPos), Nothing)
                        DetailPos += 1
                    End If
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim w As New TableRow, wc As New TableCell With {.ColumnSpan = Cols.Length}, nt As New Table With {.CssClass = "rgDetailTable"}
                        t.Rows.Add(w) : w.Cells.Add(wc) : wc.Controls.Add(nt)
                        BuildView(dv, nt, dt, Binding, Prefix & "d" & i & "_")
                    End If
                End If
                i += 1
            Next
            If i = 0 AndAlso v Is _master Then
                Dim nr As New TableRow With {.CssClass = "rgNoRecords"}
                t.Rows.Add(nr)
                nr.Cells.Add(New TableCell With {.ColumnSpan = Math.Max(1, Cols.Length), .Text = HttpUtility.HtmlEncode(v.NoMasterRecordsText)})
            End If
            If v.ShowFooter Then
                Dim f As New GridItem(GridItemType.Footer, -1) With {.ID = Prefix & "f", .CssClass = "rgFooter"}
                t.Rows.Add(f)
                v.FooterItem = f
                For Each c As GridColumn In Cols
                    Dim cell As New TableCell
                    f.Cells.Add(cell)
                    c.InitFooter(cell, f)
                Next
                If Binding Then
                    f.DataBind()
                    If v Is _master Then RaiseEvent ItemDataBound(Me, New GridItemEventArgs(f))
                End If
            End If
        End Sub

        Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal args As EventArgs) As Boolean
            If TypeOf args Is GridCommandEventArgs Then
                RaiseEvent ItemCommand(Me, args)
                Return True
            End If
            Return False
        End Function

        ' Column state (generated columns, Visible, OrderIndex) and the bound data are kept in view state.
        Protected Overrides Function SaveViewState() As Object
            ViewState("ac") = String.Join(vbTab, _master.Auto.Select(Function(c) c.UniqueName))
            ViewState("cs") = String.Join(vbLf, _master.AllColumns.Select(Function(c) c.UniqueName & vbTab & c.Visible & vbTab & c.OrderIndex))
            Return MyBase.SaveViewState()
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            If ViewState("ac") IsNot Nothing Then _master.SetAuto(CStr(ViewState("ac")).Split(New Char() {vbTab(0)}, StringSplitOptions.RemoveEmptyEntries))
            _master.Indexed = _master.Indexed OrElse ViewState("cs") IsNot Nothing
            For Each s As String In CStr(ViewState("cs") & "").Split(New Char() {vbLf(0)}, StringSplitOptions.RemoveEmptyEntries)
                Dim p As String() = s.Split(vbTab(0))
                For Each c As GridColumn In _master.AllColumns.Where(Function(x) x.UniqueName = p(0)).ToList()
                    c.Visible = CBool(p(1)) : c.OrderIndex = CInt(p(2))
                Next
            Next
            If ViewState("m") IsNot Nothing Then
                Details = If(ViewState("d"), New ArrayList)
                Build(ViewState("m"), False)
            End If
        End Sub

        ' Sends the view's rows as shown (visible columns in order, footer included) as an .xls (HTML table) or .pdf download.
        Friend Sub Export(ByVal v As GridTableView, ByVal Pdf As Boolean)
            BindNow()
            Dim Cols As GridColumn() = v.AllColumns.Where(Function(c) c.Visible).ToArray(), Data As New List(Of String())
            Data.Add(Cols.Select(Function(c) If(c.HeaderText, c.UniqueName)).ToArray())
            Dim Lines As New List(Of GridItem)(v.Items)
            If v.FooterItem IsNot Nothing Then Lines.Add(v.FooterItem)
            For Each it As GridItem In Lines
                Data.Add(it.Cells.Cast(Of TableCell).Select(Function(c) GridExport.CellText(c)).ToArray())
            Next
            Dim r As HttpResponse = HttpContext.Current.Response
            r.Clear()
            r.ContentType = IIf(Pdf, "application/pdf", "application/vnd.ms-excel")
            r.AddHeader("Content-Disposition", IIf(ExportSettings.OpenInNewWindow, "attachment", "inline") & "; filename=" & ExportSettings.FileName & IIf(Pdf, ".pdf", ".xls"))
            If Pdf Then r.BinaryWrite(GridExport.Pdf(ExportSettings.FileName, Data)) Else r.Write(GridExport.Html(Data))
            r.End()
        End Sub
    End Class
End Namespace
