''' <summary>
''' Checks two statistics screens built from consumption records. One is the daily sales summary,
''' grouped by salesperson, year and month with share and period-over-period ratios. The other is
''' the profit report, which merges item lines and bills by day. Each test opens a fresh project
''' copy inside Run and reads its results from the data tables the screens fill.
''' </summary>
Public Class StatsTests
    ''' <summary>
    ''' Adds one consumption line with the given salesperson, date, list total, member-price total
    ''' and discounted total.
    ''' </summary>
    Private Shared Sub Line(seller As String, day As Date, price As Double, member As Double, pay As Double)
        Fill(Tables("客户消费").AddNew(), "导购员", seller, "消费日期", day, "价格合计", price, "会员价合计", member, "打折后合计", pay)
    End Sub

    <Fact>
    Public Sub DailySalesBySalespersonAndMonth()
        Run(Sub()
                Start()
                Line("甲", #11/10/2025#, 100, 90, 80)
                Line("甲", #10/5/2026#, 50, 40, 40)
                Line("甲", #11/3/2026#, 150, 100, 120)
                Line("乙", #11/20/2026#, 60, 60, 60)
                Line("乙", #11/21/2026#, 40, 40, 40)
                Ribbon("日常销售统计")
                Assert.Same(Tables("日常销售统计"), MainTable)
                With Program.MainWindow.Grid
                    .CurrentCell = .Rows(0).Cells("导购员")
                    ' BeginEdit returning True shows that the summary's first-row salesperson cell
                    ' accepts editing.
                    Assert.True(.BeginEdit(False))
                End With
                Dim got = DataTables("日常销售统计").DataRows.Select(Function(r) String.Join(" ", {"导购员", "年", "月", "价格合计", "会员价合计_占比", "价格合计_同比", "打折后合计_环比"}.Select(Function(c) Convert.ToString(r(c))))).ToArray()
                ' The share divides a group's member total by that seller's whole: 甲 has
                ' 90+40+100=230, so 90/230≈0.391. Year-on-year compares the same month a year
                ' back: (150−100)/100=0.5. Month-on-month compares the previous month:
                ' (120−40)/40=2. Groups with no earlier period leave both blank.
                Assert.Equal({"乙 2026 11 100 1  ", "甲 2025 11 100 0.391304347826087  ", "甲 2026 10 50 0.173913043478261  ", "甲 2026 11 150 0.434782608695652 0.5 2"}, got)
            End Sub)
    End Sub

    <Fact>
    Public Sub ProfitByDayCombinesLinesAndBills()
        Run(Sub()
                Start()
                GoodsTests.AddGoods("2001", 50)
                Dim bill = Fill(Tables("客户消费单").AddNew(), "消费日期", #12/1/2026 10:00#, "卡扣金额", 30, "实收现金", 10)
                For Each p In {New With {.Day = #12/1/2026 11:00#, .Count = 2}, New With {.Day = #12/2/2026#, .Count = 1}}
                    Fill(Tables("客户消费").AddNew(), "消费单号", bill("消费单号"), "商品货号", "2001", "消费日期", p.Day, "数量", p.Count)
                Next
                Fill(Tables("客户消费单").AddNew(), "消费日期", #12/3/2026#, "卡扣金额", 0, "实收现金", 20)
                Ribbon("利润统计")
                Click("窗口1", "统计")
                Dim got = DataTables("窗口1_Table1").DataRows.Select(Function(r) String.Join(" ", {"成本额", "销售_卡扣", "销售_现金", "销售_销售额", "利润"}.Select(Function(c) Convert.ToString(r(c))))).ToArray()
                ' The bill and the lines on 1 Dec merge by day despite different hours: cost 10
                ' for two units, sales 30+10=40, profit 40−10=30. 2 Dec has only a line, so it
                ' shows cost 5 alone. 3 Dec has only a bill, so it shows no cost and no profit.
                Assert.Equal({"10 30 10 40 30", "5    ", " 0 20 20 "}, got)
                Assert.Equal(7, CType(Ctl("窗口1", "Table1").BaseControl, DataGridView).Columns.Cast(Of DataGridViewColumn)().Count(Function(c) c.Visible))
            End Sub)
    End Sub
End Class
