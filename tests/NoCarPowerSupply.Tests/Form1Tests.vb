<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests
    <Fact>
    Public Sub StartShowsPortsAndDefaultGroups()
        Using form = ShowForm()
            Assert.Equal("NoCarPowerSupply_" & GetType(Form1).Assembly.GetName().Version.ToString(), form.Text)
            Dim ports = Grid(form, "PortTable")
            Dim names = {"有卡取电", "无卡取电 CH 1", "无卡取电 CH 2", "无卡取电 CH 3", "无卡取电 CH 4"}
            Dim aliases = {"有卡取电", "开门磁", "门口红外", "卫红外", "浴红外"}
            Assert.Equal(6, ports.Rows)
            For r As Integer = 1 To 5
                Assert.Equal(names(r - 1), ports.Cell(r, 0).Text)
                Assert.Equal(aliases(r - 1), ports.Cell(r, 1).Text)
            Next
            Dim conditions = Grid(form, "IfGrid")
            Assert.Equal(16, conditions.Rows)
            Dim group3 As New CtabRange(conditions, 7, 1)
            Assert.Equal({"3", "3", "11"}, {group3.devname, CStr(group3.fr), CStr(group3.lr)})
            Assert.Equal(11, New CtabRange(conditions, 7, 19).lr)
            Assert.Equal({"1", "2", "3", "4", "5", "6"}, Enumerable.Range(1, 15).Select(Function(r) New CtabRange(conditions, r, 1).devname).Distinct())
            Assert.Equal("开门磁", conditions.Cell(0, 5).Text)
            Assert.False(conditions.Column(12).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PortDataButtonCopiesTheRowFrame()
        Using form = ShowForm()
            Click(Grid(form, "PortTable"), 2, 8)
            Assert.Equal("cc c0 16 00 5e d9 01 00 01 00 09 02 01 02 00 00 02 00 00 00 01 00", Clipboard.GetText())
        End Using
    End Sub
End Class
