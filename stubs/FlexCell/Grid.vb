' 替代件: a stand-in for FlexCell.Grid, the commercial grid control that no package registry serves.
' It is written from Form1's calls alone and holds only the members the program uses, but it does a
' grid's real work: it draws the cells, keeps merged blocks, inserts and deletes rows, and takes a
' user's clicks, check boxes, drop-downs and typed text.

Public Enum CellTypeEnum
    TextBox
    ComboBox
    CheckBox
    Button
End Enum

Public Enum AlignmentEnum
    MiddleLeft
End Enum

Public Class Grid
    Inherits UserControl

    ' Every row is this high. Row 0, the header, stays at the top while the other rows scroll.
    Private Const RowHeight As Integer = 20

    Private ReadOnly rowList As New List(Of Row)
    Private ReadOnly columnList As New List(Of Column)
    ' Merged blocks: X and Y are the first column and row, Right and Bottom one past the last.
    Private ReadOnly merges As New List(Of Rectangle)
    Private ReadOnly combos As New Dictionary(Of Integer, Windows.Forms.ComboBox)
    Private WithEvents editor As New TextBox With {.Visible = False, .BorderStyle = BorderStyle.None}
    Private activeRow As Integer = 1
    Private activeCol As Integer = 1
    ' The cell a user's edit goes to: the active cell, or the top-left cell of its merged block.
    Private editRow As Integer
    Private editCol As Integer
    ' Set while a drop-down is filled and opened, so that only a pick writes the cell.
    Private opening As Boolean

    Public Property ExtendLastCol As Boolean
    Public Shadows Property DefaultFont As Font = Control.DefaultFont
    Public Property GridColor As Color = Color.Silver
    Public Property MouseWheelSpeed As Short = 3

    Public Event ButtonClick(Sender As Object, e As ButtonClickEventArgs)
    Public Event CellChange(Sender As Object, e As CellChangeEventArgs)
    Public Event ComboDropDown(Sender As Object, e As ComboDropDownEventArgs)

    Public Class CellEventArgs
        Inherits EventArgs
        Public ReadOnly Row As Integer
        Public ReadOnly Col As Integer
        Public Sub New(row As Integer, col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class ButtonClickEventArgs
        Inherits CellEventArgs
        Public Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class CellChangeEventArgs
        Inherits CellEventArgs
        Public Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class ComboDropDownEventArgs
        Inherits CellEventArgs
        Public Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
        AutoScroll = True
        Controls.Add(editor)
    End Sub

    Public Property Rows As Integer
        Get
            Return rowList.Count
        End Get
        Set(value As Integer)
            If value < rowList.Count Then rowList.RemoveRange(value, rowList.Count - value)
            Do While rowList.Count < value
                rowList.Add(NewRow())
            Loop
            Invalidate()
        End Set
    End Property

    Public Property Cols As Integer
        Get
            Return columnList.Count
        End Get
        Set(value As Integer)
            If value < columnList.Count Then columnList.RemoveRange(value, columnList.Count - value)
            Do While columnList.Count < value
                columnList.Add(New Column())
            Loop
            For Each r In rowList
                FitCells(r)
            Next
            Invalidate()
        End Set
    End Property

    Private Function NewRow() As Row
        Dim r As New Row(Me)
        FitCells(r)
        Return r
    End Function

    Private Sub FitCells(r As Row)
        If r.Cells.Count > Cols Then r.Cells.RemoveRange(Cols, r.Cells.Count - Cols)
        Do While r.Cells.Count < Cols
            r.Cells.Add(New Cell(Me))
        Loop
    End Sub

    ''' <summary>
    ''' Clears the cells, the merged blocks and the column settings.
    ''' </summary>
    Public Sub NewFile()
        CloseEditors()
        rowList.Clear()
        columnList.Clear()
        merges.Clear()
        activeRow = 1
        activeCol = 1
        Invalidate()
    End Sub

    Public Function Cell(r As Integer, c As Integer) As Cell
        Return rowList(r).Cells(c)
    End Function

    Public Function Row(r As Integer) As Row
        Return rowList(r)
    End Function

    Public Function Column(c As Integer) As Column
        Return columnList(c)
    End Function

    Public ReadOnly Property ActiveCell As Cell
        Get
            Return Cell(activeRow, activeCol)
        End Get
    End Property

    ''' <summary>
    ''' The range grows until it covers every merged block it touches, so one cell of a block gives
    ''' the whole block.
    ''' </summary>
    Public Function Range(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As Range
        Dim block = Rectangle.FromLTRB(Math.Min(c1, c2), Math.Min(r1, r2), Math.Max(c1, c2) + 1, Math.Max(r1, r2) + 1)
        Dim grown As Boolean = True
        Do While grown
            grown = False
            For Each m In merges
                If m.IntersectsWith(block) AndAlso Not block.Contains(m) Then
                    block = Rectangle.Union(block, m)
                    grown = True
                End If
            Next
        Loop
        Return New Range(Me, block)
    End Function

    Friend Sub MergeBlock(block As Rectangle)
        merges.RemoveAll(Function(m) m.IntersectsWith(block))
        merges.Add(block)
        Invalidate()
    End Sub

    ' The form passes empty text only, so the new row's cells start empty.
    Public Sub AddItem(ItemString As String, Optional Redraw As Boolean = True)
        Rows += 1
    End Sub

    ''' <summary>
    ''' Inserts count empty rows before row r. Merged blocks below move down; a block that the new
    ''' rows fall inside grows.
    ''' </summary>
    Public Sub InsertRow(r As Integer, count As Integer)
        For index As Integer = 1 To count
            rowList.Insert(r, NewRow())
        Next
        For index As Integer = 0 To merges.Count - 1
            Dim m = merges(index)
            If m.Y >= r Then
                m.Y += count
            ElseIf m.Bottom > r Then
                m.Height += count
            End If
            merges(index) = m
        Next
        Invalidate()
    End Sub

    Friend Sub DeleteRow(row As Row)
        CloseEditors()
        Dim r = rowList.IndexOf(row)
        rowList.RemoveAt(r)
        For index As Integer = merges.Count - 1 To 0 Step -1
            Dim m = merges(index)
            If m.Y > r Then
                m.Y -= 1
            ElseIf m.Bottom > r Then
                m.Height -= 1
            End If
            If m.Width * m.Height > 1 Then merges(index) = m Else merges.RemoveAt(index)
        Next
        activeRow = Math.Min(Math.Max(activeRow, 1), Rows - 1)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Where a cell stands now: X is its column, Y its row.
    ''' </summary>
    Friend Function Locate(cell As Cell) As Point
        For r As Integer = 0 To rowList.Count - 1
            Dim c = rowList(r).Cells.IndexOf(cell)
            If c >= 0 Then Return New Point(c, r)
        Next
        Return New Point(-1, -1)
    End Function

    Friend Sub Written(cell As Cell)
        Dim at = Locate(cell)
        Invalidate()
        RaiseEvent CellChange(Me, New CellChangeEventArgs(at.Y, at.X))
    End Sub

    Public Function ComboBox(c As Integer) As Windows.Forms.ComboBox
        If Not combos.ContainsKey(c) Then
            Dim box As New Windows.Forms.ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Visible = False}
            AddHandler box.SelectedIndexChanged, AddressOf ComboPicked
            Controls.Add(box)
            combos(c) = box
        End If
        Return combos(c)
    End Function

    ''' <summary>
    ''' A click makes the cell active. A button raises ButtonClick; on a cell that its row and column
    ''' leave unlocked, a check box toggles between "1" and "0", a drop-down opens, and a second
    ''' click on a text cell starts typing.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        CloseEditors()
        Focus()
        Dim hit = HitTest(e.X, e.Y)
        If hit.X < 1 OrElse hit.Y < 1 Then Return
        Dim again As Boolean = hit.X = activeCol AndAlso hit.Y = activeRow
        activeRow = hit.Y
        activeCol = hit.X
        Invalidate()
        Dim celltype = columnList(activeCol).CellType
        If celltype = CellTypeEnum.Button Then
            RaiseEvent ButtonClick(Me, New ButtonClickEventArgs(activeRow, activeCol))
        ElseIf Not EditTarget() Then
        ElseIf celltype = CellTypeEnum.CheckBox Then
            Cell(editRow, editCol).Text = If(Cell(editRow, editCol).Text = "1", "0", "1")
        ElseIf celltype = CellTypeEnum.ComboBox Then
            DropDown()
        ElseIf again Then
            BeginEdit(Cell(editRow, editCol).Text)
        End If
    End Sub

    ' Typing on the active text cell starts the edit with the typed character.
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If Char.IsControl(e.KeyChar) OrElse activeRow >= Rows Then Return
        If columnList(activeCol).CellType = CellTypeEnum.TextBox AndAlso EditTarget() Then BeginEdit(e.KeyChar)
    End Sub

    ' Sets the edit cell from the active cell and tells whether its row and column take an edit.
    Private Function EditTarget() As Boolean
        With Range(activeRow, activeCol, activeRow, activeCol)
            editRow = .FirstRow
            editCol = .FirstCol
        End With
        Return Not (rowList(activeRow).Locked OrElse columnList(activeCol).Locked)
    End Function

    Private Sub BeginEdit(text As String)
        editor.Font = DefaultFont
        editor.Bounds = CellBounds(editRow, editCol)
        editor.Text = text
        editor.Visible = True
        editor.Focus()
        editor.SelectionStart = text.Length
    End Sub

    Private Sub editor_KeyDown(sender As Object, e As KeyEventArgs) Handles editor.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            editor.Visible = False
            Cell(editRow, editCol).Text = editor.Text
            Focus()
        ElseIf e.KeyCode = Keys.Escape Then
            editor.Visible = False
        End If
    End Sub

    ' ComboDropDown lets the form fill the list; the list then opens over the cell on its text.
    Private Sub DropDown()
        Dim box = ComboBox(editCol)
        opening = True
        RaiseEvent ComboDropDown(Me, New ComboDropDownEventArgs(editRow, editCol))
        box.SelectedIndex = box.FindStringExact(Cell(editRow, editCol).Text)
        box.Font = DefaultFont
        box.Bounds = CellBounds(editRow, editCol)
        box.Visible = True
        box.Focus()
        box.DroppedDown = True
        opening = False
    End Sub

    Private Sub ComboPicked(sender As Object, e As EventArgs)
        Dim box As Windows.Forms.ComboBox = sender
        If opening OrElse Not box.Visible OrElse box.SelectedIndex < 0 Then Return
        Dim picked As String = box.SelectedItem.ToString()
        CloseEditors()
        Cell(editRow, editCol).Text = picked
    End Sub

    Private Sub CloseEditors()
        editor.Visible = False
        For Each box In combos.Values
            If box.Visible Then
                box.DroppedDown = False
                box.Visible = False
            End If
        Next
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        CloseEditors()
        AutoScrollPosition = New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y - Math.Sign(e.Delta) * MouseWheelSpeed * RowHeight)
        Invalidate()
    End Sub

    Protected Overrides Sub OnScroll(se As ScrollEventArgs)
        MyBase.OnScroll(se)
        CloseEditors()
        Invalidate()
    End Sub

    ' Hidden columns are 0 wide; with ExtendLastCol the last column fills the rest of the width.
    Private Function ColumnWidths() As Integer()
        Dim widths = columnList.Select(Function(c) If(c.Visible, c.Width, 0)).ToArray()
        If ExtendLastCol AndAlso widths.Length > 0 Then
            widths(widths.Length - 1) = Math.Max(widths.Last(), ClientSize.Width - widths.Sum() + widths.Last())
        End If
        Return widths
    End Function

    ' The row and column under a point: X is the column, Y the row, -1 outside the cells.
    Private Function HitTest(x As Integer, y As Integer) As Point
        Dim r As Integer = If(y < RowHeight, 0, (y - AutoScrollPosition.Y) \ RowHeight)
        Dim c As Integer = -1
        Dim left As Integer = AutoScrollPosition.X
        Dim widths = ColumnWidths()
        For index As Integer = 0 To widths.Length - 1
            If x >= left AndAlso x < left + widths(index) Then c = index
            left += widths(index)
        Next
        Return New Point(c, If(r < Rows, r, -1))
    End Function

    ' The area a cell is drawn in: the whole merged block for a cell of one.
    Private Function CellBounds(r As Integer, c As Integer) As Rectangle
        Dim widths = ColumnWidths()
        With Range(r, c, r, c)
            Dim x = AutoScrollPosition.X + widths.Take(.FirstCol).Sum()
            Dim y = If(r = 0, 0, .FirstRow * RowHeight + AutoScrollPosition.Y)
            Return New Rectangle(x, y, widths.Skip(.FirstCol).Take(.LastCol - .FirstCol + 1).Sum(), (.LastRow - .FirstRow + 1) * RowHeight)
        End With
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim widths = ColumnWidths()
        AutoScrollMinSize = New Size(widths.Sum(), Rows * RowHeight)
        ' The header is drawn last, over the rows scrolled under it.
        For r As Integer = 1 To Rows - 1
            DrawRow(e.Graphics, r, widths)
        Next
        If Rows > 0 Then DrawRow(e.Graphics, 0, widths)
        If activeRow < Rows AndAlso activeCol < Cols AndAlso widths(activeCol) > 0 Then
            ControlPaint.DrawFocusRectangle(e.Graphics, CellBounds(activeRow, activeCol))
        End If
    End Sub

    ' A merged block is drawn once, from its top-left cell, showing that cell's text.
    Private Sub DrawRow(g As Graphics, r As Integer, widths As Integer())
        For c As Integer = 0 To Cols - 1
            Dim block = Range(r, c, r, c)
            If widths(c) = 0 OrElse block.FirstRow <> r OrElse block.FirstCol <> c Then Continue For
            Dim bounds = CellBounds(r, c)
            Dim cell = Me.Cell(r, c)
            Dim back As Color = If(cell.BackColor.IsEmpty, SystemColors.Window, cell.BackColor)
            If r = 0 OrElse c = 0 Then back = SystemColors.Control
            Using brush As New SolidBrush(back)
                g.FillRectangle(brush, bounds)
            End Using
            Dim celltype = If(r = 0, CellTypeEnum.TextBox, columnList(c).CellType)
            If celltype = CellTypeEnum.CheckBox Then
                ControlPaint.DrawCheckBox(g, bounds.X + 3, bounds.Y + (RowHeight - 13) \ 2, 13, 13, If(cell.Text = "1", ButtonState.Checked, ButtonState.Normal))
            ElseIf celltype = CellTypeEnum.Button Then
                ControlPaint.DrawButton(g, Rectangle.Inflate(bounds, -1, -1), ButtonState.Normal)
            Else
                Dim fore As Color = If(cell.ForeColor.IsEmpty, ForeColor, cell.ForeColor)
                TextRenderer.DrawText(g, cell.Text, DefaultFont, bounds, fore, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            End If
            Using pen As New Pen(GridColor)
                g.DrawRectangle(pen, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1)
            End Using
        Next
    End Sub
End Class

Public Class Cell
    Private ReadOnly owner As Grid
    Private value As String = String.Empty
    Public Property Tag As Object
    Public Property ForeColor As Color = Color.Empty
    Public Property BackColor As Color = Color.Empty

    Friend Sub New(owner As Grid)
        Me.owner = owner
    End Sub

    ''' <summary>
    ''' Every write, by code or by the user, raises the grid's CellChange.
    ''' </summary>
    Public Property Text As String
        Get
            Return value
        End Get
        Set(text As String)
            value = If(text, String.Empty)
            owner.Written(Me)
        End Set
    End Property

    ''' <summary>
    ''' The row the cell stands in now: rows move when others are inserted or deleted.
    ''' </summary>
    Public ReadOnly Property Row As Integer
        Get
            Return owner.Locate(Me).Y
        End Get
    End Property
End Class

Public Class Row
    Private ReadOnly owner As Grid
    Friend ReadOnly Cells As New List(Of Cell)
    Public Property Locked As Boolean

    Friend Sub New(owner As Grid)
        Me.owner = owner
    End Sub

    ''' <summary>
    ''' Removes the row; the rows below move up with their cells and merged blocks.
    ''' </summary>
    Public Sub Delete()
        owner.DeleteRow(Me)
    End Sub
End Class

Public Class Column
    Public Property Width As Integer = 64
    Public Property CellType As CellTypeEnum = CellTypeEnum.TextBox
    Public Property Alignment As AlignmentEnum = AlignmentEnum.MiddleLeft
    Public Property Visible As Boolean = True
    Public Property Locked As Boolean
End Class

Public Class Range
    Private ReadOnly owner As Grid
    Private ReadOnly block As Rectangle
    Public ReadOnly FirstRow As Integer
    Public ReadOnly FirstCol As Integer
    Public ReadOnly LastRow As Integer
    Public ReadOnly LastCol As Integer

    Friend Sub New(owner As Grid, block As Rectangle)
        Me.owner = owner
        Me.block = block
        FirstRow = block.Y
        FirstCol = block.X
        LastRow = block.Bottom - 1
        LastCol = block.Right - 1
    End Sub

    ''' <summary>
    ''' Joins the range, and every merged block it overlaps, into one block.
    ''' </summary>
    Public Sub Merge()
        owner.MergeBlock(block)
    End Sub
End Class
