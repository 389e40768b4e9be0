' Lets the user edit a five-row port table (PortTable) and a grid of condition groups (IfGrid).
' Clicking a row's button turns that row into a byte packet, wraps it in a frame with a CRC-16 and
' copies it to the clipboard as hex text. Form1_Load builds IfGrid first and then PortTable.
' BuildTableRow1 fills IfGrid with default groups and builds IfGridRowdic, a list of row strings
' per group that the toolbar handlers keep indexed by condition number. The CellChange handlers
' spread a state choice across a group's rows and check each row's delay against the group
' timeout; IsnotCellChange stops their own writes from re-entering, and Isoneload keeps last-row
' warnings quiet while the form loads. Button clicks go through GetPortInformation1 or
' GetConditionalInformation1, then through FillDataFrames, which calls GetCRC16CheckSum, and then
' through BytesToHexString.
Imports System.Text
Imports FlexCell

Public Class Form1
    ''' <summary>
    ''' False until both grids are built in Form1_Load. IfGrid_CellChange shows its "cannot be the
    ''' last row" warnings only while this is True, so the default rows written during start-up
    ''' never raise a message box.
    ''' </summary>
    Public Isoneload As Boolean = False
    ''' <summary>
    ''' Keyed by group number text as read through CtabRange.devname on column 1. Each list holds
    ''' one comma-joined string per condition row in row order, so condition n sits at index n-1.
    ''' ToolStripButton3 and AddIfGridRow index by that position, and ToolStripButton4 moves entries
    ''' to new keys when groups are renumbered. BuildTableRow1 creates it, so it is Nothing until
    ''' InitIfGrid1 has run.
    ''' </summary>
    Private IfGridRowdic As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' False while InitPortTable1 writes its default cells and True once they are all written.
    ''' </summary>
    Public isxiugai1 As Boolean = False
    ''' <summary>
    ''' Set while IfGrid_CellChange writes state text into other rows, and while AddIfGridRow
    ''' copies a row.
    ''' </summary>
    Public IsnotCellChange As Boolean
    ''' <summary>
    ''' Sets the title from the assembly version and builds the two grids. IfGrid is initialised
    ''' before PortTable because PortTable_CellChange writes port aliases into IfGrid's header row
    ''' and locks or unlocks IfGrid columns, so those columns must already exist.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        '设置窗体标题
        Me.Text = "NoCarPowerSupply_" & My.Application.Info.Version.ToString
        Isoneload = False
        InitIfGrid1()
        InitPortTable1()
        Isoneload = True
    End Sub

    '初始化端口表
    Public Sub InitPortTable1()
        PortTable.NewFile()
        PortTable.ExtendLastCol = False
        ' Row 0 is the header and rows 1 to 5 are the five ports. Column 8 holds the button that
        ' PortTable_ButtonClick turns into a packet.
        PortTable.Cols = 9
        PortTable.Rows = 6
        PortTable.Cell(0, 0).Text = "端口"
        PortTable.Cell(0, 1).Text = "别名"
        PortTable.Cell(0, 2).Text = "输入端口(需要先在主页设置输入回路别名)"
        PortTable.Cell(0, 3).Text = "无人->有人阈值(百分比)"
        PortTable.Cell(0, 4).Text = "有人->无人阈值(百分比)"
        PortTable.Cell(0, 5).Text = "启用"
        PortTable.Cell(0, 6).Text = "检测时间"
        PortTable.Cell(0, 7).Text = "检测时间单位"
        PortTable.Cell(0, 8).Text = "数据"
        PortTable.Row(0).Locked = True
        PortTable.Column(0).Width = 100
        PortTable.Column(1).Width = 80
        PortTable.Column(2).Width = 250
        PortTable.Column(3).Width = 150
        PortTable.Column(4).Width = 150
        PortTable.Column(5).Width = 30
        PortTable.Column(6).Width = 60
        PortTable.Column(7).Width = 80
        PortTable.Column(8).Width = 20
        ' Columns 3, 4, 6 and 7 are combo boxes whose item lists PortTable_ComboDropDown rebuilds
        ' each time one opens. Column 5 is the enable checkbox, read later as a 0/1 flag, and
        ' column 8 is the data button.
        PortTable.Column(3).CellType = CellTypeEnum.ComboBox
        PortTable.Column(4).CellType = CellTypeEnum.ComboBox
        PortTable.Column(5).CellType = CellTypeEnum.CheckBox
        PortTable.Column(6).CellType = CellTypeEnum.ComboBox
        PortTable.Column(7).CellType = CellTypeEnum.ComboBox
        PortTable.Column(8).CellType = CellTypeEnum.Button

        PortTable.Column(0).Alignment = AlignmentEnum.MiddleLeft
        PortTable.Column(1).Alignment = AlignmentEnum.MiddleLeft
        PortTable.Column(2).Alignment = AlignmentEnum.MiddleLeft
        PortTable.Column(3).Alignment = AlignmentEnum.MiddleLeft

        PortTable.Column(4).Alignment = AlignmentEnum.MiddleLeft
        PortTable.Column(5).Alignment = AlignmentEnum.MiddleLeft
        PortTable.Column(6).Alignment = AlignmentEnum.MiddleLeft
        PortTable.Column(7).Alignment = AlignmentEnum.MiddleLeft
        PortTable.Column(8).Alignment = AlignmentEnum.MiddleLeft

        isxiugai1 = False
        ' Row 1 is labelled as card power and rows 2 to 5 as channels, so row 3 reads "无卡取电 CH 2".
        ' Column 2 gets the row number as the default port address, which PortTable_ButtonClick
        ' parses back as an integer.
        For index As Integer = 1 To 5
            PortTable.Cell(index, 1).Text = " "
            If index = 1 Then
                PortTable.Cell(index, 0).Text = "有卡取电"
            Else
                PortTable.Cell(index, 0).Text = $"无卡取电 CH {index - 1}"
            End If
            ' The alias comes from GetPortName for rows 1 to 5. PortTable_CellChange copies column
            ' 1 text into IfGrid's header at column row+3.
            PortTable.Cell(index, 1).Text = GetPortName(index)
            PortTable.Cell(index, 2).Text = index
            ' The defaults are both thresholds 0, unchecked (0), detection time 0 and unit 秒.
            ' Blank or "0" values are encoded as 0 bytes by GetPortInformation1.
            PortTable.Cell(index, 3).Text = 0
            PortTable.Cell(index, 4).Text = 0
            PortTable.Cell(index, 5).Text = 0
            PortTable.Cell(index, 6).Text = 0
            PortTable.Cell(index, 7).Text = "秒"
        Next
        isxiugai1 = True
    End Sub

    '获取入口名称
    Public Function GetPortName(rowindex As Integer)
        Dim LoopStr As String = String.Empty
        Select Case rowindex
            Case 1
                LoopStr = "有卡取电"
            Case 2
                LoopStr = "开门磁"
            Case 3
                LoopStr = "门口红外"
            Case 4
                LoopStr = "卫红外"
            Case 5
                LoopStr = "浴红外"
            Case 6
                LoopStr = "床头红外"
            Case 7
                LoopStr = "镜前红外"
            Case 8
                LoopStr = "休闲红外"
            Case 9
                LoopStr = "客厅红外"
            Case 10
                LoopStr = "厅卫红外"
            Case 11
                LoopStr = "浴缸红外"
        End Select
        Return LoopStr
    End Function

    '初始化条件表
    Public Sub InitIfGrid1()
        IfGrid.NewFile()
        IfGrid.ExtendLastCol = False
        ' The 21 columns are: 0 (width 0), 1 group number, 2 condition number, 3 state, 4 to 14
        ' ports 1 to 11, 15 threshold, 16 and 17 delay and its unit, 18 and 19 group timeout and
        ' its unit, and 20 the data button. Only the header row exists until BuildTableRow1
        ' appends rows.
        IfGrid.Cols = 21
        IfGrid.Rows = 1

        IfGrid.Cell(0, 1).Text = "条件组"
        IfGrid.Cell(0, 2).Text = "条件序号"
        IfGrid.Cell(0, 3).Text = "有无人标记"
        IfGrid.Cell(0, 4).Text = "端口1"
        IfGrid.Cell(0, 5).Text = "端口2"
        IfGrid.Cell(0, 6).Text = "端口3"
        IfGrid.Cell(0, 7).Text = "端口4"
        IfGrid.Cell(0, 8).Text = "端口5"
        IfGrid.Cell(0, 9).Text = "端口6"
        IfGrid.Cell(0, 10).Text = "端口7"
        IfGrid.Cell(0, 11).Text = "端口8"
        IfGrid.Cell(0, 12).Text = "端口9"
        IfGrid.Cell(0, 13).Text = "端口10"
        IfGrid.Cell(0, 14).Text = "端口11"
        IfGrid.Cell(0, 15).Text = "触发阈值"
        IfGrid.Cell(0, 16).Text = "持续判定时间"
        IfGrid.Cell(0, 17).Text = "持续判定时间单位"
        IfGrid.Cell(0, 18).Text = "条件组超时时间"
        IfGrid.Cell(0, 19).Text = "条件组超时时间单位"
        IfGrid.Cell(0, 20).Text = "数据"

        ' Columns 9 to 14 (ports 6 to 11) are hidden. With column 15 hidden later, only ports 1 to
        ' 5 show, which matches the five PortTable rows and the five port bytes
        ' GetConditionalInformation1 encodes.
        For index As Integer = 9 To 14
            IfGrid.Column(index).Visible = False
        Next

        IfGrid.Column(3).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(4).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(5).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(6).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(7).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(8).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(9).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(10).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(11).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(12).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(13).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(14).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(15).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(16).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(17).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(18).CellType = CellTypeEnum.ComboBox
        IfGrid.Column(19).CellType = CellTypeEnum.ComboBox
        ' Clicking this button column goes to IfGrid_ButtonClick, which builds and copies the
        ' packet for that row.
        IfGrid.Column(20).CellType = CellTypeEnum.Button

        ' Width 0 keeps column 0 out of view even though it is set Visible below.
        IfGrid.Column(0).Width = 0
        IfGrid.Column(1).Width = 50
        IfGrid.Column(2).Width = 60
        IfGrid.Column(3).Width = 60
        IfGrid.Column(4).Width = 60
        IfGrid.Column(5).Width = 60
        IfGrid.Column(6).Width = 60
        IfGrid.Column(7).Width = 60
        IfGrid.Column(8).Width = 60
        IfGrid.Column(9).Width = 60
        IfGrid.Column(10).Width = 60
        IfGrid.Column(11).Width = 60
        IfGrid.Column(12).Width = 60
        IfGrid.Column(13).Width = 60
        IfGrid.Column(14).Width = 60
        IfGrid.Column(15).Width = 60
        IfGrid.Column(16).Width = 60
        IfGrid.Column(17).Width = 60
        IfGrid.Column(18).Width = 60
        IfGrid.Column(19).Width = 60
        IfGrid.Column(20).Width = 20
        IfGrid.Column(0).Visible = True
        IfGrid.Column(0).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(1).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(2).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(3).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(4).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(5).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(6).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(7).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(8).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(9).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(10).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(11).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(12).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(13).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(14).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(15).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(16).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(17).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(18).Alignment = AlignmentEnum.MiddleLeft
        IfGrid.Column(19).Alignment = AlignmentEnum.MiddleLeft

        ' The threshold column is hidden. GetConditionalInformation1 does not encode column 15.
        IfGrid.Column(15).Visible = False

        ' Appends the default groups and builds IfGridRowdic from them.
        BuildTableRow1()
    End Sub
    ''' <summary>
    ''' Appends six default groups. Groups 1 and 2 are single occupied-state rows keyed on the door
    ''' column (open, then close). Group 3 has nine rows, each triggering one of columns 6 to 14,
    ''' with condition numbers 1 to 9. Group 4 has two short-leave rows, group 5 is one long-leave
    ''' row and group 6 is one vacant row. The group-level cells are merged over multi-row groups.
    ''' Last, the finished grid is read back into IfGridRowdic.
    ''' </summary>
    Public Sub BuildTableRow1()
        ' A fresh dictionary replaces any earlier one, so calling this again discards the old
        ' per-group lists along with building new rows.
        IfGridRowdic = New Dictionary(Of String, List(Of String))
        '第一组无人至有人
        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 1
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号1
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 1

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "开门"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        ' Groups 1 to 3 start with a delay of 0 seconds and a group timeout of 1 second.
        ' IfGrid_CellChange compares these two values after conversion to seconds.
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组   
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 2
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 1

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "关门"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        ' sindex remembers the first row of group 3 so that the merges below span all nine of its
        ' rows.
        Dim sindex As Integer = IfGrid.Rows - 1
        '添加条件组      
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号      
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 1

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 2

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 3

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 4

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 5

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 6

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 7

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"


        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 8

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"

        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 3
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 9

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "无人至有人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "触发"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "1"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "秒"


        ' Column 1 is unlocked only for the merge and relocked after it. Merging columns 1, 18 and
        ' 19 from sindex to the last row makes the group show a single number and a single
        ' timeout. Later code reads these through CtabRange.devname, not through each row's own
        ' cell.
        IfGrid.Column(1).Locked = False
        IfGrid.Range(sindex, 1, IfGrid.Rows - 1, 1).Merge()
        IfGrid.Range(sindex, 18, IfGrid.Rows - 1, 18).Merge()
        IfGrid.Range(sindex, 19, IfGrid.Rows - 1, 19).Merge()
        IfGrid.Column(1).Locked = True

        ''第二组
        IfGrid.AddItem("", True)
        ' sindex moves to group 4's first row for its own two-row merge.
        sindex = IfGrid.Rows - 1
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 4
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 1

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "短暂离开"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "开至关"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        ' Groups 4 to 6 default to a 10-minute timeout, which GetTableTimeUnit converts to 600
        ' seconds.
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "10"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "分"

        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 4
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 2

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "短暂离开"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "关门"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "10"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "分"

        ' The same unlock, merge and relock as for group 3, here over group 4's two rows.
        IfGrid.Column(1).Locked = False
        IfGrid.Range(sindex, 1, IfGrid.Rows - 1, 1).Merge()
        IfGrid.Range(sindex, 18, IfGrid.Rows - 1, 18).Merge()
        IfGrid.Range(sindex, 19, IfGrid.Rows - 1, 19).Merge()
        IfGrid.Column(1).Locked = True

        ''第三组
        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 5
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 1

        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "长期离开"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "开门"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "10"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "分"

        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组        
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = 6
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = 1
        '条件组序号        
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 1

        ' The last default group is in the vacant state. IfGrid_CellChange later refuses to let a
        ' short-leave or long-leave group sit in the last row.
        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "有人至无人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "开门"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "释放"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "10"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "分"
        ' The dictionary is already empty at this point. The loop below fills it from the grid as
        ' it now stands.
        IfGridRowdic.Clear()
        Dim table As CtabRange
        Dim slist As String = String.Empty
        Dim valuesList As List(Of String)
        ' Rows are visited top to bottom, and the key comes from column 1's devname. All nine rows
        ' of group 3 therefore append to the one list for key "3" in order, which gives the index
        ' = condition number - 1 layout the toolbar handlers rely on.
        For index As Integer = 1 To IfGrid.Rows - 1
            table = New CtabRange(IfGrid, index, 1)
            If IfGridRowdic.ContainsKey(table.devname) Then
                valuesList = IfGridRowdic(table.devname)
            Else
                valuesList = New List(Of String)()
                IfGridRowdic.Add(table.devname, valuesList)
            End If
            ' Joins columns 2 to 20 with commas, each value prefixed by a comma. The leading comma
            ' is removed next, so group 1's row begins "1,无人至有人,不判断,开门".
            For index2 As Integer = 2 To IfGrid.Cols - 1
                slist = $"{slist},{IfGrid.Cell(index, index2).Text}"
            Next
            slist = slist.Remove(0, 1)
            valuesList.Add(slist)
            ' The string is reset so that the next row starts its own join.
            slist = String.Empty
        Next
    End Sub
    ''' <summary>
    ''' The header row is ignored. An alias edit in column 1 renames IfGrid's header at column
    ''' row+3, so row 1 names column 4 ("端口1") and row 5 names column 8. A blank alias (after Trim)
    ''' locks that IfGrid column so its conditions can't be edited, and any other alias unlocks it.
    ''' </summary>
    Private Sub PortTable_CellChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangeEventArgs) Handles PortTable.CellChange
        If e.Row > 0 Then
            If e.Col = 1 Then
                Dim LoopName As String = PortTable.Cell(e.Row, e.Col).Text.Trim
                IfGrid.Cell(0, e.Row + 3).Text = LoopName
                If String.IsNullOrEmpty(LoopName) Then
                    IfGrid.Column(e.Row + 3).Locked = True
                Else
                    IfGrid.Column(e.Row + 3).Locked = False
                End If

            ElseIf e.Col = 2 Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Item lists are rebuilt on every drop-down rather than once at start-up. Columns 3 and 4
    ''' offer 0 to 100 (percentages), column 6 offers 0 to 255 and column 7 offers the three unit
    ''' names that GetTimeUnitCode recognises.
    ''' </summary>
    Private Sub PortTable_ComboDropDown(ByVal Sender As Object, ByVal e As FlexCell.Grid.ComboDropDownEventArgs) Handles PortTable.ComboDropDown
        Select Case e.Col
            Case 3, 4
                PortTable.ComboBox(e.Col).Items.Clear()
                For index = 0 To 100
                    PortTable.ComboBox(e.Col).Items.Add(index)
                Next
            Case 6
                PortTable.ComboBox(e.Col).Items.Clear()
                ' Detection times go up to 255, and GetPortInformation1 encodes them as a 2-byte
                ' short.
                For index = 0 To 255
                    PortTable.ComboBox(e.Col).Items.Add(index)
                Next
            Case 7
                PortTable.ComboBox(e.Col).Items.Clear()
                PortTable.ComboBox(e.Col).Items.AddRange(New Object() {"秒", "分", "时"})
        End Select
    End Sub

    ''' <summary>
    ''' Reacts to every IfGrid edit, including its own writes. State texts recolour the cell and are
    ''' copied to all rows of the edited row's group, and short or long leave also rewrite states
    ''' above and below it. Any other text only changes colour. The row's delay is then checked
    ''' against the group timeout.
    ''' </summary>
    Private Sub IfGrid_CellChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangeEventArgs) Handles IfGrid.CellChange
        If e.Row = 0 Then
            Exit Sub
        End If
        Dim celltxt As String = IfGrid.Cell(e.Row, e.Col).Text
        Dim rtable As CtabRange
        ' The branches test with Contains and in this order. Each state text matches only its own
        ' branch, because "无人至有人" and "有人至无人" do not contain each other.
        If celltxt.Contains("无人至有人") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.Blue
            ' The writes below change other cells and fire this handler again. While the flag is
            ' set, those nested calls only recolour and then leave, so the spread does not
            ' recurse.
            If IsnotCellChange Then
                Exit Sub
            End If
            IsnotCellChange = True
            rtable = New CtabRange(IfGrid, e.Row, 1)
            ' Every row from rtable.fr to rtable.lr in the edited column gets the same text.
            ' Editing any one of group 3's nine rows sets all nine.
            For index As Integer = rtable.fr To rtable.lr
                IfGrid.Cell(index, e.Col).Text = "无人至有人"
            Next
            IsnotCellChange = False
        ElseIf celltxt.Contains("有人至无人") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.Orange
            If IsnotCellChange Then
                Exit Sub
            End If
            IsnotCellChange = True
            rtable = New CtabRange(IfGrid, e.Row, 1)
            For index As Integer = rtable.fr To rtable.lr
                IfGrid.Cell(index, e.Col).Text = "有人至无人"
            Next
            IsnotCellChange = False
        ElseIf celltxt.Contains("短暂离开") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.Brown
            If IsnotCellChange Then
                Exit Sub
            End If
            IsnotCellChange = True
            rtable = New CtabRange(IfGrid, e.Row, 1)
            For index As Integer = rtable.fr To rtable.lr
                IfGrid.Cell(index, e.Col).Text = "短暂离开"
            Next
            ' Scans upward from the group's own first row to row 1. Any earlier row showing long
            ' leave or the vacant state becomes short leave, so with rows [occupied, long leave,
            ' edited group] the long-leave row turns into short leave.
            For index As Integer = rtable.fr To 1 Step -1
                If (IfGrid.Cell(index, e.Col).Text().Trim.Equals("长期离开") OrElse IfGrid.Cell(index, e.Col).Text().Trim.Equals("有人至无人")) Then
                    IfGrid.Cell(index, e.Col).Text = "短暂离开"
                End If
            Next
            ' Warnings apply only after loading. If the group reaches the last row, the message is
            ' shown and the handler leaves with the group's new text kept, skipping both the
            ' downward rewrite and the timeout check. The flag is cleared first, because leaving
            ' it set would make every later edit only recolour.
            If Isoneload Then
                If rtable.lr = IfGrid.Rows - 1 Then
                    MsgBox("短暂离开不能作为最后一行，请以'有人至无人'作为最后一行！")
                    IsnotCellChange = False
                    Exit Sub
                End If
            End If
            ' Starts at the group's own last row, which already holds short leave and so is
            ' unchanged. Occupied rows below become the vacant state.
            For index As Integer = rtable.lr To IfGrid.Rows - 1
                If IfGrid.Cell(index, e.Col).Text().Trim.Equals("无人至有人") Then
                    IfGrid.Cell(index, e.Col).Text = "有人至无人"
                End If
            Next
            IsnotCellChange = False
        ElseIf celltxt.Contains("长期离开") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.Violet
            If IsnotCellChange Then
                Exit Sub
            End If
            IsnotCellChange = True
            rtable = New CtabRange(IfGrid, e.Row, 1)
            For index As Integer = rtable.fr To rtable.lr
                IfGrid.Cell(index, e.Col).Text = "长期离开"
            Next
            ' Upward, only vacant-state rows become long leave. Short-leave rows above stay as
            ' they are.
            For index As Integer = rtable.fr To 1 Step -1
                If IfGrid.Cell(index, e.Col).Text().Trim.Equals("有人至无人") Then
                    IfGrid.Cell(index, e.Col).Text = "长期离开"
                End If
            Next

            If Isoneload Then
                If rtable.lr = IfGrid.Rows - 1 Then
                    MsgBox("长期离开 不能作为最后一行，请以'有人至无人'作为最后一行！")
                    IsnotCellChange = False
                    Exit Sub
                End If
            End If

            ' Below the group, every short-leave, occupied or long-leave row becomes the vacant
            ' state.
            For index As Integer = rtable.lr + 1 To IfGrid.Rows - 1
                If (IfGrid.Cell(index, e.Col).Text().Trim.Equals("短暂离开") OrElse IfGrid.Cell(index, e.Col).Text().Trim.Equals("无人至有人") OrElse IfGrid.Cell(index, e.Col).Text().Trim.Equals("长期离开")) Then
                    IfGrid.Cell(index, e.Col).Text = "有人至无人"
                End If
            Next
            IsnotCellChange = False
        ElseIf celltxt.Contains("释放") OrElse celltxt.Contains("开门") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.Green
        ElseIf celltxt.Contains("不判断") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.LightGray
        ElseIf celltxt.Contains("触发") OrElse celltxt.Contains("关门") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.OrangeRed
        ElseIf celltxt.Contains("关至开") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.MediumVioletRed
        ElseIf celltxt.Contains("开至关") Then
            IfGrid.Cell(e.Row, e.Col).ForeColor = Color.LightGreen
        End If
        '判断条件组超时时间

        Dim ntable As New CtabRange(IfGrid, e.Row, 18)
        Dim ntimeunit As New CtabRange(IfGrid, e.Row, 19)
        ' The check is skipped while any of the four values is empty.
        If String.IsNullOrEmpty(IfGrid.Cell(e.Row, 16).Text) OrElse String.IsNullOrEmpty(IfGrid.Cell(e.Row, 17).Text) OrElse String.IsNullOrEmpty(ntable.devname) Then
        Else
            If String.IsNullOrEmpty(ntimeunit.devname) Then
            Else
                '设置背景颜色白色
                IfGrid.Cell(e.Row, 16).BackColor = Color.White

                IfGrid.Cell(e.Row, 17).BackColor = Color.White

                IfGrid.Cell(e.Row, 18).BackColor = Color.White

                IfGrid.Cell(e.Row, 19).BackColor = Color.White

                ' Both values are converted to seconds. A delay of 2 分 (120) against a timeout of
                ' 1 分 (60) gives the second message. A delay of 2 秒 against 1 分 passes.
                Dim ntime As Double = GetTableTimeUnit(IfGrid.Cell(e.Row, 16).Text, IfGrid.Cell(e.Row, 17).Text)
                Dim ntimeout As Double = GetTableTimeUnit(ntable.devname, ntimeunit.devname)
                ' A timeout unit that GetTableTimeUnit does not know also yields 0 and so lands
                ' here.
                If ntimeout = 0 Then
                    MsgBox("条件组超时时间不能为0！")
                    ' The red mark goes on whichever cell was edited, which may be any column, not
                    ' only 16 to 19.
                    IfGrid.Cell(e.Row, e.Col).BackColor = Color.OrangeRed
                Else
                    If ntime > ntimeout Then
                        MsgBox("条件延时时间不能大于条件组超时时间！")
                        IfGrid.Cell(e.Row, e.Col).BackColor = Color.OrangeRed
                    Else
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a number and a unit name to seconds: "3","时" gives 10800, "10","分" gives 600 and
    ''' "秒" leaves the number unchanged. An empty number or unit, or an unknown unit, returns 0.
    ''' CInt throws on non-numeric text. The callers store the Integer result in Doubles.
    ''' </summary>
    Public Function GetTableTimeUnit(ntime As String, timeunit As String) As Integer
        If ntime.Equals("") OrElse timeunit.Equals("") Then
            Return 0
        End If
        If timeunit.Equals("时") Then
            Return CInt(ntime) * 60 * 60
        ElseIf timeunit.Equals("分") Then
            Return CInt(ntime) * 60
        ElseIf timeunit.Equals("秒") Then
            Return CInt(ntime)
        End If
        Return 0
    End Function

    Private Sub IfGrid_ComboDropDown(ByVal Sender As Object, ByVal e As FlexCell.Grid.ComboDropDownEventArgs) Handles IfGrid.ComboDropDown
        ' The four state names offered in column 3 are the ones IfGrid_CellChange spreads across
        ' groups.
        If e.Col = 3 Then
            IfGrid.ComboBox(e.Col).Items.Clear()
            IfGrid.ComboBox(e.Col).Items.AddRange(New Object() {"无人至有人",
                                                                  "有人至无人", "短暂离开", "长期离开"})
        ElseIf e.Col = 5 Then
            IfGrid.ComboBox(e.Col).Items.Clear()
            IfGrid.ComboBox(e.Col).Items.AddRange(New Object() {"不判断", "开门", "关门",
                                                                  "关至开", "开至关"})
        ElseIf e.Col = 4 OrElse (e.Col >= 6 AndAlso e.Col < 15) Then
            IfGrid.ComboBox(e.Col).Items.Clear()
            IfGrid.ComboBox(e.Col).Items.AddRange(New Object() {"不判断", "触发", "释放"})
        ElseIf e.Col = 15 OrElse e.Col = 16 OrElse e.Col = 18 Then
            IfGrid.ComboBox(e.Col).Items.Clear()
            For index = 0 To 255
                IfGrid.ComboBox(e.Col).Items.Add(index)
            Next
        ElseIf e.Col = 17 OrElse e.Col = 19 Then
            IfGrid.ComboBox(e.Col).Items.Clear()
            IfGrid.ComboBox(e.Col).Items.AddRange(New Object() {"秒", "分", "时"})
        End If
    End Sub

    ''' <summary>
    ''' Builds the packet for one port row, frames it and copies it to the clipboard as hex. Any
    ''' failure while encoding shows one generic message and copies nothing.
    ''' </summary>
    Private Sub PortTable_ButtonClick(ByVal Sender As Object, ByVal e As FlexCell.Grid.ButtonClickEventArgs) Handles PortTable.ButtonClick
        Dim PortAddr As Integer = -1
        ' The trimmed column 2 text must parse as an integer. -1 is used as the failure marker, so
        ' an address typed as -1 is rejected too.
        If Not Integer.TryParse(PortTable.Cell(e.Row, 2).Text.Trim, PortAddr) Then PortAddr = -1
        If PortAddr = -1 Then
            MsgBox("请输入正确的端口地址！")
            Exit Sub
        End If
        Dim nstr As String = String.Empty
        ' Columns 1 to Cols-2 (1 to 7) are joined with commas, leaving out the button column. In
        ' GetPortInformation1 the field positions are 0 alias, 1 address, 2 column 3, 3 column 4,
        ' 4 enable, 5 time and 6 unit. Those positions hold only while no cell text contains a
        ' comma.
        For index = 1 To PortTable.Cols - 2
            If index = 2 Then
                nstr = $"{nstr}{PortAddr},"
            Else
                nstr = $"{nstr}{PortTable.Cell(e.Row, index).Text.Trim},"
            End If
        Next
        ' Drops the trailing comma left by the loop.
        nstr = nstr.Substring(0, nstr.Length - 1)
        Dim databyte As Byte()
        Try
            ' The row number is passed as LoopAddr and ends up as one byte of the packet.
            databyte = GetPortInformation1(e.Row, nstr)
        Catch ex As Exception
            MsgBox("生成数据失败！")
            Exit Sub
        End Try
        If databyte Is Nothing OrElse databyte.Length = 0 Then
            MsgBox("生成数据失败！")
            Exit Sub
        End If
        Dim nliststr As List(Of Byte()) = New List(Of Byte())
        nliststr.Add(databyte)
        ' One packet gives exactly one frame, so only the first element is turned into text.
        nliststr = FillDataFrames(nliststr)
        Dim rstr = BytesToHexString(nliststr(0))
        Clipboard.SetText(rstr)
    End Sub

    ''' <summary>
    ''' Formats each byte as two lowercase hex digits separated by single spaces, so {&amp;HCC,
    ''' &amp;HC0, &amp;H16} gives "cc c0 16". Nothing or an empty array gives an empty string.
    ''' </summary>
    Public Function BytesToHexString(bytes As Byte()) As String
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Return String.Empty
        End If

        ' The capacity allows three characters per byte: two digits and a separator.
        Dim hexString As New StringBuilder(bytes.Length * 3)
        For i As Integer = 0 To bytes.Length - 1
            If i > 0 Then
                hexString.Append(" ")
            End If
            hexString.AppendFormat("{0:x2}", bytes(i))
        Next

        Return hexString.ToString()
    End Function

    ''' <summary>
    ''' Builds a 12-byte port packet: 9, 2, 1, address (short), column 3 (byte), LoopAddr (byte),
    ''' enable flag, time (short), unit code and column 4 (byte). Take row 2 with address 2, column
    ''' 3 "50", column 4 "30", checked, time 5 and unit 分. It gives 09 02 01 02 00 32 02 01 05 00 02
    ''' 1e on little-endian Windows.
    ''' </summary>
    Public Function GetPortInformation1(LoopAddr As String, nStr As String) As Byte()
        Dim datacode As Byte = 9
        Dim byteList As List(Of Byte) = New List(Of Byte)()
        Dim strArray = nStr.Split(",")
        ' The first byte is 9 here and 8 in GetConditionalInformation1's packet.
        byteList.Add(datacode)
        byteList.Add(2)
        byteList.Add(1)
        ' CByte and CShort throw on non-numeric text or on values out of range (over 255 for
        ' a byte, over 32767 for a short). The caller turns any exception into the failure
        ' message.
        byteList.AddRange(BitConverter.GetBytes(CShort(strArray(1))))
        ' An empty column 3 is encoded as 0 instead of going through CByte.
        If String.IsNullOrEmpty(strArray(2)) Then
            byteList.Add(0)
        Else
            byteList.Add(CByte(strArray(2)))
        End If
        ' LoopAddr arrives as text and is converted to one byte. Row numbers 1 to 5 fit.
        byteList.Add(CByte(LoopAddr))
        ' An empty or "0" enable field gives 0, and any other text, such as "1", gives 1.
        If String.IsNullOrEmpty(strArray(4)) OrElse strArray(4).Equals("0") Then
            byteList.Add(0)
        Else
            byteList.Add(1)
        End If
        ' The detection time is 2 bytes. Empty or "0" writes a short zero, which avoids CShort on
        ' empty text.
        If String.IsNullOrEmpty(strArray(5)) OrElse strArray(5).Equals("0") Then
            byteList.AddRange(BitConverter.GetBytes(CShort(0)))
        Else
            byteList.AddRange(BitConverter.GetBytes(CShort(strArray(5))))
        End If
        ' Empty or unknown unit text becomes 0 through GetTimeUnitCode.
        byteList.Add(GetTimeUnitCode(strArray(6)))
        ' Column 4 comes last in the packet, after the unit code, not beside column 3.
        If String.IsNullOrEmpty(strArray(3)) Then
            byteList.Add(0)
        Else
            byteList.Add(CByte(strArray(3)))
        End If
        Return byteList.ToArray()
    End Function

    ''' <summary>
    ''' Matches the unit text exactly, with no trimming: 秒 gives 1, 分 gives 2 and 时 gives 3, and
    ''' anything else gives 0.
    ''' </summary>
    Public Function GetTimeUnitCode(timeunit As String) As Byte
        Dim unitCode As Byte = 0
        Select Case timeunit
            Case "秒"
                unitCode = 1
            Case "分"
                unitCode = 2
            Case "时"
                unitCode = 3
            Case Else
                unitCode = 0
        End Select
        Return unitCode
    End Function

    '增加数据帧
    Public Function FillDataFrames(data As List(Of Byte())) As List(Of Byte())
        Dim nliststr As List(Of Byte()) = New List(Of Byte())
        Dim frameindex As Short = 1
        ' CShort overflows when there are more than 32767 packets.
        Dim framecount As Short = CShort(data.Count)
        For Each sbytes In data
            Dim DataLists As List(Of Byte) = New List(Of Byte)()
            DataLists.Add(&HCC)
            DataLists.Add(&HC0)
            ' The 10 header bytes plus the packet give the whole frame length. A 12-byte port
            ' packet gives 22, written 16 00, and a 15-byte condition packet gives 25.
            Dim fuclen As Short = CShort(sbytes.Length + 10)
            '添加数据包数据长度(功能码前面所有参数)
            DataLists.AddRange(BitConverter.GetBytes(fuclen))
            '添加crc校验码
            DataLists.AddRange(New Byte(1) {})
            '添加当前帧
            DataLists.AddRange(BitConverter.GetBytes(frameindex))
            '添加总帧
            DataLists.AddRange(BitConverter.GetBytes(framecount))
            '添加数据区
            DataLists.AddRange(sbytes)
            ' The CRC is computed over the whole frame with the two CRC bytes still zero, then
            ' written into offsets 4 and 5. A receiver checking it has to zero those bytes first.
            Dim crcbytes = GetCRC16CheckSum(DataLists.ToArray(), DataLists.Count)
            DataLists(4) = crcbytes(0)
            DataLists(5) = crcbytes(1)
            ' The frame number goes up once per packet, so the second frame carries 02 00.
            frameindex += 1
            nliststr.Add(DataLists.ToArray())
        Next

        Return nliststr
    End Function

    ''' <summary>
    ''' CRC-16 with start value &amp;HFFFF and reflected polynomial &amp;HA001, the CRC-16/MODBUS
    ''' settings. Only the first length bytes of dataBuff are read, so length must not exceed the
    ''' array size. The result is two bytes, with no final XOR.
    ''' </summary>
    Public Function GetCRC16CheckSum(dataBuff As Byte(), length As Integer) As Byte()
        Dim ICRCRegister As UInteger = &HFFFF
        For i As Integer = 0 To length - 1
            ' 确保ICRCRegister只有低16位
            ICRCRegister = ICRCRegister And &HFFFF
            ' 直接对整个无符号整数进行异或运算
            ICRCRegister = ICRCRegister Xor dataBuff(i)
            For j As Integer = 0 To 7
                ' 不需要检查是否为负数，因为UInteger不能为负
                ICRCRegister = CType(IIf((ICRCRegister And &H1) = 0, ICRCRegister >> 1, ICRCRegister >> 1 Xor &HA001), UInteger)
            Next
        Next
        ' 确保ICRCRegister是16位
        ICRCRegister = ICRCRegister And &HFFFF

        ' BitConverter uses machine byte order, so on little-endian Windows the low CRC byte comes
        ' first.
        Dim crcBytes() As Byte = BitConverter.GetBytes(CUShort(ICRCRegister))
        Return crcBytes
    End Function

    ''' <summary>
    ''' Takes the same path as PortTable_ButtonClick, for the clicked condition row: encode, frame,
    ''' convert to hex and copy to the clipboard.
    ''' </summary>
    Private Sub IfGrid_ButtonClick(ByVal Sender As Object, ByVal e As FlexCell.Grid.ButtonClickEventArgs) Handles IfGrid.ButtonClick
        Dim databyte As Byte()
        Try
            databyte = GetConditionalInformation1(e)
        Catch ex As Exception
            MsgBox("生成数据失败！")
            Exit Sub
        End Try
        If databyte Is Nothing OrElse databyte.Length = 0 Then
            MsgBox("生成数据失败！")
            Exit Sub
        End If
        Dim nliststr As List(Of Byte()) = New List(Of Byte())
        nliststr.Add(databyte)
        nliststr = FillDataFrames(nliststr)
        Dim rstr = BytesToHexString(nliststr(0))
        Clipboard.SetText(rstr)
    End Sub
    ''' <summary>
    ''' Builds a 15-byte condition packet: 8, state, group, condition, delay (short), delay unit,
    ''' the port 1 to 5 codes, timeout (short) and timeout unit. Group 1's default row gives 08 01
    ''' 01 01 00 00 01 00 02 00 00 00 01 00 01 on little-endian Windows.
    ''' </summary>
    Public Function GetConditionalInformation1(e As FlexCell.Grid.ButtonClickEventArgs) As Byte()
        Dim datacode As Byte = 8
        Dim byteList As List(Of Byte) = New List(Of Byte)()
        Dim ntable As CtabRange = New CtabRange(IfGrid, e.Row, 1)
        byteList.Add(datacode)
        ' The state text becomes a code through GetNoCarDataKeyVal, so short leave gives 3.
        byteList.Add(CByte(GetNoCarDataKeyVal(IfGrid.Cell(e.Row, 3).Text.Trim)))
        ' The group number is read through CtabRange on column 1, so every row of a merged group
        ' gives the same byte. CByte throws unless it is numeric and between 0 and 255.
        byteList.Add(CByte(ntable.devname))
        byteList.Add(CByte(IfGrid.Cell(e.Row, 2).Text.Trim))
        byteList.AddRange(BitConverter.GetBytes(CShort(IfGrid.Cell(e.Row, 16).Text.Trim)))
        byteList.Add(GetTimeUnitCode(IfGrid.Cell(e.Row, 17).Text.Trim))
        ' Only columns 4 to 8 (ports 1 to 5) are encoded. The hidden port columns 9 to 14 never
        ' reach the packet.
        For index As Integer = 4 To 8
            byteList.Add(CByte(GetNoCarDataKeyVal(IfGrid.Cell(e.Row, index).Text.Trim)))
        Next
        ' The timeout and its unit are read through CtabRange at columns 18 and 19, the merged
        ' group cells, not from the row's own cells.
        ntable = New CtabRange(IfGrid, e.Row, 18)
        byteList.AddRange(BitConverter.GetBytes(CShort(ntable.devname.Trim)))
        ntable = New CtabRange(IfGrid, e.Row, 19)
        byteList.Add(GetTimeUnitCode(ntable.devname.Trim))
        Return byteList.ToArray()
    End Function

    ''' <summary>
    ''' Maps a cell text to its byte code by the first Contains match. The vacant state shares 2
    ''' with 释放 and 开门, occupied shares 1 with 触发 and 关门, short leave shares 3 with 开至关, and long
    ''' leave shares 4 with 关至开. The column each text sits in tells them apart in the packet.
    ''' </summary>
    Public Shared Function GetNoCarDataKeyVal(keystr As String) As Integer
        If keystr.Contains("无人至有人") Then
            Return 1
        ElseIf keystr.Contains("有人至无人") Then
            Return 2
        ElseIf keystr.Contains("释放") OrElse keystr.Contains("开门") Then
            Return 2
        ElseIf keystr.Contains("不判断") Then
            Return 0
        ElseIf keystr.Contains("触发") OrElse keystr.Contains("关门") Then
            Return 1

        ElseIf keystr.Contains("关至开") OrElse keystr.Contains("长期离开") Then
            Return 4
        ElseIf keystr.Contains("开至关") OrElse keystr.Contains("短暂离开") Then
            Return 3
        End If
        ' Text that matches nothing encodes as 0, the same as 不判断.
        Return 0
    End Function

    ''' <summary>
    ''' Deletes the whole group containing the active cell, then closes any gap in the group numbers
    ''' below it.
    ''' </summary>
    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        Dim ntable As CtabRange = New CtabRange(IfGrid, IfGrid.ActiveCell.Row, 1)
        ' Dictionary.Remove returns False without throwing when the key is absent.
        IfGridRowdic.Remove(ntable.devname)
        Dim index As Integer = 0
        Dim nindex As Integer = 1
        ' The loop runs once per row of the group and deletes from ntable.lr upward. Each deletion
        ' removes the current bottom row, so the row numbers still to be deleted do not shift.
        For row As Integer = ntable.fr To ntable.lr
            IfGrid.Row(ntable.lr - index).Delete()
            index += 1
        Next

        ' Each row's group number is compared with the row above it, and a jump of more than 1 is
        ' closed. After deleting group 3 from 1 to 6, group 4 becomes 3, then group 5 (now 2 above
        ' 3) becomes 4, and group 6 becomes 5. Rows inside one group compare equal and are
        ' skipped.
        For index2 As Integer = 2 To IfGrid.Rows - 1
            ntable = New CtabRange(IfGrid, index2, 1)
            Dim ntable1 As CtabRange = New CtabRange(IfGrid, index2 - 1, 1)
            If CInt(ntable.devname) - CInt(ntable1.devname) > 1 Then
                nindex = ntable.devname
                ' The new number is written into the cell at ntable.fr and ntable.fc, the value
                ' that devname later reads for the whole group.
                IfGrid.Cell(ntable.fr, ntable.fc).Text = CInt(ntable1.devname) + 1
                ' The group's IfGridRowdic entry moves from its old number to its new one.
                IfGridRowdic.Add(CInt(ntable1.devname) + 1, IfGridRowdic(nindex))
                IfGridRowdic.Remove(nindex)
            Else
            End If
        Next

    End Sub

    ''' <summary>
    ''' Deletes the active condition row and renumbers the rows after it in its group. Condition 1
    ''' is never deleted here, so a group keeps at least its first row.
    ''' </summary>
    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Dim celltxt As String = IfGrid.Cell(IfGrid.ActiveCell.Row, 2).Text
        If celltxt.Equals("1") Then
            Exit Sub
        End If
        Dim stindex = IfGrid.ActiveCell.Row
        ' Integer.Parse throws if column 2 is not plain integer text.
        Dim index3 As Integer = Integer.Parse(IfGrid.Cell(stindex, 2).Text)
        Dim ntable As CtabRange = New CtabRange(IfGrid, IfGrid.ActiveCell.Row, 1)
        Dim valuesList = IfGridRowdic(ntable.devname)
        ' Removes the matching string by its position, which relies on list index = condition
        ' number - 1.
        valuesList.RemoveAt(index3 - 1)
        IfGrid.Row(IfGrid.ActiveCell.Row).Delete()
        ' Renumbering starts at the deleted row's position, where the next condition has moved up.
        ' With conditions 1 to 4 and 2 deleted, the list count is 3, so the rows there get 2 and
        ' 3.
        For index4 As Integer = index3 To valuesList.Count
            IfGrid.Cell(stindex, 2).Text = index4
            stindex += 1
        Next
    End Sub

    ''' <summary>
    ''' Appends a one-row group after the last row, numbered one above the last row's group, so the
    ''' defaults ending at 6 give 7. The new row is in the vacant state with every port at 不判断 and a
    ''' 10-minute timeout.
    ''' </summary>
    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Dim ntable As CtabRange = New CtabRange(IfGrid, IfGrid.Rows - 1, 1)
        Dim groupNumber As Integer = CInt(ntable.devname) + 1
        Dim valuesList As List(Of String) = New List(Of String)()
        '添加显示行
        IfGrid.AddItem("", True)
        '添加条件组  
        IfGrid.Cell(IfGrid.Rows - 1, 1).Text = $"{groupNumber}"
        IfGrid.Cell(IfGrid.Rows - 1, 1).Tag = $"{groupNumber}"
        '条件组序号1
        IfGrid.Cell(IfGrid.Rows - 1, 2).Text = 1
        IfGrid.Cell(IfGrid.Rows - 1, 3).Text = "有人至无人"
        IfGrid.Cell(IfGrid.Rows - 1, 4).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 5).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 6).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 7).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 8).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 9).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 10).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 11).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 12).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 13).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 14).Text = "不判断"
        IfGrid.Cell(IfGrid.Rows - 1, 15).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 16).Text = "0"
        IfGrid.Cell(IfGrid.Rows - 1, 17).Text = "秒"
        IfGrid.Cell(IfGrid.Rows - 1, 18).Text = "10"
        IfGrid.Cell(IfGrid.Rows - 1, 19).Text = "分"
        valuesList.Add($"{groupNumber},1,1,不判断,不判断,不判断,不判断,不判断,不判断,不判断,不判断,不判断,不判断,不判断,0,秒")
        ' Dictionary.Add throws ArgumentException if that group number is already a key. The
        ' integer key is converted to its string form.
        IfGridRowdic.Add(groupNumber, valuesList)
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        AddIfGridRow()
    End Sub
    ''' <summary>
    ''' Inserts a copy of the active row above it in the same group and merges the group columns
    ''' over the two rows. The copy takes its place in the group's IfGridRowdic list, and conditions are
    ''' renumbered from the copied row's number up to the list count. Example: in a group with
    ''' conditions 1 and 2, copying 2 gives rows numbered 2 and 3. The active row's group must
    ''' already have an IfGridRowdic entry, or the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Sub AddIfGridRow()
        Dim stindex As Integer = IfGrid.ActiveCell.Row
        ' InsertRow pushes the active row down to stindex+1. The copy is then read from there into
        ' the new row at stindex.
        IfGrid.InsertRow(stindex, 1)
        Dim valuesList As List(Of String)
        Dim nstr As String = String.Empty
        Dim stindex1 As Integer
        Dim groupKey As String
        ' The new row is not merged into its group yet, so the copied state must not spread as if
        ' the row were a group of its own.
        IsnotCellChange = True
        ' Copies every column, including the hidden column 0, and builds the list string from the
        ' same texts.
        For index As Integer = 0 To IfGrid.Cols - 1
            groupKey = New CtabRange(IfGrid, stindex + 1, 1).devname
            valuesList = IfGridRowdic(groupKey)
            IfGrid.Cell(stindex, index).Text = IfGrid.Cell(stindex + 1, index).Text
            If index = 1 Then
                IfGrid.Cell(stindex, index).Tag = New CtabRange(IfGrid, stindex + 1, 1).devname
            ElseIf index = 2 Then
                ' Keeps the original row's condition number, which is both the copy's number and
                ' its position in the list.
                stindex1 = Integer.Parse(IfGrid.Cell(stindex + 1, 2).Text)
            End If
            nstr = $"{nstr},{IfGrid.Cell(stindex + 1, index).Text}"
        Next
        IsnotCellChange = False
        IfGrid.Column(1).Locked = False
        ' Merges the group number cell over the copy and the original row only.
        IfGrid.Range(stindex, 1, stindex + 1, 1).Merge()

        If IfGrid.Cols > 19 Then
            IfGrid.Range(stindex, 18, stindex + 1, 18).Merge()
            IfGrid.Range(stindex, 19, stindex + 1, 19).Merge()
        End If

        IfGrid.Column(1).Locked = True
        nstr = nstr.Remove(0, 1)
        ' The copy's string goes in at the original's old index, ahead of the original's own
        ' entry.
        valuesList.Insert(stindex1 - 1, nstr)
        For index As Integer = stindex1 To valuesList.Count
            IfGrid.Cell(stindex, 2).Text = index
            stindex += 1
        Next
    End Sub
End Class
