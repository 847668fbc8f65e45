Option Compare Text

Public Module UserCode
    '您的代码要写在下面Begin与End之间

    '---------------Begin---------------
    Public Sub DataColChanged(e As Foxtable.DataColEventArgs)
        Dim dr As Foxtable.DataRow = e.DataRow
        Select Case e.DataCol.Name
            Case "数量", "零售单价", "会员单价"

                Dim dh As Integer  'dh变量用来判断消费单号
                ' dh is an Integer, so the order number goes into the filter unquoted and must be
                ' numeric.
                dh = dr.Item("消费单号")

                Dim Ts As Foxtable.DataTable
                Ts = Foxtable.GlobalProperties.DataTables("客户消费单")
                Dim pf As Foxtable.DataRow
                ' The text boxes below show totals read from this order row, not the line values
                ' just set above.
                pf = Ts.Find("消费单号 = " & dh)   '查找一个消费单
                If e.DataRow.IsNull("会员卡号") = True Then '不是会员
                    dr.Item("价格合计") = dr.Item("零售单价") * dr.Item("数量")  '不是会员的话价格合计=零售单价*数量
                    dr.Item("会员价合计") = dr.Item("零售单价") * dr.Item("数量") * dr.Item("商品折扣")  '会员价合计 = 零售单价 * 数量 * 商品折扣 
                    dr.Item("打折后合计") = dr.Item("零售单价") * dr.Item("数量") * dr.Item("商品折扣") '打折后合计 = 零售单价 * 数量 * 商品折扣 

                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox9").value = pf.Item("价格合计")   '非会员时,给文本框9赋值为 价格合计
                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox10").value = pf.Item("打折后合计") '非会员时,给文本框10赋值为 打折后合计

                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox16").value = pf.Item("会员价合计")   '非会员时,给文本框16赋值为 会员价合计
                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox12").value = pf.Item("打折后合计") '给文本框12赋值为 打折后合计

                Else  '是会员
                    dr.Item("价格合计") = dr.Item("零售单价") * dr.Item("数量") '是会员的话价格合计=零售单价*数量
                    ' Members get both discounts: price 10, quantity 2, product discount 0.9 and
                    ' member discount 0.8 give 14.4.
                    dr.Item("会员价合计") = dr.Item("零售单价") * dr.Item("数量") * dr.Item("商品折扣") * dr.Item("折扣")  '是会员的话会员价合计 = 零售单价 * 数量 * 商品折扣 * 会员折扣
                    dr.Item("打折后合计") = dr.Item("零售单价") * dr.Item("数量") * dr.Item("商品折扣")  '是会员的话打折后合计 = 零售单价 * 数量 * 商品折扣 


                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox9").value = pf.Item("价格合计")   '给文本框9赋值为 价格合计
                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox10").value = pf.Item("打折后合计") '给文本框10赋值为 打折后合计


                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox16").value = pf.Item("会员价合计")   '是会员时,给文本框16赋值为 会员价合计
                    ' For members TextBox12 shows the member total; for non-members it shows the
                    ' discounted total.
                    Foxtable.GlobalProperties.Forms("销售前台").Controls("TextBox12").value = pf.Item("会员价合计") '是会员时,给文本框12赋值为 会员价合计
                End If

        End Select
    End Sub

    Public Sub BeforeSaveDataRow(e As Foxtable.DataRowEventArgs)
        Dim dr As Foxtable.DataRow = e.DataRow '当前数据行
        Dim product As Foxtable.DataRow
        Dim huohao As String
        huohao = dr.Item("商品货号")
        ' Single quotes are doubled so a 货号 containing one still matches as text.
        product = Foxtable.GlobalProperties.DataTables("商品资料").Find("商品货号 = '" & Replace(huohao, "'", "''") & "'")   '查找一个货号

        ' Each run takes from stock, and pays commission on, what the line quantity adds since its
        ' last save (all of it for a new line): 50 - 3 leaves 47, and a saved 3 changed to 5 leaves 45.
        Dim sl As Double = dr.Item("数量") - dr.Original("数量")
        product.Item("库存数量") = product.Item("库存数量") - sl

        Dim yy As String

        yy = dr.Item("导购员")
        If yy IsNot Nothing AndAlso sl <> 0 Then

            '添加一行工资并赋值
            Dim row As Foxtable.Row = Foxtable.GlobalProperties.Tables("员工工资").Rows.AddNew(1)
            row.Item("姓名") = dr.Item("导购员")
            row.Item("日期") = Date.Today  '日期即当天
            If e.DataRow.IsNull("会员卡号") = True Then  '非会员时：提成=零售价格 * 数量 * 提成比率
                row.Item("提成") = product.Item("零售价格") * sl * product.Item("提成比率")
            Else                                        '是会员时：提成=会员价格 * 数量 * 提成比率 + 零售价格 * 数量 * 折扣 * 提成比率
                ' Member commission adds a member-price part and a discounted retail part.
                row.Item("提成") = product.Item("会员价格") * sl * product.Item("提成比率") + product.Item("零售价格") * sl * dr.Item("折扣") * product.Item("提成比率")
            End If
        End If

    End Sub
    '----------------End----------------

End Module
