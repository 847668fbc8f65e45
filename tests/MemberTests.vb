''' <summary>
''' Covers the member side: ribbon navigation, adding and editing members, freezing, searching, card
''' change, validity, password, top-ups, points exchange and birthday reminders. AddMember seeds a
''' member with discount 0.9, balance 100, points 50, password 111 and a card valid for a year, and
''' returns the row so a caller can Save it or change it. The balances and points the tests expect
''' are traced from those seed values. Persistence is checked by calling Start(reopen:=True) and
''' then reading DataTables instead of the grid.
''' </summary>
Public Class MemberTests
    ''' <summary>
    ''' The phone is "139" plus the card, so card 1001 gets phone 1391001 and sales tests can look
    ''' up K1001 by 139K1001. The group becomes the only entry of the group combo box when adding a
    ''' member. The birthday drives the reminder test.
    ''' </summary>
    Friend Shared Function AddMember(card As String, Optional group As String = Nothing, Optional birthday As Object = Nothing) As Row
        Return Fill(Tables("会员信息").AddNew(), "会员卡号", card, "姓名", "会员" & card, "手机号", "139" & card, "折扣", 0.9, "余额", 100, "积分", 50,
                    "卡状态", "正常", "有效期", Date.Today.AddYears(1), "确认密码", "111", "选择分组", group, "生日", birthday)
    End Function

    <Fact>
    Public Sub RibbonButtonsSetTheMainTableAndOpenTheirForms()
        Run(Sub()
                Start()
                ' Each entry lists a ribbon button, the table it must make the main table and,
                ' where a third part is given, the form that must be open. Says wraps the click so
                ' that a message, such as the one 生日提醒 shows when there are no birthdays, does not
                ' stop the loop.
                For Each s In {"会员管理 会员信息 会员管理", "会员卡信息 会员卡信息 会员卡信息", "商品资料 商品资料 商品资料", "库存提醒 商品资料 库存提醒",
                               "供应商信息 供应商信息 供应商信息", "员工信息 员工信息 员工信息", "销售前台 客户消费 销售前台", "生日提醒 会员信息 生日提醒",
                               "充值记录 会员充值", "入库记录 入库信息", "出库记录 出库信息", "员工工资 员工工资"}
                    Dim p = s.Split(" "c)
                    Says(Sub() Ribbon(p(0)))
                    Assert.Same(Tables(p(1)), MainTable)
                    If p.Length > 2 Then Assert.True(Forms(p(2)).Opened, p(2))
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub AddEditAndDeleteAMember()
        Run(Sub()
                Start()
                ' Saving the seeded member lets it survive the reopen below, so two rows are
                ' counted there.
                AddMember("1001", "VIP").Save()
                Ribbon("会员管理")
                Type("会员管理", "ComboBox1", "会员卡号", "TextBox1", "1001")
                Click("会员管理", "查询")
                Click("会员管理", "新增")
                Assert.Equal("会员卡号不能为空!", Says(Sub() Click("添加会员信息", "保存")))
                Ctl("添加会员信息", "ComboBox2").Select()
                Assert.Equal("VIP", CType(Ctl("添加会员信息", "ComboBox2"), WinForm.ComboBox).ComboList)
                Type("添加会员信息", "TextBox12", "123")
                ' A confirmation that does not match must clear the confirm box and leave 确认密码
                ' empty on the new row.
                Assert.Equal("密码输入不一致,请重新输入!", Says(Sub() Type("添加会员信息", "TextBox13", "321")))
                Assert.Null(Ctl("添加会员信息", "TextBox13").Value)
                Assert.True(Tables("会员信息").Current.IsNull("确认密码"))
                ' NumericComboBox1 holds the discount, which is why 0.8 is read back from 折扣.
                Type("添加会员信息", "TextBox1", "1002", "TextBox2", "张三", "NumericComboBox1", "0.8")
                Click("添加会员信息", "保存")
                Assert.False(Forms("添加会员信息").Opened)
                Start(reopen:=True)
                Dim saved = DataTables("会员信息").Find("会员卡号 = '1002'")
                Assert.Equal({0.8, "张三"}, {saved("折扣"), saved("姓名")})
                Assert.Equal(2, DataTables("会员信息").DataRows.Count)

                Ribbon("会员管理")
                Click("会员管理", "新增")
                Click("添加会员信息", "取消")
                Assert.Equal(2, Tables("会员信息").Rows.Count)
                ' The row is locked first, so the checks after saving show that 修改 can change a
                ' locked row and that the row ends up locked again.
                Tables("会员信息").Current.Locked = True
                Click("会员管理", "修改")
                Type("添加会员信息", "TextBox2", "李四")
                Click("添加会员信息", "保存")
                Assert.Equal("李四", Tables("会员信息").Current("姓名"))
                Assert.True(Tables("会员信息").Current.Locked)
                Click("会员管理", "删除")
                ' 删除 removes only the current row, taking the two members down to one.
                Assert.Equal(1, Tables("会员信息").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub FreezeAndActivateMembersAndCardTypes()
        Run(Sub()
                Start()
                AddMember("1001")
                Ribbon("会员管理")
                ' A new member starts as 正常, so 激活 only reports that it is already active.
                Assert.Equal("该会员已经激活!", Says(Sub() Click("会员管理", "激活")))
                Click("会员管理", "冻结")
                Assert.Equal("冻结", Tables("会员信息").Current("卡状态"))
                Assert.Equal("该会员已经冻结!", Says(Sub() Click("会员管理", "冻结")))
                Click("会员管理", "激活")
                Assert.Equal("正常", Tables("会员信息").Current("卡状态"))

                Ribbon("会员卡信息")
                For Each name In {"金卡", "银卡"}
                    Click("会员卡信息", "新增")
                    ' The name is set on the current card-type row directly. Each save locks that
                    ' row, and 银卡, added last, is current for the freeze and activate steps.
                    Tables("会员卡信息").Current("会员卡名称") = name
                    Click("会员卡信息", "保存")
                Next
                Assert.True(Tables("会员卡信息").Current.Locked)
                Click("会员卡信息", "修改")
                Assert.False(Tables("会员卡信息").Current.Locked)
                Click("会员卡信息", "冻结")
                Assert.Equal("该会员卡已经冻结!", Says(Sub() Click("会员卡信息", "冻结")))
                Click("会员卡信息", "激活")
                Assert.Equal("该会员卡已经激活!", Says(Sub() Click("会员卡信息", "激活")))
                Type("会员卡信息", "ComboBox1", "会员卡名称", "TextBox1", "金卡")
                Click("会员卡信息", "查询")
                ' The search leaves only 金卡 in view, so 删除 removes it. The grid then shows
                ' nothing, while 银卡 is still stored.
                Assert.Equal(1, Tables("会员卡信息").Rows.Count)
                Click("会员卡信息", "删除")
                Assert.Equal(0, Tables("会员卡信息").Rows.Count)
                Assert.Single(DataTables("会员卡信息").DataRows)
            End Sub)
    End Sub

    <Fact>
    Public Sub SearchMembersByCardNameOrPhone()
        Run(Sub()
                Start()
                AddMember("1001")
                AddMember("1002")
                Ribbon("会员管理")
                ' Each field and text pair matches exactly one of the two seeded members, because
                ' the name and phone are built from the card number.
                For Each s In {"会员卡号 1002", "姓名 会员1001", "手机号 1391002"}
                    Type("会员管理", "ComboBox1", s.Split(" "c)(0), "TextBox1", s.Split(" "c)(1))
                    Click("会员管理", "查询")
                    Assert.Equal(1, Tables("会员信息").Rows.Count)
                Next
                ' With empty search text, every member is shown again.
                Type("会员管理", "TextBox1", "")
                Click("会员管理", "查询")
                Assert.Equal(2, Tables("会员信息").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ChangeCardExtendValidityAndChangePassword()
        Run(Sub()
                Start()
                AddMember("1001")
                Ribbon("会员管理")
                Forms("添加会员信息").Open()
                Click("添加会员信息", "保存")
                Click("会员管理", "换卡")
                Type("会员换卡", "TextBox1", "B2001")
                Click("会员换卡", "保存")
                Click("会员管理", "有效期")
                ' The picked date must reach 有效期 as a Date value.
                Type("有效期延长", "DateTimePicker1", "2030-05-01")
                Click("有效期延长", "保存")
                Assert.Equal(#5/1/2030#, Tables("会员信息").Current("有效期"))
                Click("会员管理", "有效期")
                ' 永久 sets the far-off date that is checked after the reopen, found by the new card
                ' B2001, which also shows the card change was saved.
                Click("有效期延长", "永久")
                Click("有效期延长", "保存")
                Start(reopen:=True)
                Assert.Equal(#1/1/2110#, DataTables("会员信息").Find("会员卡号 = 'B2001'")("有效期"))

                Ribbon("会员管理")
                Click("会员管理", "改密码")
                Type("密码修改", "TextBox2", "999", "TextBox3", "222", "TextBox4", "222")
                ' A wrong old password must leave the stored password at the seeded 111.
                Assert.Equal("原密码输入不正确,请重新输入!", Says(Sub() Click("密码修改", "确认")))
                Assert.Equal("111", Tables("会员信息").Current("确认密码"))
                Type("密码修改", "TextBox2", "111")
                ' Once the old password matches, the new one is stored and the form closes.
                Click("密码修改", "确认")
                Assert.Equal("222", Tables("会员信息").Current("确认密码"))
                Assert.False(Forms("密码修改").Opened)
            End Sub)
    End Sub

    <Fact>
    Public Sub TopUpACard()
        Run(Sub()
                Start()
                AddMember("1001")
                Ribbon("会员充值")
                ' Confirming with no card reports an empty card, and a card that matches no member
                ' reports a wrong one.
                Assert.Equal("会员卡号不能为空!", Says(Sub() Click("会员充值", "确认")))
                Assert.Equal("会员卡号错误请核对后重新输入!", Says(Sub() Type("会员充值", "TextBox1", "9999")))
                Type("会员充值", "TextBox1", "1001")
                ' A valid card fills in the member's name and phone from the seeded row.
                Assert.Equal({"会员1001", "1391001"}, {Ctl("会员充值", "TextBox2").Value, Ctl("会员充值", "TextBox4").Value})
                ' 200 is added to the balance and 20 to the points, while 180 is what was actually
                ' received. The member goes from 100 to 300 and from 50 to 70, and only the record
                ' keeps 180.
                Type("会员充值", "NumericComboBox1", "200", "NumericComboBox2", "20", "NumericComboBox4", "180")
                Click("会员充值", "确认")
                Dim member = DataTables("会员信息").Find("")
                Assert.Equal({300.0, 70.0}, {member("余额"), member("积分")})
                Dim topUp = Tables("会员充值").Current
                ' The record is tied to the member by 客户ID and dated today.
                Assert.Equal({member("客户ID"), 180.0, Date.Today}, {topUp("客户ID"), topUp("实收金额"), topUp("充值日期")})
            End Sub)
    End Sub

    <Fact>
    Public Sub ExchangePointsAsANewTopUpRecord()
        Run(Sub()
                Start()
                AddMember("1001")
                Ribbon("会员充值")
                Type("会员充值", "TextBox1", "1001")
                ' This confirm, with no amounts typed, makes the first top-up record but leaves
                ' the balance at 100; the totals below depend on that.
                Click("会员充值", "确认")
                Ribbon("积分兑换")
                Type("积分兑换", "TextBox1", "1001", "NumericComboBox1", "20", "NumericComboBox2", "30")
                Click("积分兑换", "确认")
                Assert.Equal(2, Tables("会员充值").Rows.Count)
                ' Exchanging 30 points for 20 is stored as a second top-up record with the points
                ' negative. The member's balance becomes 100 + 20 = 120 and the points 50 − 30 =
                ' 20.
                Assert.Equal({-30.0, 20.0}, {Tables("会员充值").Current("增加积分"), Tables("会员充值").Current("充值金额")})
                Assert.Equal({120.0, 20.0}, {DataTables("会员信息").Find("")("余额"), DataTables("会员信息").Find("")("积分")})
            End Sub)
    End Sub

    <Fact>
    Public Sub BirthdayReminderShowsBirthdaysWithinTheGivenDays()
        Run(Sub()
                Start()
                ' With no members the reminder reports that nobody has a birthday, yet it still
                ' opens its form, which the steps below use.
                Assert.Equal("没有过生日的人", Says(Sub() Ribbon("生日提醒")))
                ' Birthdays are set 30 years back, so only the day and month decide: 1001's
                ' birthday is 3 days ahead and 1002's was yesterday.
                AddMember("1001", birthday:=Date.Today.AddDays(3).AddYears(-30))
                AddMember("1002", birthday:=Date.Today.AddDays(-1).AddYears(-30))
                Type("生日提醒", "NumericComboBox1", "7")
                Click("生日提醒", "Button1")
                ' A 7-day window holds only 1001's coming birthday; 1002's has just passed.
                Assert.Equal(1, Tables("生日提醒_Table1").Rows.Count)
                Assert.Equal("1001", Tables("生日提醒_Table1").Rows(0)("会员卡号"))
                Type("生日提醒", "NumericComboBox1", "365")
                Click("生日提醒", "Button1")
                ' A 365-day window reaches 1002's next birthday too, almost a year ahead.
                Assert.Equal(2, Tables("生日提醒_Table1").Rows.Count)
            End Sub)
    End Sub
End Class
