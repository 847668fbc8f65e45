Imports System.IO

Public Class SystemTests
    ''' <summary>
    ''' Lists the main table's card numbers in current row order, so each assertion checks both
    ''' which rows show and how they are sorted.
    ''' </summary>
    Private Shared Function Cards() As String
        Return String.Join(",", Enumerable.Range(0, MainTable.Rows.Count).Select(Function(i) MainTable.Rows(i)("会员卡号")))
    End Function

    ''' <summary>
    ''' Each balance equals its card number, so sorting or filtering by balance can be read straight
    ''' off the card list.
    ''' </summary>
    Private Shared Sub Members()
        Start()
        For Each card In {"31", "12", "23"}
            MemberTests.AddMember(card)("余额") = CDbl(card)
        Next
    End Sub

    Private Shared Sub Pick(column As String)
        Program.MainWindow.Grid.CurrentCell = Program.MainWindow.Grid.Rows(1).Cells(column)
    End Sub

    <Fact>
    Public Sub SortAndFilterTheMainGridByItsCurrentColumn()
        Run(Sub()
                Members()
                Ribbon("降序")
                Assert.Equal("23,12,31", Cards())
                Pick("余额")
                ' 撤销排序 returns to insertion order 31,12,23 instead of keeping the last sort.
                For Each s In {"升序 12,23,31", "降序 31,23,12", "撤销排序 31,12,23"}
                    Ribbon(s.Split(" "c)(0))
                    Assert.Equal(s.Split(" "c)(1), Cards())
                Next
                ' Each filter works on the picked balance column with the answered text: an empty
                ' answer to 等于 keeps only 12, and containing 3 keeps 31 and 23. 切换筛选 after each
                ' one turns filtering off and shows all three again.
                For Each s In {"等于  12", "包含 3 31,23", "开头 2 23", "结尾 1 31"}
                    Dim p = s.Split(" "c)
                    Says(Sub() Ribbon(p(0)), p(1))
                    Assert.Equal(p(2), Cards())
                    Ribbon("切换筛选")
                    Assert.Equal("31,12,23", Cards())
                Next
                ' A further toggle reapplies the last filter, the ends-with-1 one.
                Ribbon("切换筛选")
                Assert.Equal("31", Cards())
                MainTable.ApplyFilter = False
                Ribbon("小计模式")
                ' The range prompt takes a low and a high bound. 12 to 25 keeps 12 and 23, whose
                ' balances subtotal to 35.
                Says(Sub() Ribbon("区间"), "12", "25")
                Assert.Equal("12,23", Cards())
                Assert.Contains("余额=35", Program.MainWindow.Subtotals.Text)
                Ribbon("小计模式")
                Assert.False(Program.MainWindow.Subtotals.Visible)
                Ribbon("充值记录")
                Ribbon("降序")
                ' On 充值记录 the 等于 filter yields an Is Null condition on 客户ID rather than an
                ' equality with a value.
                Ribbon("等于")
                Assert.Equal("[客户ID] Is Null", MainTable.Filter)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveInitializeAndExit()
        Run(Sub()
                Members()
                Ribbon("保存")
                MemberTests.AddMember("44")
                ' 初始化 returns to the saved data, dropping card 44 that was added after 保存.
                Ribbon("初始化")
                Assert.Equal("31,12,23", Cards())
                MemberTests.AddMember("44")
                GoodsTests.AddGoods("2001", 5)
                Ribbon("销售前台")
                Type("销售前台", "TextBox13", "2001")
                ' Exiting still persists the later member and the sale: after reopening, card 44
                ' is listed and the goods' 库存数量 reads 4.
                Ribbon("退出")
                Assert.False(Program.MainWindow.Visible)
                Start(reopen:=True)
                Assert.Equal("31,12,23,44", Cards())
                Assert.Equal(4.0, DataTables("商品资料").Find("")("库存数量"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SwitchUserAndUsers()
        Run(Sub()
                Start()
                GoodsTests.AddGoods("2001", 5)
                ' The name switched to becomes the cashier on later sales. Both names join the OS
                ' user in the Users config value, separated by |.
                Says(Sub() Ribbon("切换用户"), "小王")
                Says(Sub() Ribbon("用户管理"), "小李")
                Assert.Equal(Environment.UserName & "|小王|小李", ProjectConfig.GetConfigValue("Users"))
                Ribbon("销售前台")
                Type("销售前台", "TextBox13", "2001")
                Assert.Equal("小王", DataTables("客户消费").Find("")("收银员"))
            End Sub)
    End Sub

    <Fact>
    Public Sub BackupCopiesHyMdbToTheChosenFile()
        Run(Sub()
                Start()
                Dim target = Path.Combine(Folder, "backup.mdb")
                ' Cancelling the save dialog shows no message and writes no file.
                Assert.Null(Says(Sub() Ribbon("数据备份"), New String() {Nothing}))
                Assert.False(File.Exists(target))
                Assert.Equal("备份数据保存成功!" & target, Says(Sub() Ribbon("数据备份"), target))
                Assert.Equal(File.ReadAllText(Path.Combine(Folder, "HY.mdb")), File.ReadAllText(target))
            End Sub)
    End Sub

    <Fact>
    Public Sub RegistrationCodeIsKeptForThisMachineAndTheSiteOpens()
        Run(Sub()
                Start()
                Ribbon("系统注册")
                Assert.Equal(ComputerId, Ctl("系统注册", "TextBox1").Value)
                Type("系统注册", "TextBox2", "ABC-123")
                Click("系统注册", "注册")
                Start(reopen:=True)
                Ribbon("系统注册")
                Assert.Equal("ABC-123", Ctl("系统注册", "TextBox2").Value)
                Dim opener = Path.Combine(Folder, "xdg-open")
                ' A shell script named xdg-open, put first on PATH, writes its first argument to a
                ' log file, so the URL opened by the 官网 button can be read back.
                File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & opener & ".log""" & vbLf)
                Diagnostics.Process.Start("chmod", "+x " & opener).WaitForExit()
                Environment.SetEnvironmentVariable("PATH", Folder & ":" & Environment.GetEnvironmentVariable("PATH"))
                Click("系统注册", "官网")
                Dim waited = 0
                ' The script may finish after the click returns, so the log is polled up to 100
                ' times at 100 ms, about ten seconds in all.
                While Not File.Exists(opener & ".log") AndAlso waited < 100
                    Threading.Thread.Sleep(100)
                    waited += 1
                End While
                Assert.Equal("http://www.vendor.example/", File.ReadAllText(opener & ".log").Trim())
            End Sub)
    End Sub
End Class
