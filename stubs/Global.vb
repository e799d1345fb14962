' Stand-in for the host program's global module and the services it hands to the parts:
' tables, forms, variables, named functions, files, and the main window.
Imports System.Drawing
Imports System.Reflection

Namespace Foxtable

    Public Enum VisualStyleEnum
        Office2007Blue
        Office2007Silver
        Office2007Black
    End Enum

    Public Enum BooleanEnum
        [False] = 0
        [True] = 1
    End Enum

    Public Module OO_00oOO
        Public ReadOnly Tables As New TableCollection
        Public ReadOnly DataTables As New DataTableCollection
        Public ReadOnly Forms As New WinForm.FormCollection
        Public ReadOnly Vars As New VarCollection
        Public ReadOnly Functions As New FunctionCollection
        Public ReadOnly Connections As New ConnectionCollection
        Public ReadOnly ContextMenus As New RibbonMenu.ContextMenuCollection
        Public ReadOnly FileSys As New FileSystem
        Public ReadOnly Network As New NetworkInfo
        Public ApplicationMenu As New RibbonMenu.ApplicationMenu
        Public ConfigBar As New RibbonMenu.ConfigBar
        Public ReadOnly RibbonTabs As New List(Of RibbonMenu.Tab)
        Public ReadOnly QAT As New RibbonMenu.QuickAccessBar
        Public ProjectPath As String = ""
        Public VisualStyle As VisualStyleEnum = VisualStyleEnum.Office2007Silver
        Public MainTable As Table
        Private _mainForm As MainForm

        ''' <summary>A project opened again gets a main window and menus of its own.</summary>
        Friend Sub NewMainWindow()
            _mainForm = Nothing
            ApplicationMenu = New RibbonMenu.ApplicationMenu
            ConfigBar = New RibbonMenu.ConfigBar
        End Sub

        ''' <summary>The main window of the program.</summary>
        Public ReadOnly Property BaseMainForm As MainForm
            Get
                If _mainForm Is Nothing OrElse _mainForm.IsDisposed Then _mainForm = New MainForm
                Return _mainForm
            End Get
        End Property

        ''' <summary>Whether the main window shows the captions of its tables.</summary>
        Public Property TableCaptionVisible As Boolean
            Get
                Return BaseMainForm.CaptionVisible
            End Get
            Set(value As Boolean)
                BaseMainForm.CaptionVisible = value
            End Set
        End Property

        Public Property ApplicationTitle As String
            Get
                Return BaseMainForm.Text
            End Get
            Set(value As String)
                BaseMainForm.Text = value
            End Set
        End Property

        ''' <summary>The table whose grid the user worked in last, else the main table.</summary>
        Public ReadOnly Property CurrentTable As Table
            Get
                If Table.LastUsed IsNot Nothing AndAlso Tables.Contains(Table.LastUsed) Then Return Table.LastUsed
                Return If(MainTable, Tables.FirstOrDefault())
            End Get
        End Property

        ''' <summary>An image of the project's Images folder, by file name or path; a blank one when missing.</summary>
        Public Function GetImage(fileName As String) As Image
            Dim path = fileName.Replace("\", "/")
            If Not IO.Path.IsPathRooted(path) Then path = IO.Path.Combine(ProjectPath, "Images", path)
            If IO.File.Exists(path) AndAlso Not path.EndsWith(".ico", StringComparison.OrdinalIgnoreCase) Then Return Image.FromFile(path)
            Return New Bitmap(16, 16)
        End Function

        ''' <summary>A plain stand-in for the help window: it shows which page was asked for.</summary>
        Public LastHelpPage As String

        Public Sub ShowHelpWindow(Optional page As String = "")
            LastHelpPage = page
            Dim f As New System.Windows.Forms.Form With {.Text = "帮助", .Name = "帮助"}
            f.Controls.Add(New System.Windows.Forms.Label With {.Text = If(page = "", "帮助", page), .Dock = System.Windows.Forms.DockStyle.Fill})
            f.Show()
        End Sub

        ''' <summary>True when the host's name can be resolved.</summary>
        Public Function TryConnectHost(host As String) As Boolean
            Try
                Return Net.Dns.GetHostAddresses(host).Length > 0
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Module

    Public Class NetworkInfo
        Public Function Ping(host As String) As Boolean
            Return TryConnectHost(host)
        End Function
    End Class

    ''' <summary>The global variables the code registers and reads by name.</summary>
    Public Class VarCollection
        Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(name As String, type As System.Type, value As Object)
            _values(name) = Convert.ChangeType(value, type)
        End Sub

        Default Public Property Var(name As String) As Object
            Get
                Dim v As Object = Nothing
                _values.TryGetValue(name, v)
                Return v
            End Get
            Set(value As Object)
                _values(name) = value
            End Set
        End Property
    End Class

    ''' <summary>The named functions, found in the parts by name and called with their arguments as Args().</summary>
    Public Class FunctionCollection
        Public Function Execute(name As String, ParamArray args() As Object) As Object
            Dim m = Parts.FindMethod(name)
            If m Is Nothing OrElse m.GetParameters().Length <> 1 OrElse m.GetParameters()(0).ParameterType IsNot GetType(Object()) Then
                Throw New MissingMethodException("函数 " & name & " 不存在")
            End If
            Return Parts.Invoke(m, New Object() {args})
        End Function
    End Class

    Public Class FileSystem
        Public Function FileExists(fileName As String) As Boolean
            Return IO.File.Exists(fileName.Replace("\", "/"))
        End Function

        ''' <summary>Writes or appends text, making the file's folder when it is missing.</summary>
        Public Sub WriteAllText(fileName As String, text As String, append As Boolean, Optional encoding As System.Text.Encoding = Nothing)
            fileName = fileName.Replace("\", "/")
            Dim folder = IO.Path.GetDirectoryName(fileName)
            If folder > "" Then IO.Directory.CreateDirectory(folder)
            If append Then
                IO.File.AppendAllText(fileName, text, If(encoding, New System.Text.UTF8Encoding(False)))
            Else
                IO.File.WriteAllText(fileName, text, If(encoding, New System.Text.UTF8Encoding(False)))
            End If
        End Sub
    End Class

    ''' <summary>The project's ten parts: their handlers and named functions, found by name.</summary>
    Public Module Parts
        Private _modules As List(Of System.Type)

        Public ReadOnly Property Modules As List(Of System.Type)
            Get
                If _modules Is Nothing Then
                    _modules = New List(Of System.Type)
                    Dim folder = IO.Path.GetDirectoryName(New Uri(GetType(Parts).Assembly.CodeBase).LocalPath)
                    For Each file In IO.Directory.GetFiles(folder, "0??_*.dll").OrderBy(Function(f) f)
                        Dim t = Assembly.LoadFrom(file).GetType("UserCode")
                        If t IsNot Nothing Then _modules.Add(t)
                    Next
                End If
                Return _modules
            End Get
        End Property

        ''' <summary>The module of the part with that assembly name.</summary>
        Public Function PartModule(part As String) As System.Type
            Return Modules.FirstOrDefault(Function(t) t.Assembly.GetName().Name = part)
        End Function

        Public Function FindMethod(name As String) As MethodInfo
            For Each t In Modules
                Dim m = t.GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                If m IsNot Nothing Then Return m
            Next
            Return Nothing
        End Function

        ''' <summary>Calls a part's method and lets its own exception through.</summary>
        Public Function Invoke(m As MethodInfo, ParamArray args() As Object) As Object
            Try
                Return m.Invoke(Nothing, args)
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function
    End Module
End Namespace
