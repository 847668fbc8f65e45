' Stand-in for the Foxtable host's global API: GlobalProperties, the event arguments it hands to
' the parts, and the small services they call (user, files, config, functions, processes).
Imports System.IO
Imports System.Xml
Imports Foxtable.Generic

Namespace Foxtable.Generic
    ''' <summary>The host's named collections (Tables, DataTables, Forms): a default item by name.</summary>
    Public Class NamedCollection(Of T As Class)
        Private ReadOnly items As Dictionary(Of String, T)
        Private ReadOnly make As Func(Of String, T)

        Friend Sub New(Optional make As Func(Of String, T) = Nothing, Optional comparer As StringComparer = Nothing)
            items = New Dictionary(Of String, T)(If(comparer, StringComparer.Ordinal))
            Me.make = make
        End Sub

        Default Public ReadOnly Property Item(name As String) As T
            Get
                Dim value As T = Nothing
                If Not items.TryGetValue(name, value) AndAlso make IsNot Nothing Then value = make(name)
                If value Is Nothing AndAlso Not items.TryGetValue(name, value) Then Throw New KeyNotFoundException(name)
                Return value
            End Get
        End Property

        Friend Sub Add(name As String, value As T)
            items(name) = value
        End Sub

        Friend ReadOnly Property Values As IEnumerable(Of T)
            Get
                Return items.Values
            End Get
        End Property
    End Class
End Namespace

Namespace Foxtable

    Public Enum BooleanEnum
        [False] = 0
        [True] = 1
    End Enum

    Public Module GlobalProperties
        Public ReadOnly Property Tables As NamedCollection(Of Table)
            Get
                Return Program.Tables
            End Get
        End Property

        Public ReadOnly Property DataTables As NamedCollection(Of DataTable)
            Get
                Return Program.DataTables
            End Get
        End Property

        Public ReadOnly Property Forms As NamedCollection(Of Form)
            Get
                Return Program.Forms
            End Get
        End Property

        ''' <summary>The table that the main window's grid shows.</summary>
        Public Property MainTable As Table
            Get
                Return Program.MainWindow.Grid.Table
            End Get
            Set(value As Table)
                Program.MainWindow.Grid.Table = value
            End Set
        End Property

        ''' <summary>The table whose grid last had focus.</summary>
        Public Property CurrentTable As Table

        Public ReadOnly Property User As New UserInfo()

        Public ReadOnly Property ProjectPath As String
            Get
                Return Program.ProjectPath
            End Get
        End Property

        Public ReadOnly Property FileSys As New FileSysCommands()
        Public ReadOnly Property ProjectConfig As New ProjectConfigFile()
        Public ReadOnly Property Functions As New FunctionRunner()

        ''' <summary>A stable id of this machine.</summary>
        Public ReadOnly Property ComputerId As String
            Get
                Using md5 = Security.Cryptography.MD5.Create()
                    Dim hash = md5.ComputeHash(Text.Encoding.UTF8.GetBytes(Environment.MachineName))
                    Return BitConverter.ToString(hash, 0, 6).Replace("-", "")
                End Using
            End Get
        End Property
    End Module

    Public Class UserInfo
        Public Property Name As String = Environment.UserName
    End Class

    Public Class FileSysCommands
        Public Sub CopyFile(source As String, dest As String, overwrite As Boolean)
            File.Copy(source, dest, overwrite)
        End Sub
    End Class

    ''' <summary>Settings kept in a file in the project folder.</summary>
    Public Class ProjectConfigFile
        Private ReadOnly Property FilePath As String
            Get
                Return Path.Combine(Program.ProjectPath, "Config.xml")
            End Get
        End Property

        Private Function Load() As XElement
            Return If(File.Exists(FilePath), XElement.Load(FilePath), New XElement("Config"))
        End Function

        Public Sub SaveConfigValue(key As String, value As Object)
            Dim config = Load()
            config.SetElementValue(XmlConvert.EncodeLocalName(key), value)
            config.Save(FilePath)
        End Sub

        Public Function GetConfigValue(key As String, Optional defaultValue As Object = Nothing) As Object
            Dim item = Load().Element(XmlConvert.EncodeLocalName(key))
            Return If(item Is Nothing, defaultValue, item.Value)
        End Function
    End Class

    ''' <summary>Runs the project's own functions by name.</summary>
    Public Class FunctionRunner
        Public Function Execute(name As String, ParamArray args As Object()) As Object
            Return Program.Invoke(name, args)
        End Function
    End Class

    Public Class Process
        Public Property File As String

        ''' <summary>Hands File to the desktop's opener through System.Diagnostics.Process.Start (Mono's
        ''' own shell-execute of an address does not reach the opener on Linux).</summary>
        Public Sub Start()
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("xdg-open", """" & File & """") With {.UseShellExecute = False})
            Else
                Diagnostics.Process.Start(File)
            End If
        End Sub
    End Class

    Public Class ControlEventArgs
        Inherits EventArgs
        Public ReadOnly Property Form As Form
        Public ReadOnly Property Sender As WinForm.Control

        Public Sub New(form As Form, sender As WinForm.Control)
            Me.Form = form
            Me.Sender = sender
        End Sub
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public ReadOnly Property Form As Form

        Public Sub New(form As Form)
            Me.Form = form
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs
        Public ReadOnly Property Table As Table
        Public ReadOnly Property Row As Row

        Public Sub New(table As Table, row As Row)
            Me.Table = table
            Me.Row = row
        End Sub
    End Class

    Public Class DataColEventArgs
        Inherits EventArgs
        Public ReadOnly Property DataCol As DataCol
        Public ReadOnly Property DataRow As DataRow

        Public Sub New(dataCol As DataCol, dataRow As DataRow)
            Me.DataCol = dataCol
            Me.DataRow = dataRow
        End Sub
    End Class

    Public Class DataRowEventArgs
        Inherits EventArgs
        Public ReadOnly Property DataRow As DataRow

        Public Sub New(dataRow As DataRow)
            Me.DataRow = dataRow
        End Sub
    End Class

    Public Class RibbonButtonEventArgs
        Inherits EventArgs
    End Class

    Public Class BeforeConnectOuterDataSourceEventArgs
        Inherits EventArgs
        Public ReadOnly Property Name As String
        Public ReadOnly Property ProjectPath As String
        Public Property ConnectionString As String

        Public Sub New(name As String, projectPath As String, connectionString As String)
            Me.Name = name
            Me.ProjectPath = projectPath
            Me.ConnectionString = connectionString
        End Sub
    End Class

    Public Class BeforeLoadInnerTableEventArgs
        Inherits EventArgs
        Public ReadOnly Property DataTableName As String
        Public Property Filter As String = ""

        Public Sub New(dataTableName As String)
            Me.DataTableName = dataTableName
        End Sub
    End Class

End Namespace
