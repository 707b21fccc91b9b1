' Stand-in for the Infragistics grid (namespace Infragistics.Win.UltraWinGrid), part 2: the UltraGrid
' control. It binds a DataTable (DataSource), raises InitializeLayout after each binding, and shows
' the rows in a Windows Forms DataGridView whose columns follow the layout: Button, CheckBox and
' DropDownList styles, hidden columns, widths, read-only activations and masked password columns.
' Edits are written back to the DataTable rows at once.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinGrid
    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly view As GridView
        Private ReadOnly rowList As New List(Of UltraGridRow)
        Private table As DataTable
        Private source As Object
        Private initializing As Boolean
        Private syncing As Integer

        Public Event InitializeLayout As EventHandler(Of InitializeLayoutEventArgs)
        Public Event ClickCell As EventHandler(Of ClickCellEventArgs)
        Public Event ClickCellButton As EventHandler(Of CellEventArgs)
        Public Event CellChange As EventHandler(Of CellEventArgs)
        Public ReadOnly Property DisplayLayout As UltraGridLayout
        Public ReadOnly Property Rows As RowsCollection
        Public ReadOnly Property KeyActionMappings As New GridKeyActionMappings

        Public Sub New()
            DisplayLayout = New UltraGridLayout(Me)
            Rows = New RowsCollection(rowList)
            ' This stub starts with only two Tab mappings, moving to the next cell and, with
            ' Shift, to the previous one. The real UltraGrid starts with a much larger default set
            ' of key action mappings, including arrow-key and edit-mode actions.
            KeyActionMappings.Add(New GridKeyActionMapping(Keys.Tab, UltraGridAction.NextCell, 0, 0, SpecialKeys.Shift, 0))
            KeyActionMappings.Add(New GridKeyActionMapping(Keys.Tab, UltraGridAction.PrevCell, 0, 0, 0, SpecialKeys.Shift))
            view = New GridView(Me) With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .RowHeadersVisible = False,
                .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False,
                .SelectionMode = DataGridViewSelectionMode.CellSelect, .MultiSelect = False,
                .BackgroundColor = SystemColors.Window, .EnableHeadersVisualStyles = False}
            AddHandler view.CellClick, AddressOf ViewCellClick
            AddHandler view.CellValueChanged, AddressOf ViewCellValueChanged
            AddHandler view.CurrentCellDirtyStateChanged, AddressOf ViewDirtyStateChanged
            AddHandler view.CellMouseUp, AddressOf ViewCellMouseUp
            AddHandler view.CellFormatting, AddressOf ViewCellFormatting
            AddHandler view.EditingControlShowing, AddressOf ViewEditingControlShowing
            AddHandler view.DataError, Sub(s, e) e.ThrowException = False
            AddHandler view.KeyDown, Sub(s, e) OnKeyDown(e)
            Controls.Add(view)
            SetStyle(ControlStyles.Selectable, False)
        End Sub

        ''' <summary>A DataTable: setting it rebuilds columns and rows and raises InitializeLayout.</summary>
        Public Property DataSource As Object
            Get
                Return source
            End Get
            Set(value As Object)
                source = value
                ' Only a DataTable is bound here, and any other value leaves the grid with no rows
                ' or columns. The real UltraGrid also binds a DataSet, DataView, BindingSource or
                ' any IList.
                table = TryCast(value, DataTable)
                rowList.Clear()
                DisplayLayout.Bands(0).Reset(table)
                If table IsNot Nothing Then
                    For Each dr As DataRow In table.Rows
                        If dr.RowState <> DataRowState.Deleted Then rowList.Add(New UltraGridRow(Me, dr))
                    Next
                    initializing = True
                    Try
                        RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(DisplayLayout))
                    Finally
                        initializing = False
                    End Try
                End If
                RefreshView()
            End Set
        End Property

        Public Property ActiveCell As UltraGridCell
            Get
                Dim c = view.CurrentCell
                If c Is Nothing OrElse c.RowIndex >= rowList.Count Then Return Nothing
                Return rowList(c.RowIndex).Cells(c.ColumnIndex)
            End Get
            Set(value As UltraGridCell)
                If value Is Nothing Then
                    view.CurrentCell = Nothing
                ElseIf Not value.Column.Hidden Then
                    view.CurrentCell = view(value.Column.Index, value.Row.Index)
                End If
            End Set
        End Property

        ''' <summary>Enters or leaves edit mode on the active cell, or moves to the next or previous
        ''' visible cell (row by row).</summary>
        Public Function PerformAction(action As UltraGridAction, Optional shift As Boolean = False, Optional ctrl As Boolean = False) As Boolean
            ' This stub handles only EnterEditMode and ExitEditMode as themselves. Every other
            ' action moves the active cell: NextCell goes forward, and any other action goes
            ' backward. The shift and ctrl arguments are ignored here, unlike the real UltraGrid,
            ' which handles each UltraGridAction on its own and takes those modifier states into
            ' account.
            Select Case action
                Case UltraGridAction.EnterEditMode
                    Return view.CurrentCell IsNot Nothing AndAlso view.BeginEdit(True)
                Case UltraGridAction.ExitEditMode
                    Return view.EndEdit()
                Case Else
                    Return MoveCell(If(action = UltraGridAction.NextCell, 1, -1))
            End Select
        End Function

        ''' <summary>Commits the cell being edited to its data row.</summary>
        Public Sub UpdateData()
            view.EndEdit()
        End Sub

        Private Function MoveCell(direction As Integer) As Boolean
            Dim c = view.CurrentCell
            If c Is Nothing Then Return False
            Dim hadFocus = view.ContainsFocus
            view.EndEdit()
            If hadFocus Then view.Focus()
            Dim n = view.Columns.Count
            For k = c.RowIndex * n + c.ColumnIndex + direction To If(direction > 0, rowList.Count * n - 1, 0) Step direction
                If view.Columns(k Mod n).Visible Then
                    view.CurrentCell = view(k Mod n, k \ n)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>Runs the key action mapping that fits the key, if any. Enter is taken here: an edit is
        ''' committed, KeyDown is raised (when it comes before the view's own KeyDown), and the view does not
        ''' move to the next row by itself.</summary>
        Private Function ProcessKey(keyData As Keys, beforeKeyDown As Boolean) As Boolean
            Dim key = keyData And Keys.KeyCode
            Dim special = If(keyData.HasFlag(Keys.Shift), SpecialKeys.Shift, SpecialKeys.None) Or
                If(keyData.HasFlag(Keys.Control), SpecialKeys.Ctrl, SpecialKeys.None) Or If(keyData.HasFlag(Keys.Alt), SpecialKeys.Alt, SpecialKeys.None)
            If key = Keys.Enter AndAlso beforeKeyDown Then
                view.EndEdit()
                OnKeyDown(New KeyEventArgs(keyData))
            End If
            Dim state = If(view.CurrentCell Is Nothing, UltraGridState.None, UltraGridState.Cell) Or
                If(view.IsCurrentCellInEditMode, UltraGridState.InEdit, UltraGridState.None)
            Dim mapping = KeyActionMappings.FirstOrDefault(Function(m) m.Fits(key, special, state))
            If mapping IsNot Nothing Then PerformAction(mapping.ActionCode)
            Return mapping IsNot Nothing OrElse key = Keys.Enter
        End Function

        Friend Sub LayoutChanged()
            If Not initializing Then RefreshView()
        End Sub

        ''' <summary>Changes the view from code: its change events are ignored meanwhile.</summary>
        Private Sub Sync(change As Action)
            syncing += 1
            Try
                change()
            Finally
                syncing -= 1
            End Try
        End Sub

        ''' <summary>Rebuilds the view's columns and rows from the layout and the data rows.</summary>
        Private Sub RefreshView()
            Sync(Sub()
                view.CurrentCell = Nothing ' Mono's Clear otherwise leaves a cell of a removed row
                view.Rows.Clear()
                view.Columns.Clear()
                Dim header = DisplayLayout.Override.HeaderAppearance
                view.ColumnHeadersDefaultCellStyle.BackColor = If(header.BackColor.IsEmpty, SystemColors.Control, header.BackColor)
                ' Mono starts editing the first row added in EditOnEnter mode, and the editor takes the focus.
                view.EditMode = DataGridViewEditMode.EditProgrammatically
                For Each col In DisplayLayout.Bands(0).Columns
                    view.Columns.Add(MakeViewColumn(col))
                Next
                If view.Columns.Count = 0 Then Return
                For Each row In rowList
                    view.Rows.Add(row.Cells.Select(Function(c) ViewValue(c)).ToArray())
                    ApplyRowHeight(row)
                Next
                view.CurrentCell = Nothing
                view.EditMode = If(DisplayLayout.Override.CellClickAction = CellClickAction.Edit,
                    DataGridViewEditMode.EditOnEnter, DataGridViewEditMode.EditOnKeystrokeOrF2)
            End Sub)
        End Sub

        Private Function MakeViewColumn(col As UltraGridColumn) As DataGridViewColumn
            Dim c As DataGridViewColumn
            Select Case col.Style
                Case ColumnStyle.Button
                    c = New DataGridViewButtonColumn
                Case ColumnStyle.CheckBox
                    c = New DataGridViewCheckBoxColumn
                Case ColumnStyle.DropDownList
                    Dim combo As New DataGridViewComboBoxColumn With {.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing}
                    Dim texts = If(col.ValueList Is Nothing, New List(Of String), col.ValueList.ValueListItems.Select(Function(i) i.Shown).ToList())
                    ' Values missing from the list are shown as they are, so they are offered too.
                    texts.AddRange(rowList.Select(Function(r) CStr(ViewValue(r.Cells(col.Index)))))
                    combo.Items.AddRange(texts.Distinct().Cast(Of Object)().ToArray())
                    c = combo
                Case Else
                    c = New DataGridViewTextBoxColumn
            End Select
            c.Name = col.Key
            c.HeaderText = col.Key
            c.Width = Math.Max(col.Width, 5)
            c.Visible = Not col.Hidden
            c.ReadOnly = col.CellActivation <> Activation.AllowEdit
            c.SortMode = DataGridViewColumnSortMode.NotSortable
            Dim look = col.CellAppearance
            If Not look.BackColor.IsEmpty Then c.DefaultCellStyle.BackColor = look.BackColor
            If col.CellActivation = Activation.Disabled Then c.DefaultCellStyle.ForeColor = SystemColors.GrayText
            If look.TextHAlign = HAlign.Center Then c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Return c
        End Function

        ''' <summary>What the view holds for a cell: a Boolean for a check box, the display text for a
        ''' drop-down, otherwise the value's text.</summary>
        Private Shared Function ViewValue(cell As UltraGridCell) As Object
            Select Case cell.Column.Style
                Case ColumnStyle.CheckBox
                    Return ToBoolean(cell.Value)
                Case ColumnStyle.DropDownList
                    Dim item = cell.Column.ValueList?.FindByValue(cell.Value)
                    Return If(item Is Nothing, Convert.ToString(cell.Value), item.Shown)
                Case Else
                    Return Convert.ToString(cell.Value)
            End Select
        End Function

        ''' <summary>True for True, "True" (any case) and non-zero numbers; False otherwise.</summary>
        Private Shared Function ToBoolean(value As Object) As Boolean
            Dim b As Boolean, d As Double
            Dim text = Convert.ToString(value)
            If Boolean.TryParse(text, b) Then Return b
            Return Double.TryParse(text, d) AndAlso d <> 0
        End Function

        Friend Function CellText(cell As UltraGridCell, selectedOnly As Boolean) As String
            Dim current = view.CurrentCell
            If view.IsCurrentCellInEditMode AndAlso current IsNot Nothing AndAlso current.RowIndex = cell.Row.Index AndAlso
                    current.ColumnIndex = cell.Column.Index AndAlso view.EditingControl IsNot Nothing Then
                Dim box = TryCast(view.EditingControl, TextBox)
                Return If(selectedOnly AndAlso box IsNot Nothing, box.SelectedText, view.EditingControl.Text)
            End If
            Return Convert.ToString(ViewValue(cell))
        End Function

        Friend Sub SetCellValue(cell As UltraGridCell, value As Object)
            cell.Row.DataRow(cell.Column.Key) = If(value, DBNull.Value)
            Dim i = cell.Row.Index
            If i >= 0 AndAlso i < view.Rows.Count AndAlso cell.Column.Index < view.Columns.Count Then
                Sync(Sub() view(cell.Column.Index, i).Value = ViewValue(cell))
            End If
        End Sub

        Friend Sub ApplyRowHeight(row As UltraGridRow)
            Dim i = row.Index
            If row.Height > 0 AndAlso i >= 0 AndAlso i < view.Rows.Count Then view.Rows(i).Height = row.Height
        End Sub

        Friend Function AddRow() As UltraGridRow
            If table Is Nothing Then Return Nothing
            Dim dr = table.NewRow()
            table.Rows.Add(dr)
            Dim row As New UltraGridRow(Me, dr)
            rowList.Add(row)
            If view.Columns.Count = 0 Then Return row
            Sync(Sub()
                     view.Rows.Add(row.Cells.Select(Function(c) ViewValue(c)).ToArray())
                     view.CancelEdit()
                 End Sub)
            Dim first = row.Cells.FirstOrDefault(Function(c) Not c.Column.Hidden)
            If first IsNot Nothing Then ActiveCell = first
            Return row
        End Function

        Friend Sub DeleteRow(row As UltraGridRow)
            Dim i = row.Index
            If i < 0 Then Return
            If i < view.Rows.Count Then Sync(Sub() view.Rows.RemoveAt(i))
            rowList.RemoveAt(i)
            row.DataRow.Delete()
        End Sub

        Private Sub ViewCellClick(sender As Object, e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse e.RowIndex >= rowList.Count Then Return
            Dim cell = rowList(e.RowIndex).Cells(e.ColumnIndex)
            If cell.Column.CellActivation = Activation.Disabled Then Return
            RaiseEvent ClickCell(Me, New ClickCellEventArgs(cell))
            If cell.Column.Style = ColumnStyle.Button Then RaiseEvent ClickCellButton(Me, New CellEventArgs(cell))
        End Sub

        ''' <summary>Check boxes and drop-downs commit as soon as they change.</summary>
        Private Sub ViewDirtyStateChanged(sender As Object, e As EventArgs)
            If view.IsCurrentCellDirty AndAlso (TypeOf view.CurrentCell Is DataGridViewCheckBoxCell OrElse
                    TypeOf view.CurrentCell Is DataGridViewComboBoxCell) Then view.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        ''' <summary>A click toggles a check box after the mouse-up handlers have run, so the commit is queued.</summary>
        Private Sub ViewCellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.ColumnIndex >= 0 AndAlso TypeOf view.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                view.BeginInvoke(New Action(Sub() view.EndEdit()))
            End If
        End Sub

        ''' <summary>Writes a user's edit to the data row and raises CellChange.</summary>
        Private Sub ViewCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If syncing > 0 OrElse e.RowIndex < 0 OrElse e.RowIndex >= rowList.Count Then Return
            Dim cell = rowList(e.RowIndex).Cells(e.ColumnIndex)
            Dim shown = view(e.ColumnIndex, e.RowIndex).Value
            Dim value As Object
            Select Case cell.Column.Style
                Case ColumnStyle.CheckBox
                    value = ToBoolean(shown)
                Case ColumnStyle.DropDownList
                    Dim item = cell.Column.ValueList?.FindByText(Convert.ToString(shown))
                    value = If(item Is Nothing, shown, item.DataValue)
                Case Else
                    Dim text = Convert.ToString(shown)
                    value = If(text = "" AndAlso cell.Row.DataRow.Table.Columns(cell.Column.Key).DataType IsNot GetType(String), DBNull.Value, CObj(text))
            End Select
            If Equals(cell.Row.DataRow(cell.Column.Key), If(value, DBNull.Value)) Then Return ' an edit left as it was
            cell.Row.DataRow(cell.Column.Key) = If(value, DBNull.Value)
            RaiseEvent CellChange(Me, New CellEventArgs(cell))
        End Sub

        Private Function PasswordCharOf(columnIndex As Integer) As Char
            If columnIndex < 0 OrElse columnIndex >= DisplayLayout.Bands(0).Columns.Count Then Return ChrW(0)
            Dim box = TryCast(DisplayLayout.Bands(0).Columns(columnIndex).EditorComponent, TextBox)
            Return If(box Is Nothing, ChrW(0), box.PasswordChar)
        End Function

        Private Sub ViewCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            Dim mask = PasswordCharOf(e.ColumnIndex)
            If mask <> ChrW(0) AndAlso TypeOf e.Value Is String Then
                e.Value = New String(mask, CStr(e.Value).Length)
                e.FormattingApplied = True
            End If
        End Sub

        ''' <summary>The editor shows the real text of a masked cell behind its PasswordChar, and hands
        ''' its keys (which the view does not see while editing) to ProcessKey.</summary>
        Private Sub ViewEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            If e.Control Is Nothing Then Return
            RemoveHandler e.Control.KeyDown, AddressOf EditorKeyDown
            AddHandler e.Control.KeyDown, AddressOf EditorKeyDown
            Dim box = TryCast(e.Control, TextBox)
            Dim col = view.CurrentCellAddress.X, row = view.CurrentCellAddress.Y
            If box Is Nothing OrElse col < 0 OrElse row < 0 OrElse row >= rowList.Count Then Return
            box.PasswordChar = PasswordCharOf(col)
            If box.PasswordChar <> ChrW(0) Then box.Text = Convert.ToString(rowList(row).Cells(col).Value)
        End Sub

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            If ProcessKey(e.KeyData, True) Then
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        End Sub

        ''' <summary>Mono creates the form's binding context on first use, which re-binds the view and
        ''' moves its current cell (first seen when a drop-down cell starts editing); create it now.</summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Dim unused = view.BindingContext
        End Sub

        ''' <summary>Focuses the view inside the grid.</summary>
        Public Shadows Function Focus() As Boolean
            Return view.Focus()
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>The view, handing keys to the grid's key mappings before its own handling.</summary>
        Private Class GridView
            Inherits DataGridView
            Private ReadOnly owner As UltraGrid

            Public Sub New(owner As UltraGrid)
                Me.owner = owner
            End Sub

            Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
                Return owner.ProcessKey(keyData, True) OrElse MyBase.ProcessDialogKey(keyData)
            End Function

            Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
                Return owner.ProcessKey(e.KeyData, False) OrElse MyBase.ProcessDataGridViewKey(e)
            End Function
        End Class
    End Class
End Namespace
