' Stand-in for the Foxtable host program: opens a project folder (Project.xml), loads the five parts,
' connects the data sources, loads the tables and shows the main window: the ribbon over a grid of
' the main table. Events of the definition are handed to the part method that they name.
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports Foxtable.Generic
Imports SD = System.Data

Namespace Foxtable

    Public Module Program
        Friend ProjectPath As String
        Friend Definition As XElement
        Friend Data As DataSet
        Friend Tables As NamedCollection(Of Table)
        Friend DataTables As NamedCollection(Of DataTable)
        Friend Forms As NamedCollection(Of Form)
        Friend Stores As List(Of Store)
        Friend Parts As List(Of Type)
        Friend Quiet As Boolean
        Public MainWindow As MainWindow

        Public Sub Main(args As String())
            Application.EnableVisualStyles()
            ' As the host does, an error in a handler is shown and the program goes on.
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            AddHandler Application.ThreadException, Sub(sender, e) MessageBox.Show(e.Exception.Message)
            Application.Run(Open(If(args.Length > 0, args(0), "Project")))
        End Sub

        ''' <summary>Opens the project in the folder and returns its main window (not yet shown).</summary>
        Public Function Open(folder As String) As MainWindow
            If MainWindow IsNot Nothing Then MainWindow.Dispose()
            If Forms IsNot Nothing Then
                For Each f In Forms.Values
                    f.Close()
                Next
            End If
            ProjectPath = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Definition = XElement.Load(ProjectPath & "Project.xml")
            Dim hostFolder = Path.GetDirectoryName(GetType(Program).Assembly.Location)
            Parts = Definition.@Parts.Split(" "c).Select(Function(p) Assembly.LoadFrom(Path.Combine(hostFolder, p & ".dll"))).SelectMany(Function(a) a.GetExportedTypes()).ToList()
            Data = New DataSet()
            Tables = New NamedCollection(Of Table)(AddressOf FormTable)
            DataTables = New NamedCollection(Of DataTable)()
            Forms = New NamedCollection(Of Form)(Function(name) MakeForm(name))

            Dim sources As New Dictionary(Of String, Store)
            For Each source In Definition.<DataSource>
                Dim e As New BeforeConnectOuterDataSourceEventArgs(source.@Name, ProjectPath, source.@ConnectionString)
                Fire(Definition, "BeforeConnectOuterDataSource", e)
                Dim builder As New DbConnectionStringBuilder() With {.ConnectionString = e.ConnectionString}
                sources(source.@Name) = New Store(Path.Combine(ProjectPath, CStr(builder("Data Source")).Replace("\"c, Path.DirectorySeparatorChar)))
            Next
            sources("") = New Store(ProjectPath & "Project.dat")

            For Each def In Definition.<Table>
                Dim t = Data.Tables.Add(def.@Name)
                t.Columns.Add("_Identify", GetType(Integer)).AutoIncrement = True
                t.Columns.Add("_Locked", GetType(Boolean)).DefaultValue = False
                For Each col In Columns(def).Where(Function(c) c.Expression = "")
                    t.Columns.Add(col.Name, col.Type).AutoIncrement = col.Auto
                    If col.DefaultValue <> "" Then t.Columns(col.Name).DefaultValue = col.DefaultValue
                Next
                Dim dt As New DataTable(t, def)
                dt.Store = sources(If(def.@Source, ""))
                dt.Store.AddTable(t)
                DataTables.Add(t.TableName, dt)
                Tables.Add(t.TableName, New Table(t.TableName, dt))
            Next
            For Each rel In Definition.<Relation>
                Dim p = rel.@Parent.Split("."c), c = rel.@Child.Split("."c)
                Data.Relations.Add(rel.@Name, Data.Tables(p(0)).Columns(p(1)), Data.Tables(c(0)).Columns(c(1)), False)
            Next
            For Each def In Definition.<Table>
                For Each col In Columns(def).Where(Function(c) c.Expression <> "")
                    Data.Tables(def.@Name).Columns.Add(col.Name, col.Type, col.Expression)
                Next
            Next
            Stores = sources.Values.ToList()
            Load()

            GlobalProperties.CurrentTable = Tables(Definition.@MainTable)
            GlobalProperties.User.Name = Environment.UserName
            SeeUser(Environment.UserName)
            MainWindow = New MainWindow(Definition, Tables(Definition.@MainTable))
            Return MainWindow
        End Function

        ''' <summary>Reads every table from its store as at opening; inner tables pass BeforeLoadInnerTable's filter.</summary>
        Friend Sub Load()
            Quiet = True
            Try
                For Each s In Stores
                    s.Open()
                Next
                For Each dt In DataTables.Values.Where(Function(d) d.Store IsNot Nothing)
                    dt.Base.Clear()
                    Dim e As New BeforeLoadInnerTableEventArgs(dt.Name)
                    If dt.Definition.@Source Is Nothing Then Fire(Definition, "BeforeLoadInnerTable", e)
                    dt.Store.Load(dt.Base, e.Filter)
                Next
            Finally
                Quiet = False
            End Try
        End Sub

        ''' <summary>The user names the project has seen, kept in its config.</summary>
        Friend Function UsersSeen() As List(Of String)
            Return CStr(GlobalProperties.ProjectConfig.GetConfigValue("Users", "")).Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).ToList()
        End Function

        Friend Sub SeeUser(name As String)
            Dim seen = UsersSeen()
            If Not seen.Contains(name) Then GlobalProperties.ProjectConfig.SaveConfigValue("Users", String.Join("|", seen.Append(name)))
        End Sub

        Private Structure Column
            Dim Name, Expression, DefaultValue As String
            Dim Type As Type
            Dim Auto As Boolean
        End Structure

        ''' <summary>Reads a table's Cols: "name[:type][=expression][!default]" each, where type is
        ''' auto, int, n (double), date or bool, and a column is text by default.</summary>
        Private Function Columns(def As XElement) As IEnumerable(Of Column)
            Return def.@Cols.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(
                Function(spec)
                    Dim m = Text.RegularExpressions.Regex.Match(spec, "^([^:=!]+)(?::(\w+))?(?:=([^!]+))?(?:!(.+))?$")
                    Dim kind = m.Groups(2).Value
                    Dim types As New Dictionary(Of String, Type) From {{"", GetType(String)}, {"auto", GetType(Integer)}, {"int", GetType(Integer)}, {"n", GetType(Double)}, {"date", GetType(Date)}, {"bool", GetType(Boolean)}}
                    Return New Column With {.Name = m.Groups(1).Value, .Type = types(kind), .Auto = kind = "auto", .Expression = m.Groups(3).Value, .DefaultValue = m.Groups(4).Value}
                End Function)
        End Function

        ''' <summary>The host's DataTable of a live System.Data table.</summary>
        Friend Function DataTableOf(table As SD.DataTable) As DataTable
            Return DataTables(table.TableName)
        End Function

        Private Function MakeForm(name As String) As Form
            Dim def = Definition.<Form>.FirstOrDefault(Function(f) f.@Name = name)
            If def Is Nothing Then Return Nothing
            Dim form As New Form(def)
            Forms.Add(name, form)
            Return form
        End Function

        ''' <summary>A form's own table, named form_TableN, comes with its form.</summary>
        Private Function FormTable(name As String) As Table
            Dim i = name.LastIndexOf("_Table", StringComparison.Ordinal)
            If i > 0 Then Forms(name.Substring(0, i)).Build()
            Return Nothing
        End Function

        ''' <summary>Hands an event to the part method that the element's attribute of that name binds.</summary>
        Friend Sub Fire(element As XElement, eventName As String, arg As Object)
            Dim method = element?.Attribute(eventName)?.Value
            If method <> "" Then Invoke(method, {arg})
        End Sub

        ''' <summary>Runs the public shared method of that name in the parts.</summary>
        Friend Function Invoke(name As String, args As Object()) As Object
            Dim method = Parts.Select(Function(t) t.GetMethod(name, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase)).FirstOrDefault(Function(m) m IsNot Nothing)
            If method Is Nothing Then Throw New MissingMethodException("UserCode", name)
            Try
                Return method.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function
    End Module

End Namespace
