Imports System.IO

Public Class StartTests
    <Fact>
    Public Sub AnotherSourceKeepsItsConnectionString()
        Run(Sub()
                Start()
                Dim xml = XElement.Load(Path.Combine(Folder, "Project.xml"))
                ' The added source's connection string names only a file, and after the reopen
                ' that file must exist in the project folder.
                xml.AddFirst(New XElement("DataSource", New XAttribute("Name", "其他"), New XAttribute("ConnectionString", "Data Source=other.xml")))
                xml.Save(Path.Combine(Folder, "Project.xml"))
                Start(reopen:=True)
                Assert.True(File.Exists(Path.Combine(Folder, "other.xml")))
            End Sub)
    End Sub

    <Fact>
    Public Sub OnlyBillsOfTheLastTenDaysLoadAndTheOthersStayStored()
        Run(Sub()
                Start()
                ' Bills are stored 11 days and 1 day back; after the reopen only the recent one
                ' may be loaded.
                For Each days In {11, 1}
                    Tables("客户消费单").AddNew()("消费日期") = Date.Today.AddDays(-days)
                Next
                DataTables("客户消费单").Save()
                Start(reopen:=True)
                Assert.Equal(1, Tables("客户消费单").Rows.Count)
                Assert.Equal(Date.Today.AddDays(-1), Tables("客户消费单").Rows(0)("消费日期"))
                Tables("客户消费单").AddNew()("消费日期") = Date.Today
                DataTables("客户消费单").Save()
                Dim stored = XElement.Load(Path.Combine(Folder, "Project.dat")).Elements("客户消费单").Count()
                ' Saving with the older bill not loaded must keep it in storage, so three bills
                ' are stored.
                Assert.Equal(3, stored)
                ' The new bill is numbered 3, after the two stored bills, including the one not
                ' loaded.
                Assert.Equal(3, Tables("客户消费单").Current("消费单号"))
            End Sub)
    End Sub

    ''' <summary>
    ''' These are set by the timer handler inside the program's loop and read after Program.Main
    ''' returns.
    ''' </summary>
    Private Shared shown As Boolean, failure As String, said As String

    ''' <summary>In the program's loop: a quantity with no goods code fails the handler's filter.</summary>
    Private Shared Sub InTheLoop(timer As Object, e As EventArgs)
        timer.Stop()
        shown = Program.MainWindow.Visible AndAlso Program.MainWindow.Grid.Table Is Tables("会员信息")
        Ribbon("商品资料")
        Click("商品资料", "入库")
        said = Says(Sub()
                        Try
                            Type("入库信息", "NumericComboBox1", "8")
                        Catch ex As Exception
                            failure = ex.Message
                            Application.OnThreadException(ex)
                        End Try
                    End Sub)
        shown = shown AndAlso Program.MainWindow.Visible
        Program.MainWindow.Close()
    End Sub

    <Fact>
    Public Sub TheProgramShowsTheMainWindowAndHandlerErrorsAndEndsWhenItIsClosed()
        Run(Sub()
                Start()
                ' The timer only ticks once Program.Main is running its message loop, about 200 ms
                ' after the window starts.
                Dim timer As New Timer() With {.Interval = 200}
                AddHandler timer.Tick, AddressOf InTheLoop
                timer.Start()
                Program.Main({Folder})
                Assert.True(shown)
                Assert.Equal(failure, said)
            End Sub)
    End Sub
End Class
