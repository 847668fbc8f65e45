' Handlers for two load events: one points the external data source "会员管理" at the Jet database
' HY.mdb in the project folder, the other limits which rows of "客户消费单" are loaded by date.
Option Compare Text
Imports Foxtable
Imports Foxtable.Font
Imports System.Windows.Forms
Imports System.IO.Compression
Imports System.Data.OleDb
Imports System.Security.Cryptography

Public Module UserCode
 Public Sub BeforeConnectOuterDataSource(ByVal e As BeforeConnectOuterDataSourceEventArgs)
        If e.Name = "会员管理" Then '可以不判断，那么本模块所有的外部数据源都会连接到同一个数据库
        '如果你不想写死路径，可以用ProjectPath属性得到工程文件所在目录
            e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & e.ProjectPath & "HY.mdb;Persist Security Info=False"
        End If
 End Sub

Public Sub BeforeLoadInnerTable(ByVal e As BeforeLoadInnerTableEventArgs)
        '装载表后，如果只想显示符合一定条件的行，可在此设置过滤条件，下面的例子演示了只加载工程中最近10天的订单
        If e.DataTableName = "客户消费单" Then
            ' If today is the 20th, d is the 10th, and the strict > leaves out rows dated the 10th
            ' itself.
            Dim d As Date = Date.Today.AddDays(-10)
            '在Filter属性中设置过滤条件字符串，条件格式与FoxTable中的过滤一致 
            e.Filter = "[消费日期] > #" & d & "#"
        End If
End Sub
End Module
