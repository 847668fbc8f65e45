' Adds one unit of the current row of "添加商品_Table1" to "客户消费", stamped with the receipt number
' from form "销售前台", then prices it. When TextBox14 holds a card number, its 折扣 comes from "会员信息".
' An unknown card rejects the new row and exits. The "添加商品" form is closed on every exit.
Imports Foxtable

Public Module UserCode

    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        Dim hyxx As String
        hyxx = GlobalProperties.Forms("销售前台").Controls("TextBox14").value
        Dim row1, row2 As Row

        row1 = GlobalProperties.Tables("添加商品_Table1").Current
        If row1 IsNot Nothing Then
            Dim txtSale As WinForm.TextBox = GlobalProperties.Forms("销售前台").Controls("TextBox1")
            txtSale.ReadOnly = Foxtable.BooleanEnum.True
            row2 = GlobalProperties.Tables("客户消费").Rows.AddNew(1)
            row2("消费单号") = GlobalProperties.Forms("销售前台").Controls("TextBox15").value
            row2("商品货号") = row1("商品货号")
            row2("名称") = row1("商品名称")
            row2("消费日期") = Now
            row2("收银员") = GlobalProperties.User.Name
            row2("导购员") = GlobalProperties.User.Name
            row2("数量") = 1
            If hyxx IsNot Nothing Then
                Dim row3 As Foxtable.DataRow
                ' Doubling single quotes keeps the card number a single literal inside the filter
                ' expression.
                row3 = GlobalProperties.DataTables("会员信息").Find("[会员卡号]  = '" & hyxx.Replace("'", "''") & "'")
                If row3 Is Nothing Then
                    ' Reject runs on the row just added, and the pricing below is skipped.
                    row2.Reject()
                    MessageBox.Show("会员卡号错误请核对后重新输入!")
                    GlobalProperties.Forms("添加商品").Close()
                    Exit Sub
                End If
                row2("折扣") = row3("折扣")
                row2("会员卡号") = row3("会员卡号")
                row2("会员单价") = row1("会员价格")
                row2("零售单价") = row1("零售价格")
                row2("价格合计") = row2("零售单价") * 1
                ' Example: 零售单价 10, 折扣 0.9, 商品折扣 0.8 gives 价格合计 10, 会员价合计 7.2 and 打折后合计 8. 商品折扣 is
                ' read from the new row and never set here.
                row2("会员价合计") = row2("零售单价") * 1 * row3("折扣") * row2("商品折扣")
                row2("打折后合计") = row2("零售单价") * 1 * row2("商品折扣")

            Else
                ' With no card, 折扣 is 1 and 会员价合计 equals 打折后合计.
                row2("折扣") = 1
                row2("会员单价") = row1("会员价格")
                row2("零售单价") = row1("零售价格")
                row2("价格合计") = row2("零售单价") * 1
                row2("会员价合计") = row2("零售单价") * 1 * row2("商品折扣")
                row2("打折后合计") = row2("零售单价") * 1 * row2("商品折扣")
            End If
            GlobalProperties.Forms("销售前台").Controls("TextBox13").value = Nothing
            GlobalProperties.Forms("销售前台").Controls("textbox13").Select()
        Else
            GlobalProperties.Forms("销售前台").Controls("TextBox13").value = Nothing
            GlobalProperties.Forms("销售前台").Controls("textbox13").Select()
            MessageBox.Show("商品货号错误请核对后重新输入!")
        End If
        ' Reached whether or not a product row was current.
        GlobalProperties.Forms("添加商品").Close()

    End Sub

End Module
