' Stand-in for the Infragistics grid (namespace Infragistics.Win.UltraWinGrid), part 1: the layout,
' band, column, row and cell objects, the collections, event arguments, key mappings and enumerations.
' Cell values live in the bound DataTable's rows; the UltraGrid control (Grid.vb) shows them.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinGrid
    Public Enum Activation
        AllowEdit
        NoEdit
        Disabled
    End Enum

    Public Enum ColumnStyle
        [Default]
        Button
        CheckBox
        DropDownList
    End Enum

    Public Enum SelectType
        [Default]
        None
        [Single]
    End Enum

    Public Enum ViewStyleBand
        [Default]
        OutlookGroupBy
    End Enum

    Public Enum ScrollStyle
        [Default]
        Immediate
    End Enum

    Public Enum ScrollBounds
        [Default]
        ScrollToFill
    End Enum

    Public Enum CellClickAction
        [Default]
        Edit
        CellSelect
    End Enum

    Public Enum HeaderClickAction
        [Default]
        [Select]
        SortSingle
    End Enum

    Public Enum RowSelectorHeaderStyle
        [Default]
        ExtendFirstColumn
    End Enum

    Public Enum SortIndicator
        [Default]
        Ascending
    End Enum

    Public Enum AllowCardPrinting
        [Default]
        RootBandOnly
    End Enum

    Public Enum FilterUIType
        [Default]
        FilterRow
    End Enum

    <Flags> Public Enum FilterOperandDropDownItems
        [Default] = 0
    End Enum

    Public Enum UltraGridAction
        NextCell
        PrevCell
        EnterEditMode
        ExitEditMode
    End Enum

    <Flags> Public Enum UltraGridState
        None = 0
        Cell = 1
        InEdit = 2
    End Enum

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Public ReadOnly Property Layout As UltraGridLayout

        Public Sub New(layout As UltraGridLayout)
            Me.Layout = layout
        End Sub
    End Class

    Public Class CellEventArgs
        Inherits EventArgs
        Public ReadOnly Property Cell As UltraGridCell

        Public Sub New(cell As UltraGridCell)
            Me.Cell = cell
        End Sub
    End Class

    Public Class ClickCellEventArgs
        Inherits CellEventArgs

        Public Sub New(cell As UltraGridCell)
            MyBase.New(cell)
        End Sub
    End Class

    ''' <summary>Runs ActionCode when KeyCode is pressed with the special keys and grid state it asks for.</summary>
    Public Class GridKeyActionMapping
        Public Property KeyCode As Keys
        Public Property ActionCode As UltraGridAction
        Public Property StateDisallowed As UltraGridState
        Public Property StateRequired As UltraGridState
        Public Property SpecialKeysDisallowed As SpecialKeys
        Public Property SpecialKeysRequired As SpecialKeys

        Public Sub New(keyCode As Keys, actionCode As UltraGridAction, stateDisallowed As UltraGridState,
                       stateRequired As UltraGridState, specialKeysDisallowed As SpecialKeys, specialKeysRequired As SpecialKeys)
            Me.KeyCode = keyCode
            Me.ActionCode = actionCode
            Me.StateDisallowed = stateDisallowed
            Me.StateRequired = stateRequired
            Me.SpecialKeysDisallowed = specialKeysDisallowed
            Me.SpecialKeysRequired = specialKeysRequired
        End Sub

        Friend Function Fits(key As Keys, special As SpecialKeys, state As UltraGridState) As Boolean
            Return KeyCode = key AndAlso (special And SpecialKeysRequired) = SpecialKeysRequired AndAlso
                (special And SpecialKeysDisallowed) = 0 AndAlso (state And StateRequired) = StateRequired AndAlso
                (state And StateDisallowed) = 0
        End Function
    End Class

    Public Class GridKeyActionMappings
        Inherits Collection(Of GridKeyActionMapping)

        ''' <summary>Enumerates a copy, so mappings can be added while looping over them.</summary>
        Public Shadows Function GetEnumerator() As IEnumerator(Of GridKeyActionMapping)
            Return Me.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>A read-only list (columns, cells) that also finds an item by key, ignoring case; an
    ''' unknown key throws.</summary>
    Public Class KeyedList(Of T)
        Inherits ReadOnlyCollection(Of T)
        Private ReadOnly keyOf As Func(Of T, String)

        Friend Sub New(list As IList(Of T), keyOf As Func(Of T, String))
            MyBase.New(list)
            Me.keyOf = keyOf
        End Sub

        Default Public Overloads ReadOnly Property Item(key As String) As T
            Get
                For Each entry In Me
                    If String.Equals(keyOf(entry), key, StringComparison.OrdinalIgnoreCase) Then Return entry
                Next
                Throw New ArgumentException("Key not found: " & key, NameOf(key))
            End Get
        End Property
    End Class

    Public Class RowsCollection
        Inherits ReadOnlyCollection(Of UltraGridRow)

        Friend Sub New(list As IList(Of UltraGridRow))
            MyBase.New(list)
        End Sub

        Public Shadows Function GetEnumerator() As RowEnumerator
            Return New RowEnumerator(Me.ToArray())
        End Function
    End Class

    ''' <summary>Walks a copy of the rows, so rows can be deleted while looping.</summary>
    Public Class RowEnumerator
        Implements IEnumerator
        Private ReadOnly rows As UltraGridRow()
        Private position As Integer = -1

        Friend Sub New(rows As UltraGridRow())
            Me.rows = rows
        End Sub

        Public ReadOnly Property Current As UltraGridRow
            Get
                Return rows(position)
            End Get
        End Property

        Private ReadOnly Property CurrentItem As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            position += 1
            Return position < rows.Length
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            position = -1
        End Sub
    End Class

    Public Class UltraGridCell
        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn
        Public ReadOnly Property Appearance As New Appearance

        Friend Sub New(row As UltraGridRow, column As UltraGridColumn)
            Me.Row = row
            Me.Column = column
        End Sub

        ''' <summary>The value in the data row (DBNull when empty); setting it writes the data row.</summary>
        Public Property Value As Object
            Get
                Return Row.DataRow(Column.Key)
            End Get
            Set(value As Object)
                Row.Grid.SetCellValue(Me, value)
            End Set
        End Property

        ''' <summary>The text shown (or being typed) in the cell; a drop-down cell gives its display text.</summary>
        Public ReadOnly Property Text As String
            Get
                Return Row.Grid.CellText(Me, False)
            End Get
        End Property

        ''' <summary>The selected text while the cell is edited, otherwise the cell's whole text.</summary>
        Public ReadOnly Property SelText As String
            Get
                Return Row.Grid.CellText(Me, True)
            End Get
        End Property
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGrid
        Friend ReadOnly DataRow As DataRow
        Private heightValue As Integer
        Public ReadOnly Property Cells As KeyedList(Of UltraGridCell)

        Friend Sub New(grid As UltraGrid, dataRow As DataRow)
            Me.Grid = grid
            Me.DataRow = dataRow
            Cells = New KeyedList(Of UltraGridCell)(grid.DisplayLayout.Bands(0).Columns.Select(Function(c) New UltraGridCell(Me, c)).ToList(), Function(c) c.Column.Key)
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return Grid.Rows.IndexOf(Me)
            End Get
        End Property

        Public Property Height As Integer
            Get
                Return heightValue
            End Get
            Set(value As Integer)
                heightValue = value
                Grid.ApplyRowHeight(Me)
            End Set
        End Property

        ''' <summary>Removes the row from the grid and deletes its data row; with displayPrompt the user
        ''' confirms first.</summary>
        Public Function Delete(Optional displayPrompt As Boolean = True) As Boolean
            If displayPrompt AndAlso MessageBox.Show("Delete this row?", "Delete", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return False
            Grid.DeleteRow(Me)
            Return True
        End Function
    End Class

    Public Class UltraGridColumn
        Private ReadOnly grid As UltraGrid
        Private widthValue As Integer = 100
        Private hiddenValue As Boolean
        Private activationValue As Activation
        Private styleValue As ColumnStyle
        Private listValue As ValueList
        Private editorValue As Control
        Public ReadOnly Property Key As String
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property CellAppearance As New Appearance
        Public Property SortIndicator As SortIndicator

        Friend Sub New(grid As UltraGrid, key As String, index As Integer)
            Me.grid = grid
            Me.Key = key
            Me.Index = index
        End Sub

        Private Sub Change(Of T)(ByRef field As T, value As T)
            field = value
            grid.LayoutChanged()
        End Sub

        Public Property Width As Integer
            Get
                Return widthValue
            End Get
            Set(value As Integer)
                Change(widthValue, value)
            End Set
        End Property

        Public Property Hidden As Boolean
            Get
                Return hiddenValue
            End Get
            Set(value As Boolean)
                Change(hiddenValue, value)
            End Set
        End Property

        ''' <summary>NoEdit and Disabled cells are read-only; Disabled ones are greyed and ignore clicks.</summary>
        Public Property CellActivation As Activation
            Get
                Return activationValue
            End Get
            Set(value As Activation)
                Change(activationValue, value)
            End Set
        End Property

        Public Property Style As ColumnStyle
            Get
                Return styleValue
            End Get
            Set(value As ColumnStyle)
                Change(styleValue, value)
            End Set
        End Property

        ''' <summary>The list a DropDownList column shows; the grid follows later changes to its items.</summary>
        Public Property ValueList As ValueList
            Get
                Return listValue
            End Get
            Set(value As ValueList)
                If listValue IsNot Nothing Then RemoveHandler listValue.ValueListItems.CollectionChanged, AddressOf ListChanged
                If value IsNot Nothing Then AddHandler value.ValueListItems.CollectionChanged, AddressOf ListChanged
                Change(listValue, value)
            End Set
        End Property

        ''' <summary>A text editor whose PasswordChar masks this column's cells.</summary>
        Public Property EditorComponent As Control
            Get
                Return editorValue
            End Get
            Set(value As Control)
                Change(editorValue, value)
            End Set
        End Property

        Private Sub ListChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            grid.LayoutChanged()
        End Sub
    End Class

    Public Class ColumnFiltersCollection
        ''' <summary>The grid filters nothing, so there is nothing to clear.</summary>
        Public Sub ClearAllFilters()
        End Sub
    End Class

    Public Class UltraGridBand
        Private ReadOnly grid As UltraGrid
        Private ReadOnly columnList As New List(Of UltraGridColumn)
        Public ReadOnly Property Columns As KeyedList(Of UltraGridColumn)
        Public ReadOnly Property ColumnFilters As New ColumnFiltersCollection

        Friend Sub New(grid As UltraGrid)
            Me.grid = grid
            Columns = New KeyedList(Of UltraGridColumn)(columnList, Function(c) c.Key)
        End Sub

        ''' <summary>One column per column of the table (none without a table).</summary>
        Friend Sub Reset(table As DataTable)
            columnList.Clear()
            If table Is Nothing Then Return
            For Each c As DataColumn In table.Columns
                columnList.Add(New UltraGridColumn(grid, c.ColumnName, columnList.Count))
            Next
        End Sub

        ''' <summary>Adds an empty data row and makes its first cell active.</summary>
        Public Function AddNew() As UltraGridRow
            Return grid.AddRow()
        End Function
    End Class

    Public Class GroupByBox
        Public Property Hidden As Boolean
        Public Property Appearance As New Appearance
        Public Property BandLabelAppearance As New Appearance
        Public Property PromptAppearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
    End Class

    ''' <summary>Display defaults. The grid applies HeaderAppearance.BackColor and CellClickAction
    ''' (Edit starts editing on click); the other settings are kept only.</summary>
    Public Class UltraGridOverride
        Public Property HeaderAppearance As New Appearance
        Public Property CellAppearance As New Appearance
        Public Property RowAppearance As New Appearance
        Public Property ActiveRowAppearance As New Appearance
        Public Property ActiveCellAppearance As New Appearance
        Public Property TemplateAddRowAppearance As New Appearance
        Public Property GroupByRowAppearance As New Appearance
        Public Property CardAreaAppearance As New Appearance
        Public Property RowSelectorAppearance As New Appearance
        Public Property RowSelectors As DefaultableBoolean
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property AllowRowFiltering As DefaultableBoolean
        Public Property HeaderStyle As HeaderStyle
        Public Property HeaderClickAction As HeaderClickAction
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property SelectTypeRow As SelectType
        Public Property SelectTypeCol As SelectType
        Public Property SelectTypeCell As SelectType
        Public Property FilterUIType As FilterUIType
        Public Property FilterOperandDropDownItems As FilterOperandDropDownItems
    End Class

    Public Class UltraGridLayout
        Private ReadOnly grid As UltraGrid
        Public ReadOnly Property Bands As ReadOnlyCollection(Of UltraGridBand)
        Public ReadOnly Property Override As New UltraGridOverride
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public ReadOnly Property ValueLists As New ValueListsCollection
        Public Property Appearance As New Appearance
        Public Property AllowCardPrinting As AllowCardPrinting
        Public Property ViewStyleBand As ViewStyleBand
        Public Property ScrollStyle As ScrollStyle
        Public Property ScrollBounds As ScrollBounds
        Public Property MaxRowScrollRegions As Integer
        Public Property MaxColScrollRegions As Integer
        Public Property CaptionVisible As DefaultableBoolean
        Public Property BorderStyle As UIElementBorderStyle

        Friend Sub New(grid As UltraGrid)
            Me.grid = grid
            ' Only one band is ever created here, from the single bound table, so child relations
            ' of the data get no bands or child rows in this stub, unlike the Infragistics grid,
            ' which adds a band for each level of related data.
            Bands = New ReadOnlyCollection(Of UltraGridBand)({New UltraGridBand(grid)})
        End Sub

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return grid.Rows
            End Get
        End Property
    End Class
End Namespace
