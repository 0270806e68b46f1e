Imports System.ComponentModel
Imports System.Xml.Linq
' Stand-in for DevExpress WinForms (see README): the grid control, its view and columns. The view
' reads and writes the bound rows itself, so values and counts work before the grid is shown;
' a DataGridView shows the rows once the control has a window.

Namespace XtraGrid

    Public Class GridControl
        Inherits UserControl
        Implements ISupportInitialize

        Friend ReadOnly Table As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False,
                                                       .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                       .AllowUserToOrderColumns = True}
        Private _mainView As Views.Base.BaseView
        Private _dataSource As Object

        Public Sub New()
            Controls.Add(Table)
        End Sub

        Public Property MenuManager As Object
        Public ReadOnly Property ViewCollection As New List(Of Views.Base.BaseView)

        Public Property MainView As Views.Base.BaseView
            Get
                Return _mainView
            End Get
            Set(value As Views.Base.BaseView)
                _mainView = value
                value.GridControl = Me
            End Set
        End Property

        ''' <summary>
        ''' May be set from any thread: the view binds the rows at once, the table shows them on
        ''' the control's own thread once the control has a window.
        ''' </summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                DirectCast(_mainView, Views.Grid.GridView).Bind(value)
                If IsHandleCreated Then Invoke(New MethodInvoker(AddressOf ShowRows))
            End Set
        End Property

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            ShowRows()
        End Sub

        Private Sub ShowRows()
            If _dataSource IsNot Nothing Then DirectCast(_mainView, Views.Grid.GridView).ShowIn(Table, _dataSource)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace XtraGrid.Views.Base

    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Overridable Property GridControl As GridControl

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class CellValueChangedEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer, column As Columns.GridColumn, value As Object, oldValue As Object)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Value = value
            Me.OldValue = oldValue
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As Columns.GridColumn
        Public ReadOnly Property Value As Object
        Public ReadOnly Property OldValue As Object
    End Class

    Public Delegate Sub CellValueChangedEventHandler(sender As Object, e As CellValueChangedEventArgs)

End Namespace

Namespace XtraGrid.Views.Grid

    Public Class GridOptionsView
        ''' <summary>
        ''' Kept and saved with the layout; the stand-in draws no filter row.
        ''' </summary>
        Public Property ShowAutoFilterRow As Boolean
    End Class

    ''' <summary>
    ''' A row handle is the row's position in the bound list, which is the order the table shows.
    ''' </summary>
    Public Class GridView
        Inherits Base.BaseView

        Private _rows As IList
        Private _fields As PropertyDescriptorCollection
        Private _table As DataGridView
        Private _editOldValue As Object
        Private _editPending As Boolean

        Public Event CellValueChanged As Base.CellValueChangedEventHandler
        Public ReadOnly Property Columns As New Columns.GridColumnCollection
        Public ReadOnly Property OptionsView As New GridOptionsView

        Public ReadOnly Property RowCount As Integer
            Get
                Return If(_rows Is Nothing, 0, _rows.Count)
            End Get
        End Property

        ''' <summary>
        ''' Both counts are the bound list's length here, since the stub neither filters nor groups
        ''' rows; in DevExpress RowCount also counts group rows and both leave out filtered rows.
        ''' </summary>
        Public ReadOnly Property DataRowCount As Integer
            Get
                Return RowCount
            End Get
        End Property

        Public Function GetRowCellValue(rowHandle As Integer, fieldName As String) As Object
            ' An unknown field name or a row handle outside the list throws here, where DevExpress
            ' returns Nothing.
            Return _fields(fieldName).GetValue(_rows(rowHandle))
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, column As Columns.GridColumn) As Object
            Return GetRowCellValue(rowHandle, column.FieldName)
        End Function

        Public Sub SetRowCellValue(rowHandle As Integer, fieldName As String, value As Object)
            SetRowCellValue(rowHandle, Columns(fieldName), value)
        End Sub

        Public Sub SetRowCellValue(rowHandle As Integer, column As Columns.GridColumn, value As Object)
            Dim row As Object = _rows(rowHandle)
            Dim oldValue As Object = GetRowCellValue(rowHandle, column)
            _fields(column.FieldName).SetValue(row, value)
            TryCast(row, IEditableObject)?.EndEdit()
            RaiseEvent CellValueChanged(Me, New Base.CellValueChangedEventArgs(rowHandle, column, value, oldValue))
        End Sub

        Public Sub BeginDataUpdate()
            _table?.SuspendLayout()
        End Sub

        Public Sub EndDataUpdate()
            If _table Is Nothing Then Return
            _table.ResumeLayout()
            _table.Invalidate()
        End Sub

        ''' <summary>
        ''' Commits the value that the user is editing into the row; CellValueChanged follows.
        ''' </summary>
        Public Sub PostEditor()
            If _table Is Nothing Then Return
            If _table.IsCurrentCellDirty OrElse _table.IsCurrentCellInEditMode Then _table.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        Public Sub SaveLayoutToXml(path As String)
            Dim layout As New XElement("GridLayout", New XAttribute("ShowAutoFilterRow", OptionsView.ShowAutoFilterRow))
            For Each col As Columns.GridColumn In Columns
                layout.Add(New XElement("Column", New XAttribute("FieldName", col.FieldName),
                                        New XAttribute("VisibleIndex", col.VisibleIndex),
                                        New XAttribute("Width", col.Width), New XAttribute("Visible", col.Visible)))
            Next
            layout.Save(path)
        End Sub

        ''' <summary>
        ''' Columns that the layout names and the view has get their order, width and visibility.
        ''' </summary>
        Public Sub RestoreLayoutFromXml(path As String)
            Dim layout As XElement = XElement.Load(path)
            OptionsView.ShowAutoFilterRow = CBool(layout.Attribute("ShowAutoFilterRow"))
            For Each saved As XElement In layout.Elements("Column")
                Dim col As Columns.GridColumn = Columns(CStr(saved.Attribute("FieldName")))
                If col Is Nothing Then Continue For
                col.Width = CInt(saved.Attribute("Width"))
                col.Visible = CBool(saved.Attribute("Visible"))
                col.VisibleIndex = CInt(saved.Attribute("VisibleIndex"))
            Next
        End Sub

        ''' <summary>
        ''' Takes the rows and a column for every field of the data source.
        ''' </summary>
        Friend Sub Bind(dataSource As Object)
            _rows = ListBindingHelper.GetList(dataSource)
            _fields = ListBindingHelper.GetListItemProperties(dataSource)
            ' Each bind replaces all columns with one per field of the source, dropping columns
            ' and settings made before; DevExpress creates columns itself only when the view has
            ' none.
            Columns.Clear()
            For Each field As PropertyDescriptor In _fields
                Columns.Add(New Columns.GridColumn(field))
            Next
        End Sub

        ''' <summary>
        ''' Shows the bound rows in the table, on the table's thread.
        ''' </summary>
        Friend Sub ShowIn(table As DataGridView, dataSource As Object)
            If _table Is Nothing Then
                AddHandler table.CurrentCellDirtyStateChanged, Sub() If _table.IsCurrentCellDirty Then OnUserEdit()
                AddHandler table.CellContentClick, Sub() If TypeOf _table.CurrentCell Is DataGridViewCheckBoxCell Then OnUserEdit()
                AddHandler table.CellValueChanged, AddressOf OnTableCellValueChanged
                AddHandler table.CellEndEdit, Sub() _editPending = False
            End If
            _table = table
            table.Columns.Clear()
            For Each col As Columns.GridColumn In Columns
                table.Columns.Add(col.TableColumn)
            Next
            For Each col As Columns.GridColumn In Columns.OrderBy(Function(c) c.VisibleIndex).ToList()
                col.ApplyVisibleIndex()
            Next
            table.DataSource = dataSource
        End Sub

        Private Function ColumnOf(tableColumnIndex As Integer) As Columns.GridColumn
            Return Columns.First(Function(c) c.TableColumn.Index = tableColumnIndex)
        End Function

        ''' <summary>
        ''' The user has begun to change the current cell: its editor tells of it once, with the
        ''' row's value from before the change kept for CellValueChanged.
        ''' </summary>
        Private Sub OnUserEdit()
            If _editPending Then Return
            Dim cell As DataGridViewCell = _table.CurrentCell
            Dim col As Columns.GridColumn = ColumnOf(cell.ColumnIndex)
            _editOldValue = GetRowCellValue(cell.RowIndex, col)
            _editPending = True
            ' The sender here is the grid column; in DevExpress the sender of EditValueChanged is
            ' the in-place editor.
            col.RealColumnEdit.RaiseEditValueChanged(col)
        End Sub

        Private Sub OnTableCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If Not _editPending OrElse e.RowIndex < 0 Then Return
            _editPending = False
            Dim col As Columns.GridColumn = ColumnOf(e.ColumnIndex)
            RaiseEvent CellValueChanged(Me, New Base.CellValueChangedEventArgs(e.RowIndex, col, GetRowCellValue(e.RowIndex, col), _editOldValue))
        End Sub
    End Class

End Namespace

Namespace XtraGrid.Columns

    Public Class GridColumnCollection
        Inherits ObjectModel.Collection(Of GridColumn)

        ''' <summary>
        ''' The column of that field, or Nothing.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) c.FieldName = fieldName)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One field of the rows. Its settings go to the table column that shows it; the order waits
    ''' until the table has the column.
    ''' </summary>
    Public Class GridColumn
        Friend ReadOnly TableColumn As DataGridViewColumn
        Private _visibleIndex As Integer

        Friend Sub New(field As PropertyDescriptor)
            FieldName = field.Name
            ' Only Boolean fields get a check box and every other type is edited as text, where
            ' DevExpress picks an editor by the field's type, such as dates or numbers.
            If field.PropertyType Is GetType(Boolean) Then
                TableColumn = New DataGridViewCheckBoxColumn
            Else
                TableColumn = New DataGridViewTextBoxColumn
            End If
            TableColumn.Name = field.Name
            TableColumn.DataPropertyName = field.Name
            TableColumn.HeaderText = field.DisplayName
            _visibleIndex = -1
            TableColumn.HeaderCell.Style.Font = AppearanceHeader.Font
            AddHandler AppearanceHeader.Changed, Sub() TableColumn.HeaderCell.Style.Font = AppearanceHeader.Font
        End Sub

        Public ReadOnly Property FieldName As String
        Public ReadOnly Property AppearanceHeader As New Utils.AppearanceObject
        Public ReadOnly Property RealColumnEdit As New XtraEditors.Repository.RepositoryItem

        Public Property Caption As String
            Get
                Return TableColumn.HeaderText
            End Get
            Set(value As String)
                TableColumn.HeaderText = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return TableColumn.Visible
            End Get
            Set(value As Boolean)
                TableColumn.Visible = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return TableColumn.Width
            End Get
            Set(value As Integer)
                TableColumn.Width = value
            End Set
        End Property

        ''' <summary>
        ''' The column's place from the left; -1 until a layout or the table gives one.
        ''' </summary>
        Public Property VisibleIndex As Integer
            Get
                Return If(TableColumn.DataGridView Is Nothing, _visibleIndex, TableColumn.DisplayIndex)
            End Get
            Set(value As Integer)
                ' Any value, -1 included, only sets the order here and leaves Visible as it is; in
                ' DevExpress a VisibleIndex of -1 hides the column.
                _visibleIndex = value
                ApplyVisibleIndex()
            End Set
        End Property

        Friend Sub ApplyVisibleIndex()
            Dim table As DataGridView = TableColumn.DataGridView
            If table IsNot Nothing AndAlso _visibleIndex >= 0 Then TableColumn.DisplayIndex = Math.Min(_visibleIndex, table.Columns.Count - 1)
        End Sub
    End Class

End Namespace
