Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties

''' <summary>
''' All handlers in this module are Foxtable form or control events and keep no state of their own.
''' They share data only through the global Tables, DataTables and Forms collections, each table's
''' Current row, and controls read across forms. Option Compare Text makes every string comparison
''' here a text comparison rather than a binary one, including the status checks, the password
''' checks and the stFilter &gt; "" tests.
''' </summary>
Public Module UserCode

    ''' <summary>
    ''' Freezes the current member by setting 卡状态 to 冻结; a member already frozen only gets a
    ''' message. The Rows.Count guard keeps Current from being touched on an empty grid. The change
    ''' is left pending, because no Save is called here.
    ''' </summary>
    Public Sub Click_0079df13(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            If Tables("会员信息").Current.Item("卡状态") = "冻结" Then
                MessageBox.Show("该会员已经冻结!")
            Else
                Tables("会员信息").Current.Item("卡状态") = "冻结"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same freeze rule as the handler above, wired to another button, so a change to the rule must
    ''' be made in both.
    ''' </summary>
    Public Sub Click_00b4ddac(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            If Tables("会员信息").Current.Item("卡状态") = "冻结" Then
                MessageBox.Show("该会员已经冻结!")
            Else
                Tables("会员信息").Current.Item("卡状态") = "冻结"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reactivates the current supplier by setting 往来状态 to 正常. A row that is already 正常 is left
    ''' alone and only a message is shown. Nothing is saved here.
    ''' </summary>
    Public Sub Click_016d1797(ByVal e As Foxtable.ControlEventArgs)
        If Tables("供应商信息").Rows.Count > 0 Then
            If Tables("供应商信息").Current.Item("往来状态") = "正常" Then
                MessageBox.Show("该供应商已经激活!")
            Else
                Tables("供应商信息").Current.Item("往来状态") = "正常"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the card-change form only when a member row exists, because that form's load, save and
    ''' cancel handlers all act on Tables("会员信息").Current.
    ''' </summary>
    Public Sub Click_02697b16(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            Forms("会员换卡").Open()
        End If
    End Sub

    ''' <summary>
    ''' Member lookup on the sales front form. One value is matched against either the card number
    ''' or the phone number. On a hit, the member fields fill the read-only header boxes, the item
    ''' grid is filtered to the open bill, the entry box is cleared and focus moves to TextBox11. On
    ''' a miss, the entry box is cleared and refocused before the error message.
    ''' </summary>
    Public Sub ValueChanged_06acb061(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim stBill, stFilter As String
        Dim intBillID As Integer
        stBill = e.Sender.value
        intBillID = e.Form.Controls("TextBox15").value
        ' The open bill is looked up by the number held in TextBox15. The number goes into the
        ' expression unquoted, so 消费单号 is compared as a number.
        Dim drBill1 As DataRow = DataTables("客户消费单").Find("消费单号 = " & intBillID)
        ' The two conditions are joined with or, so the first member whose card number or phone
        ' equals the input is returned; a phone number typed here finds its member just as a card
        ' number does.
        drNewData = DataTables("会员信息").Find("[会员卡号]  = '" & stBill & "'or [手机号] = '" & stBill & "'")
        If drNewData IsNot Nothing Then
            e.Form.Controls("TextBox14").value = drNewData("会员卡号")
            e.Form.Controls("TextBox2").value = drNewData("姓名")
            e.Form.Controls("TextBox3").value = drNewData("折扣")
            e.Form.Controls("TextBox5").value = drNewData("余额")
            e.Form.Controls("TextBox6").value = drNewData("余次")
            e.Form.Controls("TextBox4").value = drNewData("积分")
            e.Form.Controls("TextBox7").value = drNewData("卡状态")
            e.Form.Controls("TextBox8").value = drNewData("手机号")
            ' The bill number is rewritten from the found 客户消费单 row, which keeps TextBox15 tied to
            ' the record the grid filter uses below.
            e.Form.Controls("TextBox15").value = drBill1("消费单号")
            If e.Form.Controls("TextBox15").Value IsNot Nothing Then
                stFilter = "消费单号 = '" & e.Form.Controls("TextBox15").Value & "'"
            End If
            ' stFilter is assigned only when TextBox15 has a value. An unassigned String compares
            ' as empty, so in that case the grid filter is not changed.
            If stFilter > "" Then
                Tables("销售前台_Table1").Filter = stFilter
            End If
            e.Form.Controls("TextBox1").value = Nothing
            e.Form.Controls("TextBox11").Select()

        Else
            ' On a miss the entry box is emptied and given focus, so the cashier can retype before
            ' the message appears.
            e.Form.Controls("TextBox1").value = Nothing
            e.Form.Controls("textbox1").Select()
            MessageBox.Show("会员卡号错误请核对后重新输入!")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Cancel on the password form reverts unsaved edits on the current member row before the form
    ''' closes.
    ''' </summary>
    Public Sub Click_080c3f7b(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员信息").Current.Reject()
        Forms("密码修改").Close()
    End Sub

    ''' <summary>
    ''' Adds a blank employee row first, because the entry form edits Tables("员工信息").Current. Its
    ''' cancel button rejects that row again, and its save button checks 姓名 and 手机号 before saving
    ''' and locking it.
    ''' </summary>
    Public Sub Click_0b3f8293(ByVal e As Foxtable.ControlEventArgs)
        Tables("员工信息").AddNew()
        Forms("添加员工信息").Open()
    End Sub

    ''' <summary>
    ''' The key is Register followed by this computer's id, so each machine stores its own value.
    ''' AfterLoad_ffcd7325 reads the same key back.
    ''' </summary>
    Public Sub Click_0c2c82c8(ByVal e As Foxtable.ControlEventArgs)
        '将TextBox2的值保存到窗口代码名为{Register controlid}的配置项

        ProjectConfig.SaveConfigValue("Register" & GlobalProperties.ComputerId, e.Form.Controls("TextBox2").Value)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Every row of 服务资料 gets the same 提成比率 from TextBox1. The loop walks DataTables rather than
    ''' the filtered grid view, so hidden rows change too. Nothing is saved here.
    ''' </summary>
    Public Sub Click_0cd287c6(ByVal e As Foxtable.ControlEventArgs)
        '遍历表中所有数据行，将TextBox1的值写入到“提成比率”字段中
        Dim dr As DataRow
        For Each dr In GlobalProperties.DataTables("服务资料").DataRows
            dr("提成比率") = e.Form.Controls("TextBox1").value
        Next
    End Sub

    ''' <summary>
    ''' The address is handed to the platform's Process wrapper as the file to start, so the
    ''' system's default handler for it opens.
    ''' </summary>
    Public Sub Click_0e3ad7a3(ByVal e As Foxtable.ControlEventArgs)
        '打开网页
        Dim pro As New Foxtable.Process
        pro.File = "http://www.vendor.example/"
        pro.Start()
    End Sub

    ''' <summary>
    ''' Stock-in quantity entry. The after-quantity is the row's stored 入库前数量 plus the new amount,
    ''' and the amount is the quantity times the product's 成本价格. For example, before 20, new 5 and
    ''' cost 3.5 give an after-quantity of 25 and an amount of 17.5. The results are shown in the
    ''' boxes and copied onto the current 入库信息 row.
    ''' </summary>
    Public Sub ValueChanged_0edcd5d5(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim stBill As String
        Dim intNewData As Single
        Dim rowCurrent As Row
        intNewData = e.Sender.value
        rowCurrent = Tables("入库信息").Current
        stBill = e.Form.Controls("TextBox2").value
        ' TextBox2 holds the product number set by the product lookup handler. It is placed
        ' unquoted, so 商品货号 is compared numerically.
        drNewData = DataTables("商品资料").Find("商品货号 = " & stBill)
        If drNewData IsNot Nothing Then
            e.Form.Controls("TextBox4").value = rowCurrent.Item("入库前数量") + intNewData
            e.Form.Controls("NumericComboBox2").value = intNewData * drNewData("成本价格")
        End If
        '20120418 记录入库后数量
        rowCurrent.Item("入库后数量") = e.Form.Controls("TextBox4").value
        ' These writes run even when the product is not found; in that case whatever the boxes
        ' already held is copied onto the row.
        rowCurrent.Item("金额") = e.Form.Controls("NumericComboBox2").value
        ' The quantity stored on the row is read from the sender control itself rather than from
        ' the Single copy used in the arithmetic.
        rowCurrent.Item("新入库数量") = e.sender.value

    End Sub

    ''' <summary>
    ''' Unlocks the current product so the entry form can edit it. The form's save button validates
    ''' the required fields and then locks the row again.
    ''' </summary>
    Public Sub Click_0f5ed0ee(ByVal e As Foxtable.ControlEventArgs)
        If Tables("商品资料").Rows.Count > 0 Then
            Tables("商品资料").Current.Locked = False
            Forms("添加商品资料").Open()
        End If
    End Sub

    ''' <summary>
    ''' Loading this form closes the 会员管理 form.
    ''' </summary>
    Public Sub AfterLoad_0f7ea2f0(ByVal e As Foxtable.FormEventArgs)
        Forms("会员管理").Close()
    End Sub

    ''' <summary>
    ''' The current supplier is unlocked before Delete because the save buttons in this module leave
    ''' saved rows locked. The deletion is not saved here.
    ''' </summary>
    Public Sub Click_10c348f6(ByVal e As Foxtable.ControlEventArgs)
        If Tables("供应商信息").Rows.Count > 0 Then
            Tables("供应商信息").Current.Locked = False
            Tables("供应商信息").Current.Delete()

        End If
    End Sub

    ''' <summary>
    ''' The new stock-in row must exist before the form opens, since the form's lookup, quantity,
    ''' save and cancel handlers all use Tables("入库信息").Current.
    ''' </summary>
    Public Sub Click_10ef37cf(ByVal e As Foxtable.ControlEventArgs)
        Tables("入库信息").AddNew()
        Forms("入库信息").Open()
    End Sub

    ''' <summary>
    ''' Sales-history search. It builds a condition on the field chosen in ComboBox1 (会员卡号,
    ''' otherwise 消费单号) and can add a start date. For example, 会员卡号 with text A01 and a picked date
    ''' gives 会员卡号 = 'A01' And 消费日期 &gt;= #date#. An empty text box switches filtering off, but a
    ''' picked date can still produce a date-only filter.
    ''' </summary>
    Public Sub Click_1182e232(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "会员卡号"
                If e.Form.Controls("TextBox17").Value IsNot Nothing Then
                    stFilter = "会员卡号 = '" & e.Form.Controls("TextBox17").Value & "'"
                Else
                    Tables("销售前台_Table2").ApplyFilter = False
                End If
            ' Any other choice in ComboBox1, including none, searches by bill number.
            Case Else
                If e.Form.Controls("TextBox17").Value IsNot Nothing Then
                    stFilter = "消费单号 = '" & e.Form.Controls("TextBox17").Value & "'"
                Else
                    Tables("销售前台_Table2").ApplyFilter = False
                End If
        End Select
        If e.Form.Controls("DateTimePicker1").Value IsNot Nothing Then
            '“大于等于筛选，改动如下“
            If stFilter > "" Then
                stFilter &= " And "
            End If
            ' In the filter expression, # delimits a date. The picker value is turned into text by
            ' VB string concatenation.
            stFilter &= "消费日期 >= #" & e.Form.Controls("DateTimePicker1").Value & "#"
        End If
        If stFilter > "" Then
            Tables("销售前台_Table2").Filter = stFilter
        End If
    End Sub

    ''' <summary>
    ''' Creates a recharge row stamped with today's date before the recharge form opens. That form's
    ''' handlers fill in the rest through Tables("会员充值").Current.
    ''' </summary>
    Public Sub Click_138e4fb0(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row = Tables("会员充值").AddNew
        row.Item("充值日期") = Today
        Forms("会员充值").Open()
    End Sub

    ''' <summary>
    ''' Opens the validity-extension form. The form's save handler saves and locks the current
    ''' member; its cancel handler rejects the member's edits.
    ''' </summary>
    Public Sub Click_19eefa8a(ByVal e As Foxtable.ControlEventArgs)
        Forms("有效期延长").Open()
    End Sub

    ''' <summary>
    ''' Second button for the same validity-extension form.
    ''' </summary>
    Public Sub Click_1d9a5743(ByVal e As Foxtable.ControlEventArgs)
        Forms("有效期延长").Open()
    End Sub

    Public Sub Click_1eb12961(ByVal e As Foxtable.ControlEventArgs)
        Forms("添加商品").Open()

    End Sub

    ''' <summary>
    ''' Each time the combo gets focus, its list is rebuilt from the distinct 在职状态 values already in
    ''' 员工信息, so newly entered values appear at once.
    ''' </summary>
    Public Sub Enter_1ee4a56e(ByVal e As Foxtable.ControlEventArgs)
        Dim cboItem As WinForm.ComboBox
        cboItem = e.Form.Controls("ComboBox2")
        cboItem.ComboList = DataTables("员工信息").GetComboListString("在职状态")
    End Sub

    ''' <summary>
    ''' Cancel on the recharge form rejects the pending recharge row created by the open buttons,
    ''' then closes the form.
    ''' </summary>
    Public Sub Click_216eefc1(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员充值").Current.Reject()
        Forms("会员充值").Close()
    End Sub

    ''' <summary>
    ''' Deletes every checked row of whichever table is current in the interface, not of a fixed
    ''' table. Nothing is saved here.
    ''' </summary>
    Public Sub Click_219c77bb(ByVal e As Foxtable.ControlEventArgs)
        Dim lstRows As List(Of Row)
        Dim rowItem As Row
        lstRows = CurrentTable.GetCheckedRows
        For Each rowItem In lstRows
            rowItem.Delete()
        Next

    End Sub

    ''' <summary>
    ''' Sets the current card type's 会员卡状态 to 正常; a row already in that state only gets a message.
    ''' </summary>
    Public Sub Click_21d6669d(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员卡信息").Rows.Count > 0 Then
            If Tables("会员卡信息").Current.Item("会员卡状态") = "正常" Then
                MessageBox.Show("该会员卡已经激活!")
            Else
                Tables("会员卡信息").Current.Item("会员卡状态") = "正常"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the current card row without unlocking it first, unlike the member, supplier,
    ''' product, service and employee delete buttons.
    ''' </summary>
    Public Sub Click_235ce753(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员卡信息").Rows.Count > 0 Then
            Tables("会员卡信息").Current.Delete()
        End If

    End Sub

    ''' <summary>
    ''' Confirms a recharge. A card number is required. The amounts are then recorded on the current
    ''' recharge row and added to the member's 余额 and 积分, with the old values taken from the boxes
    ''' filled by the card lookup. For example, a recharge of 100 on a balance of 50 gives 150, and
    ''' 20 points on 300 gives 320. Nothing is saved here.
    ''' </summary>
    Public Sub Click_23ba47ae(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim rowRecharge As Row
        Dim stCarid As String
        Dim sgAdd As Single
        If e.Form.Controls("TextBox1").value Is Nothing Then
            MessageBox.Show("会员卡号不能为空!")
            Exit Sub
        End If
        sgAdd = e.Form.Controls("NumericComboBox1").value
        rowRecharge = Tables("会员充值").Current
        stCarid = e.Form.Controls("TextBox1").value
        drNewData = DataTables("会员信息").Find("[会员卡号]  = '" & stCarid & "'")
        e.Form.Controls("NumericComboBox1").value = sgAdd
        rowRecharge.Item("充值金额") = sgAdd
        rowRecharge.Item("实收金额") = e.Form.Controls("NumericComboBox4").value
        rowRecharge.Item("增加积分") = e.Form.Controls("NumericComboBox2").value
        ' The old balance comes from TextBox6, not from the member row, so it is the value shown
        ' when the card was looked up.
        drNewData("余额") = sgAdd + e.Form.Controls("TextBox6").value
        ' The new points total is the points entered in NumericComboBox2 plus the old total in
        ' TextBox5.
        drNewData("积分") = e.Form.Controls("NumericComboBox2").value + e.Form.Controls("TextBox5").value
        Forms("会员充值").Close()
    End Sub

    ''' <summary>
    ''' When the form loads, the current member is unlocked so its fields can be edited; an empty
    ''' grid skips this.
    ''' </summary>
    Public Sub AfterLoad_2c2a947e(ByVal e As Foxtable.FormEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            Tables("会员信息").Current.Locked = False
        End If
    End Sub

    ''' <summary>
    ''' Same unlock-and-open step as the other product edit button.
    ''' </summary>
    Public Sub Click_2d09e0bf(ByVal e As Foxtable.ControlEventArgs)
        If Tables("商品资料").Rows.Count > 0 Then
            Tables("商品资料").Current.Locked = False
            Forms("添加商品资料").Open()
        End If
    End Sub

    ''' <summary>
    ''' Opens the commission-rate form only when 商品资料 has rows.
    ''' </summary>
    Public Sub Click_2d446d73(ByVal e As Foxtable.ControlEventArgs)
        If Tables("商品资料").Rows.Count > 0 Then
            Forms("提成比率").Open()
        End If
    End Sub

    '销售前台的刖台
    Public Sub ValueChanged_2e8dcffb(ByVal e As Foxtable.ControlEventArgs)
        ' Each scanned product number adds one 客户消费 line with quantity 1 to the open bill. A card
        ' in TextBox14 brings in the member price and the member's discount. Without a card, the
        ' retail price and the line's 商品折扣 are used. TextBox1, the member entry box, becomes
        ' read-only once an item is added; the checkout and clear-bill handlers make it editable
        ' again.
        Dim drNewData As DataRow
        Dim rowNewData As Row
        Dim stMemCard As String
        Dim strBill As String
        strBill = e.Sender.value
        stMemCard = e.Form.Controls("TextBox14").value
        ' The product number is placed unquoted, so 商品货号 is matched as a number.
        drNewData = DataTables("商品资料").Find("商品货号 = " & strBill)

        If drNewData IsNot Nothing Then
            Dim mymember As DataRow
            Dim txtSale As WinForm.TextBox
            txtSale = e.Form.Controls("TextBox1")
            txtSale.ReadOnly = BooleanEnum.True
            ' The single added row receives every write below. It is rejected again if the card
            ' number in TextBox14 matches no member, so no line is left behind.
            rowNewData = Tables("客户消费").Rows.AddNew(1)
            rowNewData.Item("消费单号") = e.Form.Controls("TextBox15").value
            rowNewData.Item("商品货号") = drNewData("商品货号")
            rowNewData.Item("名称") = drNewData("商品名称")
            rowNewData.Item("消费日期") = Now
            rowNewData.Item("收银员") = User.Name
            rowNewData.Item("导购员") = User.Name
            rowNewData.Item("数量") = 1
            If stMemCard IsNot Nothing Then
                mymember = DataTables("会员信息").Find("[会员卡号]  = '" & stMemCard & "'")
                If mymember Is Nothing Then
                    rowNewData.Reject()
                    MessageBox.Show("会员卡号错误请核对后重新输入!")
                    Exit Sub
                End If
                rowNewData.Item("折扣") = mymember("折扣")
                rowNewData.Item("会员卡号") = mymember("会员卡号")
                rowNewData.Item("会员单价") = drNewData("会员价格")
                rowNewData.Item("零售单价") = drNewData("零售价格")
                ' The * 1 factors are the fixed quantity of one. For example, retail 80, member
                ' price 70 and discount 0.9 give 价格合计 80, 会员价合计 70 and 打折后合计 72.
                rowNewData.Item("价格合计") = rowNewData.Item("零售单价") * 1
                rowNewData.Item("会员价合计") = rowNewData.Item("会员单价") * 1
                rowNewData.Item("打折后合计") = rowNewData.Item("零售单价") * 1 * mymember("折扣")

            Else
                ' Without a member, 会员单价 is 0 and both discounted totals use the 商品折扣 already on
                ' the new line; for example, retail 80 with 商品折扣 0.95 gives 76 for each.
                rowNewData.Item("会员单价") = 0
                rowNewData.Item("零售单价") = drNewData("零售价格")
                rowNewData.Item("价格合计") = rowNewData.Item("零售单价") * 1
                rowNewData.Item("会员价合计") = rowNewData.Item("零售单价") * 1 * rowNewData.Item("商品折扣")
                rowNewData.Item("打折后合计") = rowNewData.Item("零售单价") * 1 * rowNewData.Item("商品折扣")
            End If
            ' The scan box is cleared and refocused after every scan, hit or miss, ready for the
            ' next item.
            e.Form.Controls("TextBox13").value = Nothing
            e.Form.Controls("textbox13").Select()
        Else
            e.Form.Controls("TextBox13").value = Nothing
            e.Form.Controls("textbox13").Select()
            MessageBox.Show("商品货号错误请核对后重新输入!")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Cancel on the employee form rejects the current employee row, which also discards a row just
    ''' added by the add button.
    ''' </summary>
    Public Sub Click_316276a1(ByVal e As Foxtable.ControlEventArgs)
        Tables("员工信息").Current.Reject()
        Forms("添加员工信息").Close()
    End Sub

    ''' <summary>
    ''' Sets the current card type's 会员卡状态 to 冻结, or only shows a message if it is already frozen.
    ''' </summary>
    Public Sub Click_355f018a(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员卡信息").Rows.Count > 0 Then
            If Tables("会员卡信息").Current.Item("会员卡状态") = "冻结" Then
                MessageBox.Show("该会员卡已经冻结!")
            Else
                Tables("会员卡信息").Current.Item("会员卡状态") = "冻结"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same as the other recharge button: a new row dated today, then the recharge form.
    ''' </summary>
    Public Sub Click_3686726a(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row = Tables("会员充值").AddNew
        row.Item("充值日期") = Today
        Forms("会员充值").Open()
    End Sub

    ''' <summary>
    ''' Member search on the field chosen in ComboBox1, with an exact match on the text. An empty
    ''' text switches filtering off. A choice outside the three cases leaves stFilter unset, so the
    ''' grid is not changed.
    ''' </summary>
    Public Sub Click_3791ef33(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "会员卡号"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "会员卡号 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("会员信息").ApplyFilter = False
                End If
            Case "姓名"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "姓名 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("会员信息").ApplyFilter = False
                End If
            Case "手机号"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "手机号 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("会员信息").ApplyFilter = False
                End If
        End Select
        If stFilter > "" Then
            Tables("会员信息").Filter = stFilter
        End If
    End Sub

    ''' <summary>
    ''' Saves the current supplier and locks it against edits until an edit button unlocks it again.
    ''' </summary>
    Public Sub Click_3b31a245(ByVal e As Foxtable.ControlEventArgs)
        If Tables("供应商信息").Rows.Count > 0 Then
            Tables("供应商信息").Current.Save()
            Tables("供应商信息").Current.Locked = True
        End If

    End Sub

    ''' <summary>
    ''' Starts every opening of the sales front with a fresh 客户消费单 row. Its number goes into
    ''' TextBox15 and filters the item grid, so the grid opens on an empty bill. The header boxes
    ''' are then made read-only, so they change only through the member lookup, the checkout and the
    ''' clear-bill handlers.
    ''' </summary>
    Public Sub AfterLoad_3d238f21(ByVal e As Foxtable.FormEventArgs)
        '注意窗口打开无法筛选
        '先添加个一行
        Dim rowNewRow As Row = Tables("客户消费单").Rows.AddNew(1)
        ' The bill number is read from the row just added, so it must be set when the row is
        ' created; if it is empty, no filter is applied.
        e.Form.Controls("TextBox15").value = rowNewRow.Item("消费单号")
        '--------------------------------------------------------------

        Dim stFilter As String
        ' This filter quotes the number, while the Find calls on 消费单号 elsewhere in this module
        ' leave it unquoted.
        If e.Form.Controls("TextBox15").Value IsNot Nothing Then
            stFilter = "消费单号 = '" & e.Form.Controls("TextBox15").Value & "'"
        End If
        If stFilter > "" Then
            Tables("销售前台_Table1").Filter = stFilter
        End If
        '------------------------------------------------------
        Dim txtMemid As WinForm.TextBox
        txtMemid = e.Form.Controls("TextBox14")
        txtMemid.ReadOnly = BooleanEnum.True

        Dim txtMembername As WinForm.TextBox
        txtMembername = e.Form.Controls("TextBox2")
        txtMembername.ReadOnly = BooleanEnum.True

        Dim txtMemberzk As WinForm.TextBox
        txtMemberzk = e.Form.Controls("TextBox3")
        txtMemberzk.ReadOnly = BooleanEnum.True

        Dim txtMemberye As WinForm.TextBox
        txtMemberye = e.Form.Controls("TextBox5")
        txtMemberye.ReadOnly = BooleanEnum.True

        Dim txtCarjf As WinForm.TextBox
        txtCarjf = e.Form.Controls("TextBox4")
        txtCarjf.ReadOnly = BooleanEnum.True


        Dim txtCarstates As WinForm.TextBox
        txtCarstates = e.Form.Controls("TextBox7")
        txtCarstates.ReadOnly = BooleanEnum.True


        Dim txtMemberph As WinForm.TextBox
        txtMemberph = e.Form.Controls("TextBox8")
        txtMemberph.ReadOnly = BooleanEnum.True

        Dim txtMemberyf As WinForm.TextBox
        txtMemberyf = e.Form.Controls("TextBox9")
        txtMemberyf.ReadOnly = BooleanEnum.True
        '实收现金
        Dim txtMembersk As WinForm.TextBox
        txtMembersk = e.Form.Controls("TextBox10")
        txtMembersk.ReadOnly = BooleanEnum.True
        '结存金额
        Dim txtMemberjc As WinForm.TextBox
        txtMemberjc = e.Form.Controls("TextBox16")
        txtMemberjc.ReadOnly = BooleanEnum.True
        '收银员
        Dim txtMembersy As WinForm.TextBox
        txtMembersy = e.Form.Controls("TextBox12")
        txtMembersy.ReadOnly = BooleanEnum.True
        '消费单号
        Dim txtMemberxfdh As WinForm.TextBox
        txtMemberxfdh = e.Form.Controls("TextBox15")
        txtMemberxfdh.ReadOnly = BooleanEnum.True
        '----------------------------------------
    End Sub

    ''' <summary>
    ''' Rebuilds the department list from the distinct 选择部门 values in 员工信息 each time the combo gets
    ''' focus.
    ''' </summary>
    Public Sub Enter_3d271648(ByVal e As Foxtable.ControlEventArgs)
        Dim cboItem As WinForm.ComboBox
        cboItem = e.Form.Controls("ComboBox3")
        cboItem.ComboList = DataTables("员工信息").GetComboListString("选择部门")
    End Sub

    '出库起动态添加
    Public Sub ValueChanged_3e91902b(ByVal e As Foxtable.ControlEventArgs)
        ' Stock-out product lookup. It shows the name and current stock, copies name, stock
        ' before, ID and number onto the current 出库信息 row, and moves focus to the quantity box. An
        ' unknown number clears and refocuses the number box before the message.
        Dim drNewData As DataRow
        Dim rowCurrent As Row
        Dim stBill As String
        stBill = e.Sender.value
        rowCurrent = Tables("出库信息").Current
        ' The product number is placed unquoted, so it is compared as a number.
        drNewData = DataTables("商品资料").Find("商品货号 = " & stBill)
        If drNewData IsNot Nothing Then
            e.Form.Controls("TextBox3").value = drNewData("库存数量")
            e.Form.Controls("TextBox1").value = drNewData("商品名称")
            '20120418 记录出库前数量
            rowCurrent.Item("商品名称") = drNewData("商品名称")
            rowCurrent.Item("出库前数量") = drNewData("库存数量")
            rowCurrent.Item("商品ID") = drNewData("商品ID")
            rowCurrent.Item("商品货号") = drNewData("商品货号")
            '20120407 自动定位到出库数量
            e.Form.Controls("NumericComboBox1").Select()
        Else
            '清掉货号信息
            e.Form.Controls("TextBox2").value = Nothing
            e.Form.Controls("textbox2").Select()
            MessageBox.Show("商品货号错误请核对后重新输入!")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' The name, stock and after-quantity boxes are made read-only because the lookup and quantity
    ''' handlers fill them.
    ''' </summary>
    Public Sub AfterLoad_3eb401e7(ByVal e As Foxtable.FormEventArgs)
        Dim txtName, txtCount, txtNumber As WinForm.TextBox
        txtName = e.Form.Controls("TextBox1")
        txtCount = e.Form.Controls("TextBox3")
        txtNumber = e.Form.Controls("TextBox4")
        txtName.ReadOnly = BooleanEnum.True
        txtCount.ReadOnly = BooleanEnum.True
        txtNumber.ReadOnly = BooleanEnum.True
    End Sub

    '结账防止出现两笔消费数据
    Public Sub Click_3ed3970a(ByVal e As Foxtable.ControlEventArgs)
        ' Checkout. The card number and bill come from the 销售前台 form; the amounts come from this
        ' form. With a card, the typed password must equal 确认密码; the bill then gets payment,
        ' cashier, time and member fields, and five tables are saved. Without a card, only the
        ' payment is recorded and saved, and a receipt is built and previewed. Both paths clear
        ' the sales header, open a new bill, refilter the grid and close this window.
        Dim rownew As Row
        Dim dr As DataRow
        Dim stCardid, stMima As String
        Dim intBillid As Integer
        stCardid = Forms("销售前台").Controls("TextBox14").value
        stMima = e.Form.Controls("TextBox8").value
        intBillid = Forms("销售前台").Controls("TextBox15").value
        dr = DataTables("客户消费单").Find("消费单号 = " & intBillid)
        If stCardid IsNot Nothing Then
            '如果会员卡有值进行以下操作
            Dim drmember As DataRow = DataTables("会员信息").Find("[会员卡号]  = '" & stCardid & "'")
            ' Because of Option Compare Text, the password comparison ignores letter case. On a
            ' mismatch nothing is written, and the password box is cleared and refocused.
            If drmember("确认密码") = stMima Then
                ' The balance written here was computed by the checkout AfterLoad: the old balance
                ' minus the amount due, or 0 when the balance was smaller.
                drmember("余额") = e.Form.Controls("TextBox6").value
                dr("卡扣金额") = e.Form.Controls("TextBox7").value
                dr("实收现金") = e.Form.Controls("TextBox5").value
                dr("收银员") = User.Name
                dr("消费日期") = DateTime.Now
                dr("是否结账") = True
                dr("客户ID") = drmember("客户ID")
                dr("会员卡号") = drmember("会员卡号")
                dr("姓名") = drmember("姓名")
                ' Member, bill, line, product and wage tables are each saved with their own call,
                ' in this order.
                DataTables("会员信息").Save()
                DataTables("客户消费单").Save()
                DataTables("客户消费").Save()
                DataTables("商品资料").Save()
                DataTables("员工工资").Save()
                '----------------------------------
                Dim txtbox As WinForm.TextBox = Forms("销售前台").Controls("TextBox1")
                ' The member entry box on the sales front becomes editable again for the next
                ' customer.
                txtbox.ReadOnly = BooleanEnum.False
                '--------------会员卡头--------------
                Forms("销售前台").Controls("TextBox14").value = Nothing
                Forms("销售前台").Controls("TextBox2").value = Nothing
                Forms("销售前台").Controls("TextBox3").value = Nothing
                Forms("销售前台").Controls("TextBox5").value = Nothing
                Forms("销售前台").Controls("TextBox4").value = Nothing
                Forms("销售前台").Controls("TextBox7").value = Nothing
                Forms("销售前台").Controls("TextBox8").value = Nothing
                Forms("销售前台").Controls("TextBox9").value = Nothing
                Forms("销售前台").Controls("TextBox10").value = Nothing
                Forms("销售前台").Controls("TextBox16").value = Nothing
                Forms("销售前台").Controls("TextBox12").value = Nothing
                Forms("销售前台").Controls("TextBox11").value = Nothing
                '-----------
                rownew = Tables("客户消费单").Rows.AddNew(1)
                Forms("销售前台").Controls("TextBox15").value = rownew.Item("消费单号")

                If Forms("销售前台").Controls("TextBox15").Value IsNot Nothing Then
                    Dim stFilter As String
                    stFilter = "消费单号 = '" & Forms("销售前台").Controls("TextBox15").Value & "'"
                    If stFilter > "" Then
                        Tables("销售前台_Table1").Filter = stFilter
                        Forms("结账窗口").Close()
                    End If
                End If
            Else
                e.Form.Controls("TextBox8").value = Nothing
                e.Form.Controls("textbox8").Select()
                MessageBox.Show("密码错误请核对后重新输入!")
                Exit Sub
            End If
        Else
            '如果卡信息为空进行一下操作
            '-----账单部分--------
            '对客户实收现金赋值
            dr("卡扣金额") = 0
            ' In a cash-only sale, 卡扣金额 is 0 and the whole payment from TextBox5 is recorded as
            ' 实收现金.
            dr("实收现金") = e.Form.Controls("TextBox5").value
            dr("收银员") = User.Name
            dr("消费日期") = DateTime.Now
            dr("是否结账") = True
            DataTables("客户消费单").Save()
            DataTables("客户消费").Save()
            DataTables("商品资料").Save()
            DataTables("员工工资").Save()
            '-------------------------------------------
            '-----会员部分--------
            '----------------------------------
            Dim txtbox As WinForm.TextBox = Forms("销售前台").Controls("TextBox1")
            txtbox.ReadOnly = BooleanEnum.False
            '--------------会员卡头--------------
            Forms("销售前台").Controls("TextBox14").value = Nothing
            Forms("销售前台").Controls("TextBox2").value = Nothing
            Forms("销售前台").Controls("TextBox3").value = Nothing
            Forms("销售前台").Controls("TextBox5").value = Nothing
            Forms("销售前台").Controls("TextBox4").value = Nothing
            Forms("销售前台").Controls("TextBox7").value = Nothing
            Forms("销售前台").Controls("TextBox8").value = Nothing
            Forms("销售前台").Controls("TextBox9").value = Nothing
            Forms("销售前台").Controls("TextBox10").value = Nothing
            Forms("销售前台").Controls("TextBox16").value = Nothing
            Forms("销售前台").Controls("TextBox12").value = Nothing
            Forms("销售前台").Controls("TextBox11").value = Nothing
            '判断是否有客户消费单打印
            If Functions.Execute("net20sp1") = False Then Exit Sub
            '打印的模板
            Dim bk2 As New Foxtable.XLS.Book(Foxtable.GlobalProperties.ProjectPath & "Attachments\消费清单.xls")

            '打印文件保存路径
            Dim FilePath As String
            ' Reached only when the net20sp1 function does not return False. Otherwise the handler
            ' has already returned after saving and clearing, without opening a new bill or
            ' closing this window.
            FilePath = Foxtable.GlobalProperties.ProjectPath & "Reports\消费清单.xls"
            ' The template from Attachments is built with current data and saved under Reports,
            ' replacing the previous receipt file.
            bk2.Build()
            bk2.Save(FilePath)
            '-------------------------------------------

            '下面插入一段Excel的控制
            Dim excel As Microsoft.Office.Interop.Excel.Application
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook

            Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet
            ' The saved receipt opens in a new Excel instance, which is shown, previews its first
            ' sheet and quits once PrintPreview returns.
            excel = New Microsoft.Office.Interop.Excel.ApplicationClass


            workbook = excel.Workbooks.Open(FilePath)
            worksheet = workbook.Worksheets(1)


            excel.Visible = True
            worksheet.PrintPreview()
            excel.Quit()
            '--------------------------------------------------------------------------------------------
            rownew = Tables("客户消费单").Rows.AddNew(1)
            '----------------------------------
            Forms("销售前台").Controls("TextBox15").value = rownew.Item("消费单号")

            ' Same next-bill step as in the card branch: the filter follows the new number, then
            ' the checkout window closes.
            If Forms("销售前台").Controls("TextBox15").Value IsNot Nothing Then
                Dim stFilter As String
                stFilter = "消费单号 = '" & Forms("销售前台").Controls("TextBox15").Value & "'"
                If stFilter > "" Then
                    Tables("销售前台_Table1").Filter = stFilter
                    Forms("结账窗口").Close()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The new stock-out row must exist first, because every handler on the stock-out form acts on
    ''' Tables("出库信息").Current.
    ''' </summary>
    Public Sub Click_3f330cd8(ByVal e As Foxtable.ControlEventArgs)
        Tables("出库信息").AddNew()

        Forms("出库信息").Open()
    End Sub

    ''' <summary>
    ''' Cancel on the card-change form rejects the current member's unsaved edits.
    ''' </summary>
    Public Sub Click_3fd883eb(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员信息").Current.Reject()

        Forms("会员换卡").Close()
    End Sub

    ''' <summary>
    ''' Unlocks the current member for the card-change form, then makes five boxes read-only, so
    ''' only the remaining boxes can be typed in.
    ''' </summary>
    Public Sub AfterLoad_402fd8cd(ByVal e As Foxtable.FormEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then Tables("会员信息").Current.Locked = False
        Dim txtOldName, txtNewName, txtMemberJF, txtOldNumber, txtNewNumber As WinForm.TextBox
        txtOldName = e.Form.Controls("TextBox2")
        txtMemberJF = e.Form.Controls("TextBox4")
        txtOldNumber = e.Form.Controls("TextBox6")
        txtNewNumber = e.Form.Controls("TextBox7")
        txtNewName = e.Form.Controls("TextBox5")
        txtOldName.ReadOnly = BooleanEnum.True
        txtOldNumber.ReadOnly = BooleanEnum.True
        txtMemberJF.ReadOnly = BooleanEnum.True
        txtNewNumber.ReadOnly = BooleanEnum.True
        txtNewName.ReadOnly = BooleanEnum.True
    End Sub

    ''' <summary>
    ''' Saves a stock-in. The current row needs a product number and a quantity; it is then saved
    ''' and locked, and the product's 库存数量 is set to the after-quantity computed by the quantity
    ''' handler. For example, stock 20 plus 5 in gives 25. The product change is not saved here.
    ''' </summary>
    Public Sub Click_4096162c(ByVal e As Foxtable.ControlEventArgs)
        If Tables("入库信息").Current.IsNull("商品货号") Then
            MessageBox.Show("商品货号不能为空!")
            Exit Sub
        ElseIf Tables("入库信息").Current.IsNull("新入库数量") Then
            MessageBox.Show("入库数量不能为空!")
            Exit Sub
        Else
            Dim stnumber As String
            Dim drnew As DataRow
            Tables("入库信息").Current.Save()
            Tables("入库信息").Current.Locked = True
            stnumber = e.Form.Controls("TextBox2").value
            drnew = DataTables("商品资料").Find("商品货号 = " & stnumber)
            drnew("库存数量") = e.Form.Controls("TextBox4").value
            Forms("入库信息").Close()
        End If

    End Sub

    ''' <summary>
    ''' Saves the current service row and locks it until an edit button unlocks it.
    ''' </summary>
    Public Sub Click_409c6d5b(ByVal e As Foxtable.ControlEventArgs)
        If Tables("服务资料").Rows.Count > 0 Then
            Tables("服务资料").Current.Save()
            Tables("服务资料").Current.Locked = True
        End If
    End Sub

    Public Sub Click_45e6dfaa(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Every 商品资料 row gets the same 库存下限 from TextBox2, including rows hidden by a grid filter.
    ''' Nothing is saved here.
    ''' </summary>
    Public Sub Click_465d2420(ByVal e As Foxtable.ControlEventArgs)
        '遍历表中所有数据行，将TextBox2的值写入到“库存下限”字段中
        Dim dr As DataRow
        For Each dr In GlobalProperties.DataTables("商品资料").DataRows
            dr("库存下限") = e.Form.Controls("TextBox2").value
        Next
    End Sub

    ''' <summary>
    ''' Unlocks the current member before the entry form opens, so the form can edit it; the form's
    ''' save button locks it again.
    ''' </summary>
    Public Sub Click_477b8ac6(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            Tables("会员信息").Current.Locked = False
            Forms("添加会员信息").Open()
        End If
    End Sub

    ''' <summary>
    ''' Makes the name, stock and after-quantity boxes read-only, the same way as the other stock
    ''' form's load handler.
    ''' </summary>
    Public Sub AfterLoad_483d59c9(ByVal e As Foxtable.FormEventArgs)
        Dim txtName As WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim txtCount As WinForm.TextBox = e.Form.Controls("TextBox3")
        Dim txtNumber As WinForm.TextBox = e.Form.Controls("TextBox4")
        txtName.ReadOnly = BooleanEnum.True
        txtCount.ReadOnly = BooleanEnum.True
        txtNumber.ReadOnly = BooleanEnum.True
    End Sub

    ''' <summary>
    ''' Recharge card lookup. It shows the member's name, phone, balance, remaining count and
    ''' points, links the recharge row to the member through 客户ID, and moves focus to the amount
    ''' box. An unknown card clears and refocuses TextBox1 before the message.
    ''' </summary>
    Public Sub ValueChanged_48b36d0c(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim stBill As String
        Dim rowCurrent As Row
        stBill = e.Sender.value
        rowCurrent = Tables("会员充值").Current
        drNewData = DataTables("会员信息").Find("[会员卡号]  = '" & stBill & "'")
        If drNewData IsNot Nothing Then
            e.Form.Controls("TextBox2").value = drNewData("姓名")
            e.Form.Controls("TextBox4").value = drNewData("手机号")
            e.Form.Controls("TextBox6").value = drNewData("余额")
            e.Form.Controls("TextBox7").value = drNewData("余次")
            e.Form.Controls("TextBox5").value = drNewData("积分")
            rowCurrent.Item("客户ID") = drNewData("客户ID")
            e.Form.Controls("NumericComboBox1").Select()
        Else
            e.Form.Controls("TextBox1").value = Nothing
            e.Form.Controls("textbox1").Select()
            MessageBox.Show("会员卡号错误请核对后重新输入!")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Product search on the field chosen in ComboBox1. An empty text switches filtering off, and a
    ''' choice outside the four cases changes nothing.
    ''' </summary>
    Public Sub Click_4b111de0(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "商品货号"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "商品货号 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "商品名称"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "商品名称 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "商品类型"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "商品类型 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "主条码"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "主条码 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
        End Select
        If stFilter > "" Then
            Tables("商品资料").Filter = stFilter
        End If
    End Sub

    ''' <summary>
    ''' Second button for the same new stock-out row and form.
    ''' </summary>
    Public Sub Click_4d02bd81(ByVal e As Foxtable.ControlEventArgs)
        Tables("出库信息").AddNew()

        Forms("出库信息").Open()
    End Sub

    ''' <summary>
    ''' Sets the current supplier's 往来状态 to 冻结, or only shows a message if it is already frozen.
    ''' </summary>
    Public Sub Click_4df61e61(ByVal e As Foxtable.ControlEventArgs)
        If Tables("供应商信息").Rows.Count > 0 Then
            If Tables("供应商信息").Current.Item("往来状态") = "冻结" Then
                MessageBox.Show("该供应商已经冻结!")
            Else
                Tables("供应商信息").Current.Item("往来状态") = "冻结"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a blank product row, which the entry form then edits as the current row.
    ''' </summary>
    Public Sub Click_5140057d(ByVal e As Foxtable.ControlEventArgs)
        Tables("商品资料").AddNew()
        Forms("添加商品资料").Open()
    End Sub

    Public Sub Click_549bf304(ByVal e As Foxtable.ControlEventArgs)
        Forms("手工费设置").Close()
    End Sub

    ''' <summary>
    ''' Cancel on the validity-extension form rejects the current member's unsaved edits, including
    ''' a 有效期 set by the extension button.
    ''' </summary>
    Public Sub Click_54f9ee3b(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员信息").Current.Reject()
        Forms("有效期延长").Close()

    End Sub

    ''' <summary>
    ''' Sets the current member's 卡状态 to 正常, or only shows a message if it is already so.
    ''' </summary>
    Public Sub Click_56f87589(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            If Tables("会员信息").Current.Item("卡状态") = "正常" Then
                MessageBox.Show("该会员已经激活!")
            Else
                Tables("会员信息").Current.Item("卡状态") = "正常"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlocks the current card row so it can be edited in the grid.
    ''' </summary>
    Public Sub Click_5a822b93(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员卡信息").Rows.Count > 0 Then
            Tables("会员卡信息").Current.Locked = False
        End If

    End Sub

    ''' <summary>
    ''' Card search handles only 会员卡名称; any other choice leaves stFilter unset, and the grid is not
    ''' changed.
    ''' </summary>
    Public Sub Click_5abbf6ef(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "会员卡名称"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "会员卡名称 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("会员卡信息").ApplyFilter = False
                End If
        End Select

        If stFilter > "" Then
            Tables("会员卡信息").Filter = stFilter
        End If

    End Sub

    ''' <summary>
    ''' Saves the current member, locks it and closes the validity-extension form.
    ''' </summary>
    Public Sub Click_5b372ed6(ByVal e As Foxtable.ControlEventArgs)
        '保存数据
        Tables("会员信息").Current.Save()
        Tables("会员信息").Current.Locked = True
        Forms("有效期延长").Close()
    End Sub

    ''' <summary>
    ''' Gate before checkout; nothing happens while the amount due in TextBox12 is empty. With a
    ''' card in TextBox14 and TextBox11 empty, the card must exist, 有效期 must be today or later, and
    ''' 余额 must cover the amount due. Every other combination opens checkout directly. For example,
    ''' 120 due against a balance of 100 shows the insufficient-balance message.
    ''' </summary>
    Public Sub Click_5ff53d16(ByVal e As Foxtable.ControlEventArgs)
        Dim stMoney, stNumbers, stNew As String
        stMoney = e.Form.Controls("TextBox12").value
        stNumbers = e.Form.Controls("TextBox14").value
        stNew = e.Form.Controls("TextBox11").value
        If stMoney IsNot Nothing Then
            If stNew Is Nothing Then
                If stNumbers IsNot Nothing Then

                    Dim drNew As DataRow
                    drNew = DataTables("会员信息").Find("[会员卡号]  = '" & stNumbers & "'")
                    If drNew Is Nothing Then
                        MessageBox.Show("会员卡号错误请核对后重新输入!")
                        Exit Sub
                    End If
                    If drNew("有效期") >= Today Then
                        If drNew("余额") >= stMoney Then
                            Forms("结账窗口").Open()
                        Else
                            MessageBox.Show("会员余额不足,请充值或补添现金!")
                            Exit Sub
                        End If
                    Else
                        MessageBox.Show("会员卡有效期已过期!")
                        Exit Sub
                    End If
                Else
                    Forms("结账窗口").Open()
                End If
            Else
                Forms("结账窗口").Open()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a blank member row for the entry form; its save button requires 会员卡号, 折扣 and 姓名.
    ''' </summary>
    Public Sub Click_61e598ca(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员信息").AddNew()
        Forms("添加会员信息").Open()
    End Sub

    ''' <summary>
    ''' Adds a supplier row straight into the grid; no entry form is opened.
    ''' </summary>
    Public Sub Click_63ace940(ByVal e As Foxtable.ControlEventArgs)
        Tables("供应商信息").AddNew()
    End Sub

    ''' <summary>
    ''' Unlocks the current supplier so it can be edited in the grid.
    ''' </summary>
    Public Sub Click_66463d45(ByVal e As Foxtable.ControlEventArgs)
        If Tables("供应商信息").Rows.Count > 0 Then
            Tables("供应商信息").Current.Locked = False
        End If

    End Sub

    ''' <summary>
    ''' Unlocks the current member so it can be deleted; the deletion is not saved here.
    ''' </summary>
    Public Sub Click_666b3904(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            Tables("会员信息").Current.Locked = False
            Tables("会员信息").Current.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the group list from the distinct 选择分组 values in 会员信息 each time the combo gets
    ''' focus.
    ''' </summary>
    Public Sub Enter_67a33936(ByVal e As Foxtable.ControlEventArgs)
        Dim cboItem As WinForm.ComboBox
        cboItem = e.Form.Controls("ComboBox2")
        cboItem.ComboList = DataTables("会员信息").GetComboListString("选择分组")
    End Sub

    ''' <summary>
    ''' Rebuilds the product type list from the distinct 商品类型 values each time the combo gets focus.
    ''' </summary>
    Public Sub Enter_68527614(ByVal e As Foxtable.ControlEventArgs)
        Dim cboItem As WinForm.ComboBox
        cboItem = e.Form.Controls("ComboBox1")
        cboItem.ComboList = DataTables("商品资料").GetComboListString("商品类型")
    End Sub

    ''' <summary>
    ''' Unlocks the current member, then makes the five display boxes of this form read-only.
    ''' </summary>
    Public Sub AfterLoad_6c25b93a(ByVal e As Foxtable.FormEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then Tables("会员信息").Current.Locked = False
        Dim txtNewName, txtOldNumber, txtNewNumber, txtNewCount As WinForm.TextBox
        Dim txtOldName As WinForm.TextBox
        txtOldName = e.Form.Controls("TextBox2")
        txtNewNumber = e.Form.Controls("TextBox4")
        txtOldNumber = e.Form.Controls("TextBox6")
        txtNewCount = e.Form.Controls("TextBox7")
        txtNewName = e.Form.Controls("TextBox5")
        txtOldName.ReadOnly = BooleanEnum.True
        txtOldNumber.ReadOnly = BooleanEnum.True
        txtNewNumber.ReadOnly = BooleanEnum.True
        txtNewCount.ReadOnly = BooleanEnum.True
        txtNewName.ReadOnly = BooleanEnum.True
    End Sub

    ''' <summary>
    ''' Unlocks the current member before opening the member entry form for editing.
    ''' </summary>
    Public Sub Click_6d0e74f0(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            Tables("会员信息").Current.Locked = False
            Forms("添加会员信息").Open()
        End If
    End Sub


    ''' <summary>
    ''' Loading this form closes the 添加商品 form.
    ''' </summary>
    Public Sub AfterLoad_6f9a7e60(ByVal e As Foxtable.FormEventArgs)
        Forms("添加商品").Close()
    End Sub

    ''' <summary>
    ''' Member search with the same rules as the other member search button: an exact match on the
    ''' chosen field, or no filter at all when the text is empty.
    ''' </summary>
    Public Sub Click_74a6a691(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "会员卡号"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "会员卡号 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("会员信息").ApplyFilter = False
                End If
            Case "姓名"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "姓名 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("会员信息").ApplyFilter = False
                End If
            Case "手机号"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "手机号 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("会员信息").ApplyFilter = False
                End If
        End Select
        If stFilter > "" Then
            Tables("会员信息").Filter = stFilter
        End If
    End Sub

    ''' <summary>
    ''' Unlocks the current employee so it can be deleted; the deletion is not saved here.
    ''' </summary>
    Public Sub Click_776da079(ByVal e As Foxtable.ControlEventArgs)
        If Tables("员工信息").Rows.Count > 0 Then
            Tables("员工信息").Current.Locked = False
            Tables("员工信息").Current.Delete()
        End If

    End Sub

    ''' <summary>
    ''' Saves a card change. The current member must have a 会员卡号; the row is then saved, locked and
    ''' the form closed.
    ''' </summary>
    Public Sub Click_78aa2585(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Current.IsNull("会员卡号") Then
            MessageBox.Show("会员卡号不能为空!")
            Exit Sub
        Else
            Tables("会员信息").Current.Save()
            Tables("会员信息").Current.Locked = True
            Forms("会员换卡").Close()
        End If

    End Sub

    ''' <summary>
    ''' Opens the commission-rate form only when products exist.
    ''' </summary>
    Public Sub Click_7aaf7fed(ByVal e As Foxtable.ControlEventArgs)
        If Tables("商品资料").Rows.Count > 0 Then
            Forms("提成比率").Open()
        End If
    End Sub

    ''' <summary>
    ''' Unlocks the current member so it can be deleted; the deletion is not saved here.
    ''' </summary>
    Public Sub Click_7c5137fe(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            Tables("会员信息").Current.Locked = False
            Tables("会员信息").Current.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Cancel on the points-redemption form rejects the current 会员充值 row, the same table the
    ''' redemption writes to.
    ''' </summary>
    Public Sub Click_7d27be55(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员充值").Current.Reject()
        Forms("积分兑换").Close()
    End Sub

    ''' <summary>
    ''' Every 服务资料 row gets the same 手工费 from TextBox2, including rows hidden by a grid filter.
    ''' </summary>
    Public Sub Click_7df5db9c(ByVal e As Foxtable.ControlEventArgs)
        '遍历表中所有数据行，将TextBox2的值写入到“手工费”字段中
        Dim dr As DataRow
        For Each dr In GlobalProperties.DataTables("服务资料").DataRows
            dr("手工费") = e.Form.Controls("TextBox2").value
        Next
    End Sub

    ''' <summary>
    ''' Adds a card row straight into the grid.
    ''' </summary>
    Public Sub Click_84939585(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员卡信息").AddNew()

    End Sub

    ''' <summary>
    ''' Low-stock filter: it shows products whose 库存数量 is at or below the number entered; for
    ''' example, 5 lists every product with 5 or fewer in stock. The number is quoted, so the filter
    ''' engine converts it to the column's type. An empty box switches filtering off.
    ''' </summary>
    Public Sub Click_850ecc21(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        If e.Form.Controls("NumericComboBox1").Value IsNot Nothing Then
            stFilter = "库存数量 <= '" & e.Form.Controls("NumericComboBox1").Value & "'"
        Else
            Tables("库存提醒_Table1").ApplyFilter = False
        End If
        If stFilter > "" Then
            Tables("库存提醒_Table1").Filter = stFilter
        End If
    End Sub

    ''' <summary>
    ''' Adds a blank product row and opens the entry form on it.
    ''' </summary>
    Public Sub Click_89f667a6(ByVal e As Foxtable.ControlEventArgs)
        Tables("商品资料").AddNew()
        Forms("添加商品资料").Open()
    End Sub

    Public Sub Click_8b151976(ByVal e As Foxtable.ControlEventArgs)
        Forms("结账窗口").Close()
    End Sub

    ''' <summary>
    ''' Pressing Button1 on load runs that button's Click handler, so the form opens already showing
    ''' its results.
    ''' </summary>
    Public Sub AfterLoad_8c2cfed3(ByVal e As Foxtable.FormEventArgs)
        Dim btnSearch As WinForm.Button
        btnSearch = e.Form.Controls("Button1")
        btnSearch.PerformClick()
    End Sub

    ''' <summary>
    ''' Unlocks the current employee before opening the entry form for editing.
    ''' </summary>
    Public Sub Click_8c7728ad(ByVal e As Foxtable.ControlEventArgs)
        If Tables("员工信息").Rows.Count > 0 Then
            Tables("员工信息").Current.Locked = False
            Forms("添加员工信息").Open()
        End If
    End Sub

    ''' <summary>
    ''' Adds a recharge row without setting 充值日期, unlike the two other recharge buttons.
    ''' </summary>
    Public Sub Click_8ce046c3(ByVal e As Foxtable.ControlEventArgs)
        Tables("会员充值").AddNew()
        Forms("会员充值").Open()
    End Sub

    ''' <summary>
    ''' Product search with the same four fields and the same empty-text rule as the other product
    ''' search button.
    ''' </summary>
    Public Sub Click_8e54c547(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "商品货号"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "商品货号 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "商品名称"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "商品名称 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "商品类型"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "商品类型 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
            Case "主条码"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "主条码 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("商品资料").ApplyFilter = False
                End If
        End Select
        If stFilter > "" Then
            Tables("商品资料").Filter = stFilter
        End If
    End Sub

    ''' <summary>
    ''' Daily summary. 客户消费 is grouped by 消费日期 with 成本额 summed, 客户消费单 is grouped by the same date
    ''' with card and cash takings summed, the two sources are joined on 消费日期, and the result is
    ''' bound to 窗口1_Table1. For example, card 300, cash 200 and cost 350 give 销售额 500 and 利润 150.
    ''' </summary>
    Public Sub Click_957573ae(ByVal e As Foxtable.ControlEventArgs)
        Dim tbgrp1 As Foxtable.GroupTableBuilder
        Dim tbgrp2 As Foxtable.GroupTableBuilder

        tbgrp1 = New Foxtable.GroupTableBuilder("统计表1", Foxtable.GlobalProperties.DataTables("客户消费"))

        tbgrp1.Groups.AddDef("消费日期") '可以设定分组的方式，这里按天

        tbgrp1.Totals.AddDef("成本额", "成本额")

        '从表构建中取得数据源
        Dim source1 As Foxtable.fxDataSource = tbgrp1.BuildDataSource


        ' The second builder works on the bill table, whose rows carry the payment split written
        ' by checkout.
        tbgrp2 = New Foxtable.GroupTableBuilder("统计表2", Foxtable.GlobalProperties.DataTables("客户消费单"))

        tbgrp2.Groups.AddDef("消费日期")  '可以设定分组的方式，这里按天
        tbgrp2.Totals.AddDef("卡扣金额", "销售_卡扣")  ' 卡扣销售额
        tbgrp2.Totals.AddDef("实收现金", "销售_现金")

        '从表构建中取得数据源
        Dim source2 As Foxtable.fxDataSource = tbgrp2.BuildDataSource

        '组合两个数据源
        '给数据源指定一个标识列
        source1.Combine("消费日期", source2, "消费日期")

        ' 将数据源赋给窗口中的表，这里将窗口中“窗口1_Table1”表的数据源赋值
        Tables("窗口1_Table1").DataSource = source1

        ' 为组合后的表添加表达式列
        With Foxtable.GlobalProperties.DataTables("窗口1_Table1").DataCols
            ' Expression columns are evaluated by the data table from the combined columns, so
            ' they follow the totals without further code.
            .Add("销售_销售额", GetType(Single), "[销售_卡扣]+[销售_现金]")
            .Add("利润", GetType(Single), "[销售_卡扣]+[销售_现金]-[成本额]")
        End With
    End Sub

    ''' <summary>
    ''' Opens the read-only member view.
    ''' </summary>
    Public Sub Click_9ca3ed56(ByVal e As Foxtable.ControlEventArgs)
        Forms("查看会员信息").Open()
    End Sub

    ''' <summary>
    ''' Unlocks the current member and makes TextBox1 read-only; both steps are skipped when the
    ''' grid is empty.
    ''' </summary>
    Public Sub AfterLoad_9d38e9cf(ByVal e As Foxtable.FormEventArgs)
        If Tables("会员信息").Rows.Count > 0 Then
            Tables("会员信息").Current.Locked = False
            Dim num As WinForm.TextBox
            num = e.Form.Controls("TextBox1")
            num.ReadOnly = BooleanEnum.True
        End If

    End Sub

    Public Sub AfterLoad_9e0a2080(ByVal e As Foxtable.FormEventArgs)
        ' Loading this form closes the 查看会员信息 form.
        Forms("查看会员信息").Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the post list from the distinct 选择岗位 values in 员工信息 each time the combo gets focus.
    ''' </summary>
    Public Sub Enter_a04bfb46(ByVal e As Foxtable.ControlEventArgs)
        Dim cboItem As WinForm.ComboBox
        cboItem = e.Form.Controls("ComboBox4")
        cboItem.ComboList = DataTables("员工信息").GetComboListString("选择岗位")
    End Sub

    ''' <summary>
    ''' Cancel on the stock-out form rejects pending changes on both the current stock-out row and
    ''' the row that is current in the product grid.
    ''' </summary>
    Public Sub Click_a127e77d(ByVal e As Foxtable.ControlEventArgs)
        Tables("出库信息").Current.Reject()
        Tables("商品资料").Current.Reject()
        Forms("出库信息").Close()
    End Sub

    Public Sub AfterLoad_a1359238(ByVal e As Foxtable.FormEventArgs)
        ' Loading this form closes the 添加商品 form.
        Forms("添加商品").Close()
    End Sub

    ''' <summary>
    ''' Employee search on 姓名 or 手机号 with an exact match; an empty text switches filtering off.
    ''' </summary>
    Public Sub Click_a1c0343c(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "姓名"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "姓名 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("员工信息").ApplyFilter = False
                End If
            Case "手机号"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "手机号 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("员工信息").ApplyFilter = False
                End If
        End Select
        If stFilter > "" Then
            Tables("员工信息").Filter = stFilter
        End If
    End Sub

    Public Sub AfterLoad_a203ab8b(ByVal e As Foxtable.FormEventArgs)
        ' Loading this form closes the 商品资料 form.
        Forms("商品资料").Close()
    End Sub

    Public Sub Click_a52054c1(ByVal e As Foxtable.ControlEventArgs)
        ' Adds a service row straight into the grid.
        Tables("服务资料").AddNew()

    End Sub

    Public Sub Click_a657825c(ByVal e As Foxtable.ControlEventArgs)
        ' The fixed protocol address is passed to Process.Start, so whichever program is
        ' registered for that scheme handles it.
        System.Diagnostics.Process.Start("tencent://Message/?Uin=123456789 websiteName=q-zone.qq.com&Menu=yes")
    End Sub

    ''' <summary>
    ''' The employee save button requires 姓名 and 手机号 before it saves, locks and closes.
    ''' </summary>
    Public Sub Click_a8981735(ByVal e As Foxtable.ControlEventArgs)
        '检查必填字段
        If Tables("员工信息").Current.IsNull("姓名") Then
            MessageBox.Show("姓名不能为空!")
            Exit Sub
        ElseIf Tables("员工信息").Current.IsNull("手机号") Then
            MessageBox.Show("手机号不能为空!")
            Exit Sub
        Else
            '保存数据
            Tables("员工信息").Current.Save()
            Tables("员工信息").Current.Locked = True
            Forms("添加员工信息").Close()
        End If
    End Sub

    Public Sub Click_a9d408e0(ByVal e As Foxtable.ControlEventArgs)
        ' Cancel on the product form rejects the current product, which also discards a row just
        ' added by an add button.
        Tables("商品资料").Current.Reject()
        Forms("添加商品资料").Close()
    End Sub

    Public Sub Click_ab538634(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the handwork-fee form only when 服务资料 has rows.
        If Tables("服务资料").Rows.Count > 0 Then
            Forms("手工费设置").Open()
        End If
    End Sub

    ''' <summary>
    ''' Confirm-password check: if the confirmation differs from the first entry, it is cleared and
    ''' refocused. Because of Option Compare Text, entries that differ only in letter case count as
    ''' equal.
    ''' </summary>
    Public Sub ValueChanged_ac752187(ByVal e As Foxtable.ControlEventArgs)
        Dim stNewPAS As String
        Dim stPAS As String
        stNewPAS = e.Form.Controls("TextBox13").value
        stPAS = e.Form.Controls("TextBox12").value
        If stNewPAS <> stPAS Then
            e.Form.Controls("TextBox13").value = Nothing
            e.Form.Controls("textbox13").Select()
            MessageBox.Show("密码输入不一致,请重新输入!")
            Exit Sub
        End If
    End Sub

    Public Sub Click_b0af04b0(ByVal e As Foxtable.ControlEventArgs)
        ' Unlocks the current product so it can be deleted; the deletion is not saved here.
        If Tables("商品资料").Rows.Count > 0 Then
            Tables("商品资料").Current.Locked = False
            Tables("商品资料").Current.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Saves a product only when 商品货号, 商品类型, 商品品牌 and 商品名称 are all filled. The first empty field
    ''' found stops the save with its own message.
    ''' </summary>
    Public Sub Click_b3a9cc29(ByVal e As Foxtable.ControlEventArgs)
        '保存数据
        '检查必填字段
        If Tables("商品资料").Current.IsNull("商品货号") Then
            MessageBox.Show("商品货号不能为空!")
            Exit Sub
        ElseIf Tables("商品资料").Current.IsNull("商品类型") Then
            MessageBox.Show("商品类型不能为空!")
            Exit Sub
        ElseIf Tables("商品资料").Current.IsNull("商品品牌") Then
            MessageBox.Show("商品品牌不能为空!")
            Exit Sub
        ElseIf Tables("商品资料").Current.IsNull("商品名称") Then
            MessageBox.Show("商品名称不能为空!")
            Exit Sub
        Else
            Tables("商品资料").Current.Save()
            Tables("商品资料").Current.Locked = True
            Forms("添加商品资料").Close()
        End If

    End Sub

    Public Sub AfterLoad_b4c25a6f(ByVal e As Foxtable.FormEventArgs)
        ' Loading this form closes the 查看会员信息 form.
        Forms("查看会员信息").Close()

    End Sub

    Public Sub Click_b634c58c(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the password-change form, whose handlers check the old password and the
        ' confirmation.
        Forms("密码修改").Open()
    End Sub

    Public Sub Click_b75e0973(ByVal e As Foxtable.ControlEventArgs)
        ' Unlocks the current service so it can be deleted; the deletion is not saved here.
        If Tables("服务资料").Rows.Count > 0 Then
            Tables("服务资料").Current.Locked = False
            Tables("服务资料").Current.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Saves a stock-out. It needs a product number and a quantity, saves and locks the row, then
    ''' sets the product's 库存数量 to the after-quantity; for example, 20 in stock minus 5 out gives
    ''' 15. The product change is not saved here.
    ''' </summary>
    Public Sub Click_bb6d0504(ByVal e As Foxtable.ControlEventArgs)
        If Tables("出库信息").Current.IsNull("商品货号") Then
            MessageBox.Show("商品货号不能为空!")
            Exit Sub
        ElseIf Tables("出库信息").Current.IsNull("出库数量") Then
            MessageBox.Show("出库数量不能为空!")
            Exit Sub
        Else
            Dim stnumber As String
            Dim drnew As DataRow
            Tables("出库信息").Current.Save()
            Tables("出库信息").Current.Locked = True
            stnumber = e.Form.Controls("TextBox2").value
            drnew = DataTables("商品资料").Find("商品货号 = " & stnumber)
            drnew("库存数量") = e.Form.Controls("TextBox4").value
            Forms("出库信息").Close()
        End If
    End Sub

    ''' <summary>
    ''' Every 商品资料 row gets the same 提成比率 from TextBox1, including rows hidden by a grid filter.
    ''' </summary>
    Public Sub Click_beefaedd(ByVal e As Foxtable.ControlEventArgs)
        '遍历表中所有数据行，将TextBox1的值写入到“提成比率”字段中
        Dim dr As DataRow
        For Each dr In GlobalProperties.DataTables("商品资料").DataRows
            dr("提成比率") = e.Form.Controls("TextBox1").value
        Next
    End Sub

    ''' <summary>
    ''' Saves a member only when 会员卡号, 折扣 and 姓名 are filled; the first empty field stops the save
    ''' with its message.
    ''' </summary>
    Public Sub Click_c3480d24(ByVal e As Foxtable.ControlEventArgs)
        '检查必输项
        '会员卡号，折扣，姓名
        If Tables("会员信息").Current.IsNull("会员卡号") Then
            MessageBox.Show("会员卡号不能为空!")
            Exit Sub
        ElseIf Tables("会员信息").Current.IsNull("折扣") Then
            MessageBox.Show("折扣不能为空!")
            Exit Sub
        ElseIf Tables("会员信息").Current.IsNull("姓名") Then
            MessageBox.Show("姓名不能为空!")
            Exit Sub
        Else
            '保存数据
            Tables("会员信息").Current.Save()
            Tables("会员信息").Current.Locked = True
            Forms("添加会员信息").Close()
        End If
    End Sub

    ''' <summary>
    ''' Supplier search on name, contact or phone with an exact match; an empty text switches
    ''' filtering off.
    ''' </summary>
    Public Sub Click_c4bab039(ByVal e As Foxtable.ControlEventArgs)
        Dim stFilter As String
        Dim stItem As String
        stItem = e.Form.Controls("ComboBox1").value
        Select Case stItem
            Case "供应商名称"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "供应商名称 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("供应商信息").ApplyFilter = False
                End If
            Case "联系人"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "联系人 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("供应商信息").ApplyFilter = False
                End If
            Case "联系电话"
                If e.Form.Controls("TextBox1").Value IsNot Nothing Then
                    stFilter = "联系电话 = '" & e.Form.Controls("TextBox1").Value & "'"
                Else
                    Tables("供应商信息").ApplyFilter = False
                End If
        End Select
        If stFilter > "" Then
            Tables("供应商信息").Filter = stFilter
        End If
    End Sub

    Public Sub Click_c7d6a57d(ByVal e As Foxtable.ControlEventArgs)
        If Tables("商品资料").Rows.Count > 0 Then
            ' Opens the commission-rate form only when products exist.
            Forms("提成比率").Open()
        End If
    End Sub

    Public Sub Click_cdb27910(ByVal e As Foxtable.ControlEventArgs)
        If Tables("会员卡信息").Rows.Count > 0 Then
            ' Saves the current card row and locks it until the edit button unlocks it.
            Tables("会员卡信息").Current.Save()
            Tables("会员卡信息").Current.Locked = True
        End If

    End Sub

    ''' <summary>
    ''' Same confirm-password check as the other form, applied to TextBox3 and TextBox4, and
    ''' likewise blind to letter case.
    ''' </summary>
    Public Sub ValueChanged_cf8c7ddb(ByVal e As Foxtable.ControlEventArgs)
        Dim stNewPAS As String
        Dim stPAS As String
        stNewPAS = e.Form.Controls("TextBox3").value
        stPAS = e.Form.Controls("TextBox4").value
        If stNewPAS <> stPAS Then
            e.Form.Controls("TextBox4").value = Nothing
            e.Form.Controls("textbox4").Select()
            MessageBox.Show("密码输入不一致,请重新输入!")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Stock-out quantity entry. The after-quantity is the row's 出库前数量 minus the quantity, and the
    ''' amount is the quantity times 成本价格; for example, 20 minus 5 gives 15, and 5 at a cost of 4
    ''' gives 20. The values are copied onto the current row even when the product is not found.
    ''' </summary>
    Public Sub ValueChanged_cfe5c513(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim rowCurrent As Row
        Dim intNewData As Single
        intNewData = e.Sender.value
        rowCurrent = Tables("出库信息").Current
        Dim stBill As String
        stBill = e.Form.Controls("TextBox2").value
        drNewData = DataTables("商品资料").Find("商品货号 = " & stBill)
        If drNewData IsNot Nothing Then
            e.Form.Controls("TextBox4").value = rowCurrent.Item("出库前数量") - intNewData
            e.Form.Controls("NumericComboBox2").value = intNewData * drNewData("成本价格")
        End If
        '20120418 记录出库后数量
        rowCurrent.Item("出库后数量") = e.Form.Controls("TextBox4").value
        rowCurrent.Item("金额") = e.Form.Controls("NumericComboBox2").value
        rowCurrent.Item("出库数量") = e.sender.value
    End Sub

    Public Sub Click_d45521f8(ByVal e As Foxtable.ControlEventArgs)
        ' Cancel on the stock-in form rejects pending changes on the current stock-in row and on
        ' the row that is current in the product grid.
        Tables("入库信息").Current.Reject()
        Tables("商品资料").Current.Reject()
        Forms("入库信息").Close()
    End Sub

    ''' <summary>
    ''' Birthday reminder. Each member's birthday is moved into this year, or into next year if it
    ''' has already passed. It counts when it falls between today and today plus N days, both
    ''' inclusive. For example, with N = 7 and today the 10th, a birthday on the 15th counts, while
    ''' one on the 5th moves to next year and does not. The matches filter 生日提醒_Table1 by _Identify.
    ''' </summary>
    Public Sub Click_d5802ce9(ByVal e As Foxtable.ControlEventArgs)
        Dim intBirthdayNum As Integer
        Dim stSend As String
        Dim stBirthdayNames As String
        Dim intDays As Integer = e.Form.Controls("NumericComboBox1").value
        Dim dtBirthday As Date
        For Each dr As DataRow In DataTables("会员信息").DataRows
            dtBirthday = dr("生日")
            ' DateSerial rolls an invalid day forward, so a birthday on 29 February becomes 1
            ' March in a non-leap year.
            dtBirthday = DateSerial(Date.Today.Year, dtBirthday.Month, dtBirthday.Day)
            ' The IsNull test stops rows without a birthday from being shifted a year.
            If dtBirthday < Date.Today AndAlso Not dr.IsNull("生日") Then dtBirthday = dtBirthday.AddYears(1)
            If Date.Today.AddDays(intDays) >= dtBirthday And dtBirthday >= Date.Today Then
                intBirthdayNum += 1
                stSend &= ("," & dr("_Identify"))
                stBirthdayNames &= ("," & dr("姓名"))
            End If
        Next
        If intBirthdayNum > 0 Then
            ' Each match was added with a leading comma, so the commas are trimmed; for example,
            ' ",3,8" becomes "3,8" inside In (...).
            Tables("生日提醒_Table1").Filter = "[_Identify] In (" & stSend.Trim(",") & ")"
        Else
            MessageBox.Show("没有过生日的人")
        End If

    End Sub

    Public Sub ValueChanged_d64a8354(ByVal e As Foxtable.ControlEventArgs)
        ' Stock-in product lookup. It mirrors the stock-out lookup but records 入库前数量, then moves
        ' focus to the quantity box.
        Dim drNewData As DataRow
        Dim rowCurrent As Row
        Dim stBill As String
        stBill = e.Sender.value
        rowCurrent = Tables("入库信息").Current
        drNewData = DataTables("商品资料").Find("商品货号 = " & stBill)
        If drNewData IsNot Nothing Then
            e.Form.Controls("TextBox3").value = drNewData("库存数量")
            e.Form.Controls("TextBox1").value = drNewData("商品名称")
            '20120418 记录入库前数量
            rowCurrent.Item("商品名称") = drNewData("商品名称")
            rowCurrent.Item("入库前数量") = drNewData("库存数量")
            rowCurrent.Item("商品ID") = drNewData("商品ID")
            rowCurrent.Item("商品货号") = drNewData("商品货号")
            '20120407 自动定位到入库数量
            e.Form.Controls("NumericComboBox1").Select()
        Else
            '货号信息
            e.Form.Controls("TextBox2").value = Nothing
            e.Form.Controls("textbox2").Select()
            MessageBox.Show("商品货号错误请核对后重新输入!")
            Exit Sub
        End If
    End Sub

    Public Sub Click_d6f49f52(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the card-change form only when a member row exists.
        If Tables("会员信息").Rows.Count > 0 Then
            Forms("会员换卡").Open()
        End If
    End Sub

    Public Sub Click_d8e7bf50(ByVal e As Foxtable.ControlEventArgs)
        ' Adds a blank member row and opens the member entry form on it.
        Tables("会员信息").AddNew()
        Forms("添加会员信息").Open()
    End Sub

    Public Sub Enter_dcf40f8e(ByVal e As Foxtable.ControlEventArgs)
        ' Rebuilds the brand list from the distinct 商品品牌 values each time the combo gets focus.
        Dim cboItem As WinForm.ComboBox
        cboItem = e.Form.Controls("ComboBox2")
        cboItem.ComboList = DataTables("商品资料").GetComboListString("商品品牌")
    End Sub

    Public Sub Click_df8b5c38(ByVal e As Foxtable.ControlEventArgs)
        ' Sets the current member's 卡状态 to 正常, or only shows a message if it is already so.
        If Tables("会员信息").Rows.Count > 0 Then
            If Tables("会员信息").Current.Item("卡状态") = "正常" Then
                MessageBox.Show("该会员已经激活!")
            Else
                Tables("会员信息").Current.Item("卡状态") = "正常"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Points redemption, which turns points into balance. 充值金额 records the credited amount, 实收金额
    ''' is 0 because no cash is taken, and 增加积分 is stored as a negative number. For example,
    ''' redeeming 200 points for 20 raises 余额 by 20, lowers 积分 by 200 and records 增加积分 as -200.
    ''' Nothing is saved here.
    ''' </summary>
    Public Sub Click_e0267043(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim stCarid As String
        Dim sgAdd As Single
        Dim rowRecharge As Row
        If e.Form.Controls("TextBox1").value Is Nothing Then
            MessageBox.Show("会员卡号不能为空!")
            Exit Sub
        End If
        sgAdd = e.Form.Controls("NumericComboBox1").value
        rowRecharge = Tables("会员充值").Current
        stCarid = e.Form.Controls("TextBox1").value
        drNewData = DataTables("会员信息").Find("[会员卡号]  = '" & stCarid & "'")
        rowRecharge.Item("充值金额") = e.Form.Controls("NumericComboBox1").value
        rowRecharge.Item("实收金额") = 0
        rowRecharge.Item("增加积分") = 0 - e.Form.Controls("NumericComboBox2").value
        drNewData("余额") = sgAdd + e.Form.Controls("TextBox6").value
        drNewData("积分") = e.Form.Controls("TextBox5").value - e.Form.Controls("NumericComboBox2").value
        Forms("积分兑换").Close()
    End Sub

    Public Sub Click_e8a80908(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the handwork-fee form only when 服务资料 has rows.
        If Tables("服务资料").Rows.Count > 0 Then
            Forms("手工费设置").Open()
        End If
    End Sub

    ''' <summary>
    ''' Checkout load. The totals are copied from the 销售前台 header, then the amount due in TextBox4
    ''' is split between card and cash. If the balance covers it, the card pays everything and the
    ''' balance falls by that amount; otherwise the card pays the whole balance and the new balance
    ''' is 0. For example, 120 due against 100 gives a card payment of 100 and a new balance of 0.
    ''' Without a card, both values are 0.
    ''' </summary>
    Public Sub AfterLoad_ee2bec63(ByVal e As Foxtable.FormEventArgs)
        Dim stMemCard As String
        e.Form.Controls("TextBox1").value = Forms("销售前台").Controls("TextBox9").value
        e.Form.Controls("TextBox2").value = Forms("销售前台").Controls("TextBox10").value
        e.Form.Controls("TextBox3").value = Forms("销售前台").Controls("TextBox16").value
        e.Form.Controls("TextBox5").value = Forms("销售前台").Controls("TextBox11").value
        e.Form.Controls("TextBox4").value = Forms("销售前台").Controls("TextBox12").value
        stMemCard = Forms("销售前台").Controls("TextBox14").value
        If stMemCard IsNot Nothing Then
            Dim drMem As DataRow
            drMem = DataTables("会员信息").Find("[会员卡号]  = '" & stMemCard & "'")
            If drMem("余额") >= e.Form.Controls("TextBox4").value Then
                e.Form.Controls("TextBox6").value = drMem("余额") - e.Form.Controls("TextBox4").value
                e.Form.Controls("TextBox7").value = e.Form.Controls("TextBox4").value
            Else
                e.Form.Controls("TextBox6").value = 0
                e.Form.Controls("TextBox7").value = drMem("余额")
            End If
        Else
            e.Form.Controls("TextBox6").value = 0
            e.Form.Controls("TextBox7").value = 0
        End If
        ' Focus goes to the password box, which Click_3ed3970a compares against the member's 确认密码.
        e.Form.Controls("textbox8").Select()
        Dim txtTotal As WinForm.TextBox = e.Form.Controls("TextBox1")
        txtTotal.ReadOnly = BooleanEnum.True
        Dim txtDiscountTotal As WinForm.TextBox = e.Form.Controls("TextBox2")
        txtDiscountTotal.ReadOnly = BooleanEnum.True
        Dim txtMemberTotal As WinForm.TextBox = e.Form.Controls("TextBox3")
        txtMemberTotal.ReadOnly = BooleanEnum.True
        Dim txtCardPay As WinForm.TextBox = e.Form.Controls("TextBox7")
        txtCardPay.ReadOnly = BooleanEnum.True
        Dim txtmpay As WinForm.TextBox = e.Form.Controls("TextBox4")
        txtmpay.ReadOnly = BooleanEnum.True
        Dim txtCash As WinForm.TextBox = e.Form.Controls("TextBox5")
        txtCash.ReadOnly = BooleanEnum.True
        Dim txtBalance As WinForm.TextBox = e.Form.Controls("TextBox6")
        txtBalance.ReadOnly = BooleanEnum.True
        '----------------------------------
    End Sub

    Public Sub Click_f0e7e2f3(ByVal e As Foxtable.ControlEventArgs)
        ' Unlocks the current service so it can be edited in the grid.
        If Tables("服务资料").Rows.Count > 0 Then
            Tables("服务资料").Current.Locked = False
        End If

    End Sub

    Public Sub Click_f3550aed(ByVal e As Foxtable.ControlEventArgs)
        ' Second button for the password-change form.
        Forms("密码修改").Open()
    End Sub

    Public Sub Click_f521acd0(ByVal e As Foxtable.ControlEventArgs)
        ' Cancel on the member entry form rejects the current member, which also discards a row
        ' just added by an add button.
        Tables("会员信息").Current.Reject()
        Forms("添加会员信息").Close()
    End Sub

    Public Sub Click_f543ae1c(ByVal e As Foxtable.ControlEventArgs)
        ' Adds a new stock-in row and opens the form that edits it.
        Tables("入库信息").AddNew()
        Forms("入库信息").Open()
    End Sub

    ''' <summary>
    ''' Clears the open bill. TextBox1 becomes editable, every 客户消费 line with this bill number is
    ''' deleted and the header boxes are blanked. The bill row and its number stay, so scanning
    ''' continues on the same bill. The Find only decides whether DeleteFor is needed.
    ''' </summary>
    Public Sub Click_f6865251(ByVal e As Foxtable.ControlEventArgs)
        Dim stBill As String
        stBill = e.Form.Controls("TextBox15").value
        Dim txtSale As WinForm.TextBox = e.Form.Controls("TextBox1")
        txtSale.ReadOnly = BooleanEnum.False
        Dim drNewData As DataRow
        drNewData = DataTables("客户消费").Find("消费单号 = " & stBill)
        If drNewData IsNot Nothing Then
            DataTables("客户消费").DeleteFor("消费单号 = " & stBill)
        End If
        '--------------会员卡头--------------
        e.Form.Controls("TextBox14").value = Nothing
        e.Form.Controls("TextBox2").value = Nothing
        e.Form.Controls("TextBox3").value = Nothing
        e.Form.Controls("TextBox5").value = Nothing
        e.Form.Controls("TextBox4").value = Nothing
        e.Form.Controls("TextBox7").value = Nothing
        e.Form.Controls("TextBox8").value = Nothing
        e.Form.Controls("TextBox9").value = Nothing
        e.Form.Controls("TextBox10").value = Nothing
        e.Form.Controls("TextBox16").value = Nothing
        e.Form.Controls("TextBox12").value = Nothing
        e.Form.Controls("TextBox11").value = Nothing
        '-----------
    End Sub

    Public Sub Click_f84065ea(ByVal e As Foxtable.ControlEventArgs)
        ' Unlocks the current product so it can be deleted; the deletion is not saved here.
        If Tables("商品资料").Rows.Count > 0 Then
            Tables("商品资料").Current.Locked = False
            Tables("商品资料").Current.Delete()
        End If
    End Sub

    Public Sub Click_fa27a2df(ByVal e As Foxtable.ControlEventArgs)
        ' Sets the current member's 有效期 to a fixed far-off value given as text, which the date
        ' column converts. The extension form's save button stores it.
        Tables("会员信息").Current.Item("有效期") = "2110-01-01"

    End Sub

    Public Sub Click_fabf09c1(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the commission-rate form only when products exist.
        If Tables("商品资料").Rows.Count > 0 Then
            Forms("提成比率").Open()
        End If
    End Sub

    ''' <summary>
    ''' Card lookup for the points-redemption form, with the same box layout as the recharge lookup.
    ''' It links the current 会员充值 row to the member by 客户ID.
    ''' </summary>
    Public Sub ValueChanged_fc0483bc(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim stBill As String
        Dim rowCurrent As Row
        stBill = e.Sender.value
        rowCurrent = Tables("会员充值").Current
        drNewData = DataTables("会员信息").Find("[会员卡号]  = '" & stBill & "'")
        If drNewData IsNot Nothing Then
            e.Form.Controls("TextBox2").value = drNewData("姓名")
            e.Form.Controls("TextBox4").value = drNewData("手机号")
            e.Form.Controls("TextBox6").value = drNewData("余额")
            e.Form.Controls("TextBox7").value = drNewData("余次")
            e.Form.Controls("TextBox5").value = drNewData("积分")
            rowCurrent.Item("客户ID") = drNewData("客户ID")
            e.Form.Controls("NumericComboBox1").Select()
        Else
            e.Form.Controls("TextBox1").value = Nothing
            e.Form.Controls("textbox1").Select()
            MessageBox.Show("会员卡号错误请核对后重新输入!")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Password change. It finds the member by card, requires the old password to match 确认密码 (blind
    ''' to letter case), then sets 消费密码 and 确认密码 from the two new boxes. Those boxes were already
    ''' checked against each other by the confirm handler. Nothing is saved here.
    ''' </summary>
    Public Sub Click_fc71ddaa(ByVal e As Foxtable.ControlEventArgs)
        Dim drNewData As DataRow
        Dim stCardNumber As String
        stCardNumber = e.Form.Controls("TextBox1").value
        drNewData = DataTables("会员信息").Find("[会员卡号]  = '" & stCardNumber & "'")
        If drNewData Is Nothing Then
            MessageBox.Show("会员卡号错误请核对后重新输入!")
            Exit Sub
        End If
        If drNewData("确认密码") = e.Form.Controls("TextBox2").value Then
            drNewData("消费密码") = e.Form.Controls("TextBox3").value
            drNewData("确认密码") = e.Form.Controls("TextBox4").value
            Forms("密码修改").Close()
        Else
            e.Form.Controls("TextBox2").value = Nothing
            e.Form.Controls("textbox2").Select()
            MessageBox.Show("原密码输入不正确,请重新输入!")
            Exit Sub
        End If
    End Sub

    Public Sub Click_fe8c1a48(ByVal e As Foxtable.ControlEventArgs)
        ' Closes the commission-rate form.
        Forms("提成比率").Close()

    End Sub

    Public Sub AfterLoad_ffcd7325(ByVal e As Foxtable.FormEventArgs)

        ' Shows this computer's id next to the registration value stored for it under the same
        ' per-machine key that Click_0c2c82c8 writes.
        e.Form.Controls("TextBox1").Value = GlobalProperties.ComputerId
        e.Form.Controls("TextBox2").Value = ProjectConfig.GetConfigValue("Register" & GlobalProperties.ComputerId, "")
    End Sub

End Module
