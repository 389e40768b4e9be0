''' <summary>
''' Shows Form1 as the program does and drives its grids as a user would, through the grid's own
''' mouse and key handling.
''' </summary>
Friend Module Ui
    ' The grid stand-in draws every row this high, the header row included.
    Private Const RowHeight As Integer = 20

    Public Function ShowForm() As Form1
        Dim form As New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Function Grid(form As Form, name As String) As FlexCell.Grid
        Return CType(form.Controls.Find(name, True)(0), FlexCell.Grid)
    End Function

    Public Sub Press(form As Form, name As String)
        CType(form.Controls.Find("ToolStrip1", True)(0), ToolStrip).Items(name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A left click on the middle of cell (r, c), with the row scrolled into view first.
    ''' </summary>
    Public Sub Click(grd As FlexCell.Grid, r As Integer, c As Integer)
        grd.Refresh()
        grd.AutoScrollPosition = New Point(0, Math.Max(0, (r - 2) * RowHeight))
        Dim x As Integer = grd.AutoScrollPosition.X + grd.Column(c).Width \ 2
        For index As Integer = 0 To c - 1
            If grd.Column(index).Visible Then x += grd.Column(index).Width
        Next
        Dim y As Integer = r * RowHeight + grd.AutoScrollPosition.Y + RowHeight \ 2
        Protect(grd, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ' Opens the drop-down of cell (r, c) and picks the item with that text.
    Public Sub Pick(grd As FlexCell.Grid, r As Integer, c As Integer, item As String)
        Click(grd, r, c)
        grd.ComboBox(c).SelectedIndex = grd.ComboBox(c).FindStringExact(item)
        Application.DoEvents()
    End Sub

    ' Clicks cell (r, c) twice to start typing, types the text and commits it with Enter.
    Public Sub Type(grd As FlexCell.Grid, r As Integer, c As Integer, text As String)
        Click(grd, r, c)
        Click(grd, r, c)
        Dim editor = grd.Controls.OfType(Of TextBox)().Single()
        editor.Text = text
        Protect(editor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
    End Sub

    Private Sub Protect(target As Control, handler As String, e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
        Application.DoEvents()
    End Sub

    ' The texts of column c in rows 1 to the last.
    Public Function Texts(grd As FlexCell.Grid, c As Integer) As String()
        Return Enumerable.Range(1, grd.Rows - 1).Select(Function(r) grd.Cell(r, c).Text).ToArray()
    End Function

    ' The group number of each row, read through CtabRange as the form reads it.
    Public Function Groups(grd As FlexCell.Grid) As String()
        Return Enumerable.Range(1, grd.Rows - 1).Select(Function(r) New CtabRange(grd, r, 1).devname).ToArray()
    End Function

    ''' <summary>
    ''' Runs act while a timer closes the message box that it opens, and returns the box's texts,
    ''' or Nothing when no box opened.
    ''' </summary>
    Public Function Message(act As Action) As String
        Dim shown As String = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim box = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                   If box Is Nothing Then Return
                                   shown = String.Join(vbLf, box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(box)))
                                   box.Close()
                               End Sub
        timer.Start()
        act()
        timer.Stop()
        Return shown
    End Function
End Module
