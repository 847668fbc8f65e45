Imports System.IO

Public Class SalesTests
    ''' <summary>
    ''' Reads the value of a control on the sales desk form.
    ''' </summary>
    Private Shared Function Desk(name As String) As Object
        Return Ctl("销售前台", name).Value
    End Function

    ''' <summary>
    ''' Seeds member K1001 (discount 0.9, balance 100, password 111) and goods 2001 (retail 10,
    ''' member price 8, stock 50), then opens the desk. The optional card is typed before the goods
    ''' code, so the first line is priced for that member.
    ''' </summary>
    Private Shared Sub OpenDesk(Optional card As String = Nothing)
        Start()
        MemberTests.AddMember("K1001")
        GoodsTests.AddGoods("2001", 50)
        Ribbon("销售前台")
        If card IsNot Nothing Then Type("销售前台", "TextBox1", card)
        Type("销售前台", "TextBox13", "2001")
    End Sub

    <Fact>
    Public Sub DeskStartsABillFindsTheMemberAndAddsLinesByCodeAndPicker()
        Run(Sub()
                OpenDesk()
                Dim bill = Tables("客户消费单").Current("消费单号")
                ' The desk shows the current bill's number as text.
                Assert.Equal(CStr(bill), Desk("TextBox15"))
                Dim line = Tables("销售前台_Table1").Rows(0)
                ' With no card on the desk, the line gets a member unit price of 0.
                Assert.Equal({10.0, 0.0}, {line("零售单价"), line("会员单价")})
                Click("销售前台", "取消单据")
                Assert.Equal("会员卡号错误请核对后重新输入!", Says(Sub() Type("销售前台", "TextBox1", "9999")))
                ' A member can be found by phone; the desk then shows the card number, the name
                ' and the discount 0.9 as text.
                Type("销售前台", "TextBox1", "139K1001")
                Assert.Equal({"K1001", "会员K1001", "0.9"}, {Desk("TextBox14"), Desk("TextBox2"), Desk("TextBox3")})
                Assert.Equal("商品货号错误请核对后重新输入!", Says(Sub() Type("销售前台", "TextBox13", "9999")))
                Type("销售前台", "TextBox13", "2001")
                line = Tables("销售前台_Table1").Rows(0)
                ' With the member known, a new line carries the member price 8, the card and the
                ' current bill number.
                Assert.Equal({10.0, 8.0, "K1001", bill}, {line("零售单价"), line("会员单价"), line("会员卡号"), line("消费单号")})
                Click("销售前台", "添加商品")
                ' Double-clicking the first row of the picker adds a line and closes the picker.
                OnCell("添加商品", "Table1", "OnCellDoubleClick", 0)
                Assert.False(Forms("添加商品").Opened)
                Assert.Equal(2, Tables("销售前台_Table1").Rows.Count)
                line = Tables("销售前台_Table1").Rows(1)
                ' A line's member total is retail × quantity × discount: 10 × 1 × 0.9 = 9. The
                ' discounted total here stays at the retail 10.
                Assert.Equal({9.0, 10.0, "K1001"}, {line("会员价合计"), line("打折后合计"), line("会员卡号")})
                ' Changing the stored card number means the card on the desk no longer matches any
                ' member, so the picker must refuse to add a line.
                DataTables("会员信息").Find("")("会员卡号") = "K1002"
                Click("销售前台", "添加商品")
                Assert.Equal("会员卡号错误请核对后重新输入!", Says(Sub() OnCell("添加商品", "Table1", "OnCellDoubleClick", 0)))
                Assert.Equal(2, Tables("销售前台_Table1").Rows.Count)
            End Sub)
    End Sub

    <Theory>
    <InlineData(Nothing, 30.0, 30.0, 30.0)>
    <InlineData("K1001", 30.0, 27.0, 27.0)>
    Public Sub LineTotalsFollowTheQuantityEditedInTheGrid(card As String, price As Double, member As Double, pay As Double)
        Run(Sub()
                OpenDesk(card)
                Dim grid As DataGridView = Ctl("销售前台", "Table1").BaseControl
                grid.Focus()
                grid.CurrentCell = grid.Rows(0).Cells("数量")
                grid.BeginEdit(True)
                grid.EditingControl.Text = "3"
                grid.EndEdit()
                Dim line = Tables("销售前台_Table1").Current
                Assert.Equal({price, member, 30.0}, {line("价格合计"), line("会员价合计"), line("打折后合计")})
                Assert.Equal({CStr(price), "30", CStr(member), CStr(pay)}, {Desk("TextBox9"), Desk("TextBox10"), Desk("TextBox16"), Desk("TextBox12")})
            End Sub)
    End Sub

    <Fact>
    Public Sub CheckoutAsAMember()
        Run(Sub()
                OpenDesk("K1001")
                Ribbon("保存")
                ' Two items give a member total of 2 × 10 × 0.9 = 18, which the balance checks
                ' below are set against.
                Tables("销售前台_Table1").Current("数量") = 2
                Dim member = DataTables("会员信息").Find("")
                ' A card that expired yesterday is refused; one valid until today is accepted.
                member("有效期") = Date.Today.AddDays(-1)
                Assert.Equal("会员卡有效期已过期!", Says(Sub() Click("销售前台", "结账")))
                member("有效期") = Date.Today
                member("余额") = 5
                ' A balance of 5 is below the 18 due, so checkout stops.
                Assert.Equal("会员余额不足,请充值或补添现金!", Says(Sub() Click("销售前台", "结账")))
                member("余额") = 100
                Dim bill = Tables("客户消费单").Current("消费单号")
                Click("销售前台", "结账")
                ' The checkout window shows the balance after payment, 100 − 18 = 82, and the 18
                ' taken from the card.
                Assert.Equal({"82", "18"}, {Ctl("结账窗口", "TextBox6").Value, Ctl("结账窗口", "TextBox7").Value})
                Type("结账窗口", "TextBox8", "000")
                Assert.Equal("密码错误请核对后重新输入!", Says(Sub() Click("结账窗口", "确认")))
                Type("结账窗口", "TextBox8", "111")
                Click("结账窗口", "确认")
                ' A confirmed checkout clears the card from the desk and starts a new bill number.
                Assert.Null(Desk("TextBox14"))
                Assert.NotEqual(CStr(bill), Desk("TextBox15"))
                Start(reopen:=True)
                ' The bill number is numeric, so it goes into the filter without quotes.
                Dim paid = DataTables("客户消费单").Find("消费单号 = " & bill)
                Assert.Equal({True, User.Name, "K1001", 18.0}, {paid("是否结账"), paid("收银员"), paid("会员卡号"), paid("卡扣金额")})
                ' The stock falls by the 2 items sold, from 50 to 48.
                Assert.Equal({82.0, 48.0}, {DataTables("会员信息").Find("")("余额"), DataTables("商品资料").Find("")("库存数量")})
                ' Sorting by _Identify descending picks the wage row added last; the commission is
                ' compared to 6 decimal places.
                Assert.Equal(1.7, DataTables("员工工资").Find("", "_Identify Desc")("提成"), 6)
            End Sub)
    End Sub

    <Fact>
    Public Sub CheckoutWithoutCardPrintsTheReceipt()
        Run(Sub()
                OpenDesk()
                Type("销售前台", "TextBox13", "2001")
                ' A second scan of 2001 makes two lines, and without a card 2 × 10 = 20 is
                ' payable.
                Assert.Equal("20", Desk("TextBox12"))
                Click("销售前台", "结账")
                Dim printed As New StringWriter()
                Dim out = Console.Out
                ' Console output is captured only while confirming, and Finally restores it even
                ' if the click throws, so other tests still write to the real console.
                Console.SetOut(printed)
                Try
                    Click("结账窗口", "确认")
                Finally
                    Console.SetOut(out)
                End Try
                Assert.Contains("品2001" & vbTab & "1" & vbTab & "10", printed.ToString())
                ' Each of the two lines prints the goods name once, so splitting on it gives three
                ' parts.
                Assert.Equal(2, printed.ToString().Split({"品2001"}, StringSplitOptions.None).Length - 1)
                ' Checkout also writes the report file under the Reports folder of the project.
                Assert.True(File.Exists(Path.Combine(Folder, "Reports", "消费清单.xls")))
                Assert.Equal(2, DataTables("员工工资").DataRows.Sum(Function(r) CDbl(r("提成"))), 6)
                Assert.Equal(20.0, DataTables("客户消费单").Find("是否结账 = True")("打折后合计"))
                ' After a checkout the desk grid starts empty.
                Assert.Equal(0, Tables("销售前台_Table1").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelBillDeleteTickedLinesAndQueryBills()
        Run(Sub()
                OpenDesk()
                ' Two more scans make three lines. The click on the check cell of the third line
                ' ticks it, so 删除勾选 leaves two.
                Type("销售前台", "TextBox13", "2001", "TextBox13", "2001")
                OnCell("销售前台", "Table1", "OnCellContentClick", 2)
                Click("销售前台", "删除勾选")
                Assert.Equal(2, Tables("销售前台_Table1").Rows.Count)
                Click("销售前台", "取消单据")
                Assert.Equal(0, Tables("销售前台_Table1").Rows.Count)
                ' A bill from five days ago for card 1001 gives each query below a row to find.
                Fill(Tables("客户消费单").AddNew(), "会员卡号", "1001", "消费日期", Date.Today.AddDays(-5))
                ' Each entry is a search field, its text and an optional date. A trailing space
                ' makes p(2) empty, so no date is used. The last entry has two spaces, so the text
                ' is empty and p(2) is the date. If the date's text in the current culture has a
                ' time after a space, Split drops that time, and CDate reads the date back from
                ' p(2).
                For Each s In {"会员卡号 1001 ", "消费单号 1 ", "会员卡号  " & Date.Today.AddDays(-6)}
                    Dim p = s.Split(" "c)
                    Type("销售前台", "ComboBox1", p(0), "TextBox17", p(1))
                    ' CObj makes If return Object. Without it the result would be typed Date, and
                    ' Nothing would become the default date instead of clearing the picker.
                    Ctl("销售前台", "DateTimePicker1").Value = If(p(2) = "", Nothing, CObj(CDate(p(2))))
                    Click("销售前台", "查询")
                    Assert.Equal(1, Tables("销售前台_Table2").Rows.Count)
                Next
            End Sub)
    End Sub
End Class
