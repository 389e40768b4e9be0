<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests share the clipboard, the open message boxes and one UI thread, and the assembly turns
''' off test parallelization so that they run one at a time. Each test builds its own form through
''' ShowForm and disposes it when its Using block ends.
''' </summary>
Public Class Form1Tests
    <Fact>
    Public Sub StartShowsPortsAndDefaultGroups()
        Using form = ShowForm()
            ' The title must equal the fixed prefix followed by the assembly's version string.
            Assert.Equal("NoCarPowerSupply_" & GetType(Form1).Assembly.GetName().Version.ToString(), form.Text)
            Dim ports = Grid(form, "PortTable")
            Assert.Equal(6, ports.Rows)
            ' Texts skips header row 0, so a six-row grid gives five texts, one each for rows 1 to
            ' 5.
            Assert.Equal({"有卡取电", "无卡取电 CH 1", "无卡取电 CH 2", "无卡取电 CH 3", "无卡取电 CH 4"}, Texts(ports, 0))
            Assert.Equal({"有卡取电", "开门磁", "门口红外", "卫红外", "浴红外"}, Texts(ports, 1))
            Dim conditions = Grid(form, "IfGrid")
            Assert.Equal(16, conditions.Rows)
            ' Groups reads column 1 through CtabRange for rows 1 to 15. The nine "3" entries are
            ' rows 3 to 11, and that span is what the next assertion expects.
            Assert.Equal({"1", "2", "3", "3", "3", "3", "3", "3", "3", "3", "3", "4", "4", "5", "6"}, Groups(conditions))
            Dim group3 As New CtabRange(conditions, 7, 1)
            ' A CtabRange built on any row of group 3 reports the group's first and last rows.
            ' Built from column 19 it still ends at row 11.
            Assert.Equal({3, 11}, {group3.fr, group3.lr})
            Assert.Equal(11, New CtabRange(conditions, 7, 19).lr)
            Assert.Equal("开门磁", conditions.Cell(0, 5).Text)
            Assert.False(conditions.Column(12).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PortAliasNamesAndLocksConditionColumn()
        Using form = ShowForm()
            Dim ports = Grid(form, "PortTable")
            Dim conditions = Grid(form, "IfGrid")
            ' Type double-clicks to open the editor and commits with Enter, so the grid's
            ' CellChange fires as it would for a user. The condition grid's header cell (0, 5)
            ' then shows the new alias.
            Type(ports, 2, 1, "门磁")
            Assert.Equal("门磁", conditions.Cell(0, 5).Text)
            Assert.False(conditions.Column(5).Locked)
            ' Clearing the alias locks column 5 of the condition grid again.
            Type(ports, 2, 1, "")
            Assert.True(conditions.Column(5).Locked)
        End Using
    End Sub

    <Fact>
    Public Sub PortDropDownsOfferTheirRanges()
        Using form = ShowForm()
            Dim ports = Grid(form, "PortTable")
            ' Pick clicks first, which raises ComboDropDown so that the list is filled. It then
            ' sets SelectedIndex, and because the box is visible and no longer opening,
            ' ComboPicked writes the cell.
            Pick(ports, 2, 3, "50")
            Assert.Equal("50", ports.Cell(2, 3).Text)
            Dim thresholds = ports.ComboBox(3).Items.Cast(Of Object)().Select(Function(item) CInt(item))
            ' Enumerable.Range(0, 101) yields 0 to 100 inclusive, and the items are compared after
            ' CInt.
            Assert.Equal(Enumerable.Range(0, 101), thresholds)
            Pick(ports, 2, 6, "255")
            Assert.Equal(256, ports.ComboBox(6).Items.Count)
            Pick(ports, 2, 7, "时")
            Assert.Equal({"秒", "分", "时"}, ports.ComboBox(7).Items.Cast(Of String)())
            Assert.Equal("时", ports.Cell(2, 7).Text)
            ' Column 5 is a check box. Each click on the unlocked cell toggles it between "1" and
            ' "0" in OnMouseDown, so two clicks return it to "0".
            Click(ports, 2, 5)
            Assert.Equal("1", ports.Cell(2, 5).Text)
            Click(ports, 2, 5)
            Assert.Equal("0", ports.Cell(2, 5).Text)
        End Using
    End Sub

    <Fact>
    Public Sub PortDataButtonCopiesTheRowFrame()
        Using form = ShowForm()
            Dim ports = Grid(form, "PortTable")
            Click(ports, 2, 8)
            ' Column 8 is a button cell. Its click raises ButtonClick, and the frame text ends up
            ' on the clipboard.
            Assert.Equal("cc c0 16 00 5e d9 01 00 01 00 09 02 01 02 00 00 02 00 00 00 01 00", Clipboard.GetText())
            Pick(ports, 2, 3, "50")
            Click(ports, 2, 5)
            Type(ports, 2, 2, "3")
            Click(ports, 2, 8)
            ' The second expected frame follows the threshold, check box and address edits made
            ' after the first click.
            Assert.Equal("cc c0 16 00 7d 4a 01 00 01 00 09 02 01 03 00 32 02 01 00 00 01 00", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub PortDataButtonRejectsBadAddresses()
        Using form = ShowForm()
            Dim ports = Grid(form, "PortTable")
            ' Seeding the clipboard lets the last assertion prove that neither rejected click
            ' wrote a frame.
            Clipboard.SetText("unchanged")
            Type(ports, 2, 2, "abc")
            ' Message runs the click while a 50 ms timer closes the box. The returned text joins
            ' all of the box's string fields, so the check uses Contains rather than Equal.
            Assert.Contains("请输入正确的端口地址！", Message(Sub() Click(ports, 2, 8)))
            Type(ports, 2, 2, "70000")
            Assert.Contains("生成数据失败！", Message(Sub() Click(ports, 2, 8)))
            Assert.Equal("unchanged", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub ConditionDropDownsOfferTheirLists()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            ' The lambda reads a list only after Pick has opened it, because the form fills the
            ' list during ComboDropDown.
            Dim items = Function(c As Integer) conditions.ComboBox(c).Items.Cast(Of Object)().Select(Function(item) item.ToString())
            Pick(conditions, 1, 3, "无人至有人")
            Assert.Equal({"无人至有人", "有人至无人", "短暂离开", "长期离开"}, items(3))
            Pick(conditions, 1, 5, "关至开")
            Assert.Equal({"不判断", "开门", "关门", "关至开", "开至关"}, items(5))
            Assert.Equal("关至开", conditions.Cell(1, 5).Text)
            Pick(conditions, 1, 6, "触发")
            Assert.Equal({"不判断", "触发", "释放"}, items(6))
            ' Picking "0" here mainly opens the list so its 256 items can be counted.
            Pick(conditions, 1, 16, "0")
            Assert.Equal(256, items(16).Count())
            Pick(conditions, 1, 19, "分")
            Assert.Equal({"秒", "分", "时"}, items(19))
        End Using
    End Sub

    <Fact>
    Public Sub ConditionEditsSpreadStateAndCheckHoldTime()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            Pick(conditions, 7, 3, "有人至无人")
            ' Picking a state on row 7 spreads it over all of group 3. Skip(2).Take(9) covers rows
            ' 3 to 11, while rows 2 and 12 keep their own states.
            Assert.Equal(Enumerable.Repeat("有人至无人", 9), Texts(conditions, 3).Skip(2).Take(9))
            Assert.Equal(Color.Orange, conditions.Cell(3, 3).ForeColor)
            Assert.Equal("无人至有人", conditions.Cell(2, 3).Text)
            Assert.Equal("短暂离开", conditions.Cell(12, 3).Text)
            ' A hold time of 200 is rejected against the group's timeout, and the offending cell
            ' turns OrangeRed.
            Assert.Contains("条件延时时间不能大于条件组超时时间！", Message(Sub() Pick(conditions, 1, 16, "200")))
            Assert.Equal(Color.OrangeRed, conditions.Cell(1, 16).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub ConditionEditsWarnOnLastGroupAndZeroTimeout()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            ' Row 15 is the last row of the 16-row grid, so both leaving states are refused there.
            Assert.Contains("长期离开 不能作为最后一行", Message(Sub() Pick(conditions, 15, 3, "长期离开")))
            Assert.Contains("短暂离开不能作为最后一行", Message(Sub() Pick(conditions, 15, 3, "短暂离开")))
            Assert.Contains("条件组超时时间不能为0！", Message(Sub() Pick(conditions, 1, 18, "0")))
            Assert.Equal(Color.OrangeRed, conditions.Cell(1, 18).BackColor)
            ' A nonzero timeout opens no box, so Message returns Nothing and the cell goes back to
            ' White.
            Assert.Null(Message(Sub() Pick(conditions, 1, 18, "5")))
            Assert.Equal(Color.White, conditions.Cell(1, 18).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub ConditionDataButtonCopiesTheRowFrame()
        Using form = ShowForm()
            Click(Grid(form, "IfGrid"), 1, 20)
            Assert.Equal("cc c0 19 00 67 05 01 00 01 00 08 01 01 01 00 00 01 00 02 00 00 00 01 00 01", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub FrameRulesCrcAndCodes()
        Using form As New Form1()
            ' GetCRC16CheckSum takes the bytes and their count and returns the two check bytes.
            Assert.Equal({&H37, &H4B}, form.GetCRC16CheckSum(Text.Encoding.ASCII.GetBytes("123456789"), 9))
        End Using
        ' The expected codes show that "不判断" maps to 0 and that the four door states map to
        ' nonzero values.
        Assert.Equal({2, 1, 3, 4, 0}, {"开门", "关门", "开至关", "关至开", "不判断"}.Select(AddressOf Form1.GetNoCarDataKeyVal))
    End Sub

    <Fact>
    Public Sub AddConditionCopiesRowIntoItsGroup()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            ' Row 4 lies in group 3, so adding a condition grows that group to rows 3 to 12.
            ' Column 2 is renumbered from 1 to 10 and the grid reaches 17 rows.
            Click(conditions, 4, 1)
            Press(form, "ToolStripButton1")
            Assert.Equal(17, conditions.Rows)
            Assert.Equal(Enumerable.Range(1, 10).Select(Function(n) CStr(n)), Texts(conditions, 2).Skip(2).Take(10))
            Assert.Equal({"1", "2", "3", "3", "3", "3", "3", "3", "3", "3", "3", "3", "4", "4", "5", "6"}, Groups(conditions))
            Assert.Equal("触发", conditions.Cell(4, 7).Text)
        End Using
    End Sub

    <Fact>
    Public Sub AddConditionKeepsEveryGroupsState()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            ' Row 14 belongs to group 5. The new row joins it with the same state, and group 6
            ' moves down to row 16.
            Click(conditions, 14, 1)
            Press(form, "ToolStripButton1")
            Assert.Equal({"长期离开", "长期离开", "有人至无人"}, Texts(conditions, 3).Skip(13))
            Assert.Equal({"5", "5", "6"}, Groups(conditions).Skip(13))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteConditionRenumbersButKeepsConditionOne()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            ' Deleting row 6 leaves group 3 with eight conditions, numbered 1 to 8 in rows 3 to
            ' 10.
            Click(conditions, 6, 1)
            Press(form, "ToolStripButton3")
            Assert.Equal(15, conditions.Rows)
            Assert.Equal(Enumerable.Range(1, 8).Select(Function(n) CStr(n)), Texts(conditions, 2).Skip(2).Take(8))
            Assert.Equal("不判断", conditions.Cell(6, 9).Text)
            ' Row 3 holds condition one of its group, and the press leaves the row count at 15.
            Click(conditions, 3, 1)
            Press(form, "ToolStripButton3")
            Assert.Equal(15, conditions.Rows)
        End Using
    End Sub

    <Fact>
    Public Sub AddGroupAppendsNextNumber()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            ' The appended group lands on row 16 as group 7 and carries the default values checked
            ' below.
            Press(form, "ToolStripButton2")
            Assert.Equal(17, conditions.Rows)
            Assert.Equal({"7", "1", "有人至无人", "10", "分"}, {1, 2, 3, 18, 19}.Select(Function(c) conditions.Cell(16, c).Text))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteGroupClosesTheNumbering()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            ' Deleting group 3 removes its nine rows, leaving 7. Groups 4 to 6 close up to become
            ' 3 to 5, and the old row 12 state now sits on row 3.
            Click(conditions, 5, 1)
            Press(form, "ToolStripButton4")
            Assert.Equal(7, conditions.Rows)
            Assert.Equal({"1", "2", "3", "3", "4", "5"}, Groups(conditions))
            Assert.Equal("短暂离开", conditions.Cell(3, 3).Text)
        End Using
    End Sub

    <Fact>
    Public Sub DeletedGroupsNumbersCanBeAddedAgain()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            Click(conditions, 15, 1)
            Press(form, "ToolStripButton4")
            Press(form, "ToolStripButton2")
            Assert.Equal("6", conditions.Cell(15, 1).Text)
            ' The snapshot covers rows 1 to 14 in columns 1 to 19, meaning every row of groups 1
            ' to 5.
            Dim groups1To5 = Function() Enumerable.Range(1, 19).Select(Function(c) Texts(conditions, c).Take(14)).SelectMany(Function(texts) texts).ToArray()
            Dim before = groups1To5()
            Click(conditions, 15, 1)
            Press(form, "ToolStripButton1")
            ' The added condition gives the re-added group 6 two rows numbered 1 and 2, and the
            ' rows above stay unchanged.
            Assert.Equal({"1", "2"}, Texts(conditions, 2).Skip(14))
            Assert.Equal({"6", "6"}, Groups(conditions).Skip(14))
            Assert.Equal(before, groups1To5())
        End Using
    End Sub

    <Fact>
    Public Sub DeleteGroupMovesRowListsWithTheNumbers()
        Using form = ShowForm()
            Dim conditions = Grid(form, "IfGrid")
            Click(conditions, 5, 1)
            Press(form, "ToolStripButton4")
            Click(conditions, 4, 1)
            Press(form, "ToolStripButton1")
            ' After the deletion, row 4 lies in the renumbered group 3. That group grows to rows 3
            ' to 5 with conditions 1 to 3, and the next append becomes group 6.
            Assert.Equal({"1", "1", "1", "2", "3", "1", "1"}, Texts(conditions, 2))
            Press(form, "ToolStripButton2")
            Assert.Equal({"1", "2", "3", "3", "3", "4", "5", "6"}, Groups(conditions))
        End Using
    End Sub
End Class
