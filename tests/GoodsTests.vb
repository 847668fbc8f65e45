''' <summary>
''' Drives the goods, stock-alert, stock in/out, service, staff and supplier screens the way a user
''' would: through ribbon buttons, clicks and typed text. Each test then checks the rows in the
''' tables and the messages that were shown. Every test runs its steps inside Run and calls Start
''' before it touches a table. AddGoods seeds goods rows with fixed prices (cost 5, retail 10,
''' member 8), a fixed commission of 0.1 and a given stock, and the expected amounts below are
''' traced from those numbers.
''' </summary>
Public Class GoodsTests
    ''' <summary>
    ''' Seeds one goods row named "品" plus the code, with brand "牌" and type 饮料 unless another type
    ''' is passed. Sales tests also call it, and their line totals and commissions depend on these
    ''' prices.
    ''' </summary>
    Friend Shared Sub AddGoods(code As String, stock As Double, Optional type As String = "饮料")
        Fill(Tables("商品资料").AddNew(), "商品货号", code, "商品名称", "品" & code, "商品类型", type, "商品品牌", "牌", "成本价格", 5, "零售价格", 10, "会员价格", 8, "库存数量", stock, "提成比率", 0.1)
    End Sub

    <Fact>
    Public Sub AddEditSaveCancelDeleteAndSearchGoods()
        Run(Sub()
                Start()
                ' The stored type 零食, together with the 饮料 later picked in the form, gives the two
                ' entries expected in the ComboBox1 list.
                AddGoods("1001", 50, "零食")
                Ribbon("商品资料")
                Click("商品资料", "新增")
                ' Each entry is a required field, the control that holds it and a value. A save is
                ' tried before each field is typed and must report that field as empty, so the
                ' checks run in this order: 货号, 类型, 品牌, 名称. Once the loop ends all four fields are
                ' filled, and the save after it succeeds.
                For Each s In {"商品货号 TextBox1 1002", "商品类型 ComboBox1 饮料", "商品品牌 ComboBox2 牌", "商品名称 TextBox2 可乐"}
                    Dim p = s.Split(" "c)
                    Assert.Equal(p(0) & "不能为空!", Says(Sub() Click("添加商品资料", "保存")))
                    Type("添加商品资料", p(1), p(2))
                Next
                ' ComboList is read after the control is selected; at that point the test expects
                ' the types already stored plus the one typed.
                Ctl("添加商品资料", "ComboBox1").Select()
                Assert.Equal("零食|饮料", CType(Ctl("添加商品资料", "ComboBox1"), WinForm.ComboBox).ComboList)
                Click("添加商品资料", "保存")
                ' The save leaves the new row locked, yet 修改 still lets its name change; the next
                ' Find reads the stored row rather than the grid.
                Assert.True(Tables("商品资料").Current.Locked)
                Click("商品资料", "修改")
                Type("添加商品资料", "TextBox2", "雪碧")
                Click("添加商品资料", "保存")
                Assert.Equal("雪碧", DataTables("商品资料").Find("商品货号 = '1002'")("商品名称"))
                Click("商品资料", "新增")
                Click("添加商品资料", "取消")
                ' 取消 must drop the row that 新增 added, so only 1001 and 1002 remain.
                Assert.Equal(2, Tables("商品资料").Rows.Count)
                ' Each entry is a search field and its text. "主条码 " splits into the field and an
                ' empty string, so that search has no text and must show both rows; the EndsWith
                ' test picks 2 for that entry and 1 for the others.
                For Each s In {"商品货号 1002", "商品名称 雪碧", "商品类型 饮料", "主条码 "}
                    Type("商品资料", "ComboBox1", s.Split(" "c)(0), "TextBox1", s.Split(" "c)(1))
                    Click("商品资料", "查询")
                    Assert.Equal(If(s.EndsWith(" "), 2, 1), Tables("商品资料").Rows.Count)
                Next
                ' 库存提醒 works on 商品资料 as its main table, so its 删除 removes the current goods row.
                ' After the last, empty search both rows are shown, so one is left.
                Ribbon("库存提醒")
                Click("库存提醒", "删除")
                Assert.Equal(1, Tables("商品资料").Rows.Count)
            End Sub)
    End Sub

    ''' <summary>
    ''' Both rows must receive the rate and the lower stock limit, not only the current one. The
    ''' values are compared as Double, since the expected array holds 0.2 and 10.0.
    ''' </summary>
    <Fact>
    Public Sub CommissionRateAndStockLimitForEveryGoodsRow()
        Run(Sub()
                Start()
                AddGoods("1001", 50)
                AddGoods("1002", 5)
                Ribbon("商品资料")
                Click("商品资料", "提成比率")
                Type("提成比率", "TextBox1", "0.2")
                Click("提成比率", "设置")
                Type("提成比率", "TextBox2", "10")
                Click("提成比率", "库存下限")
                Assert.All(DataTables("商品资料").DataRows, Sub(r) Assert.Equal({0.2, 10.0}, {r("提成比率"), r("库存下限")}))
            End Sub)
    End Sub

    <Fact>
    Public Sub StockAlertShowsGoodsAtOrBelowTheNumber()
        Run(Sub()
                Start()
                AddGoods("1001", 50)
                AddGoods("1002", 5)
                AddGoods("1003", 10)
                Ribbon("库存提醒")
                Type("库存提醒", "NumericComboBox1", "10")
                Click("库存提醒", "提醒")
                ' With stocks of 50, 5 and 10 and a limit of 10, the rows 1002 (5) and 1003 (10)
                ' are shown: the limit itself counts as low.
                Assert.Equal(2, Tables("库存提醒_Table1").Rows.Count)
                Type("库存提醒", "NumericComboBox1", "")
                Click("库存提醒", "提醒")
                ' An empty limit shows every goods row.
                Assert.Equal(3, Tables("库存提醒_Table1").Rows.Count)
            End Sub)
    End Sub

    ''' <summary>
    ''' The same flow is checked for stock in and stock out. From a stock of 50, adding 8 gives 58
    ''' and taking 8 gives 42. form.Replace("信息", "后数量") turns 入库信息 into the column 入库后数量, and 出库信息
    ''' into 出库后数量.
    ''' </summary>
    <Theory>
    <InlineData("入库", "入库信息", "新入库数量", 58.0)>
    <InlineData("出库", "出库信息", "出库数量", 42.0)>
    Public Sub StockInAndOut(button As String, form As String, quantity As String, after As Double)
        Run(Sub()
                Start()
                AddGoods("1001", 50)
                Ribbon("商品资料")
                Click("商品资料", button)
                Assert.Equal("商品货号不能为空!", Says(Sub() Click(form, "保存")))
                ' Typing a code that matches no goods row must report a wrong code.
                Assert.Equal("商品货号错误请核对后重新输入!", Says(Sub() Type(form, "TextBox2", "9999")))
                ' The text is set on the underlying control, and focus is moved with
                ' SelectNextControl, so the form's leave handling runs as it would for a user. The
                ' expected text is the System.Data message for an expression that names a column
                ' [xyz] the table lacks.
                Dim code = Ctl(form, "TextBox2").BaseControl
                code.Focus()
                code.Text = "xyz"
                Assert.Equal("Cannot find column [xyz].", Says(Sub() code.FindForm().SelectNextControl(code, True, True, True, True)))
                Type(form, "TextBox2", "1001")
                ' A valid code fills in the goods name and its current stock as text, "50" from
                ' AddGoods.
                Assert.Equal({"品1001", "50"}, {Ctl(form, "TextBox1").Value, Ctl(form, "TextBox3").Value})
                Assert.Equal(button & "数量不能为空!", Says(Sub() Click(form, "保存")))
                Type(form, "NumericComboBox1", "8")
                ' The amount is 8 × the cost price 5 = 40; the retail price of 10 would give 80.
                Assert.Equal(40.0, Ctl(form, "NumericComboBox2").Value)
                Click(form, "保存")
                ' Find with an empty filter returns the single row saved so far.
                Dim saved = DataTables(form).Find("")
                ' The saved record holds the quantity, the stock after the movement, the amount,
                ' and is locked.
                Assert.Equal({8.0, after, 40.0, True}, {saved(quantity), saved(form.Replace("信息", "后数量")), saved("金额"), saved("_Locked")})
                Assert.Equal(after, DataTables("商品资料").Find("")("库存数量"))
                Click("商品资料", button)
                Click(form, "取消")
                ' Opening the form again and cancelling must not leave a second record.
                Assert.Single(DataTables(form).DataRows)
            End Sub)
    End Sub

    ''' <summary>
    ''' Two services are added, so 打蜡 is current. 服务删除 removes it, and the fee settings are then
    ''' checked on the one row left, 洗车.
    ''' </summary>
    <Fact>
    Public Sub ServicesAndTheirFees()
        Run(Sub()
                Start()
                Ribbon("商品资料")
                For Each name In {"洗车", "打蜡"}
                    Click("商品资料", "服务新增")
                    ' The name is written straight to the current row of the table instead of
                    ' through a form.
                    Tables("服务资料").Current("服务名称") = name
                    Click("商品资料", "服务保存")
                Next
                Assert.True(Tables("服务资料").Current.Locked)
                Click("商品资料", "服务修改")
                Assert.False(Tables("服务资料").Current.Locked)
                Click("商品资料", "服务删除")
                Click("商品资料", "服务手工费")
                Type("手工费设置", "TextBox1", "0.3")
                Click("手工费设置", "提成比率")
                Type("手工费设置", "TextBox2", "15")
                Click("手工费设置", "手工费")
                Click("手工费设置", "关闭")
                Dim left = DataTables("服务资料").DataRows.Single()
                Assert.Equal({"洗车", 0.3, 15.0}, {left("服务名称"), left("提成比率"), left("手工费")})
            End Sub)
    End Sub

    <Fact>
    Public Sub StaffAddSaveSearchAndDelete()
        Run(Sub()
                Start()
                ' The seeded row supplies the only value each staff combo box is expected to list:
                ' 在职, 销售部 and 导购.
                Fill(Tables("员工信息").AddNew(), "在职状态", "在职", "选择部门", "销售部", "选择岗位", "导购")
                Ribbon("员工信息")
                Click("员工信息", "新增")
                ' Name is validated first and phone second; each message appears only while that
                ' field is still empty.
                Assert.Equal("姓名不能为空!", Says(Sub() Click("添加员工信息", "保存")))
                Type("添加员工信息", "TextBox1", "王五")
                Assert.Equal("手机号不能为空!", Says(Sub() Click("添加员工信息", "保存")))
                Type("添加员工信息", "TextBox2", "13800")
                For Each s In {"ComboBox2 在职", "ComboBox3 销售部", "ComboBox4 导购"}
                    Ctl("添加员工信息", s.Split(" "c)(0)).Select()
                    Assert.Equal(s.Split(" "c)(1), CType(Ctl("添加员工信息", s.Split(" "c)(0)), WinForm.ComboBox).ComboList)
                Next
                Click("添加员工信息", "保存")
                Click("员工信息", "新增")
                Click("添加员工信息", "取消")
                Click("员工信息", "修改")
                Type("添加员工信息", "TextBox2", "13900")
                Click("添加员工信息", "保存")
                Type("员工信息", "ComboBox1", "手机号", "TextBox1", "13900")
                Click("员工信息", "查询")
                ' Finding 王五 by the new phone 13900 shows that 修改, run after 新增 and 取消, edited the
                ' row saved before and not the seeded one.
                Assert.Equal({1, "王五"}, {Tables("员工信息").Rows.Count, Tables("员工信息").Current("姓名")})
                Click("员工信息", "删除")
                ' Only the seeded row is left once the searched row is deleted.
                Assert.Single(DataTables("员工信息").DataRows)
            End Sub)
    End Sub

    <Fact>
    Public Sub SuppliersFreezeActivateSaveSearchDelete()
        Run(Sub()
                Start()
                Ribbon("供应商信息")
                For Each name In {"甲", "乙"}
                    Click("供应商信息", "新增")
                    Fill(Tables("供应商信息").Current, "供应商名称", name, "往来状态", "正常")
                    Click("供应商信息", "保存")
                Next
                Click("供应商信息", "修改")
                ' 乙, added last, is current, so the activate, freeze and repeated-freeze messages
                ' all refer to it.
                Assert.Equal("该供应商已经激活!", Says(Sub() Click("供应商信息", "激活")))
                Click("供应商信息", "冻结")
                Assert.Equal("该供应商已经冻结!", Says(Sub() Click("供应商信息", "冻结")))
                Type("供应商信息", "ComboBox1", "供应商名称", "TextBox1", "甲")
                Click("供应商信息", "查询")
                ' 甲 is still 正常, which proves the freeze changed only the current row.
                Assert.Equal("正常", Tables("供应商信息").Current("往来状态"))
                Click("供应商信息", "删除")
                ' The search left 甲 current, so it is the row deleted.
                Assert.Equal("乙", DataTables("供应商信息").DataRows.Single()("供应商名称"))
            End Sub)
    End Sub
End Class
