Imports Foxtable
Imports C1.Win.C1Ribbon

''' <summary>The start: does the host's part in opening the project, then runs the application's own startup.</summary>
Public Module Start

    Public Sub Main(args As String())
        Startup(If(args.Length > 0, args(0), "project"))
        Application.Run(BaseMainForm)
    End Sub

    ''' <summary>Opens the project in the folder and runs the startup the application's code provides.</summary>
    Public Sub Startup(folder As String)
        Project.Open(folder)
        Functions.Execute("系统运行参数_设置")
        Vars("MemoSaveFileName") = ProjectPath & "MemoContent.rtf"
        Functions.Execute("自定义_主窗体初始设置")
        InitNotifyIcon()
        BtnShowDayTime = New RibbonButton()
        BtnShowUser = New RibbonButton(CStr(Vars("AppUserName")))
        BtnShowDBInfo = New RibbonButton(CStr(Vars("DBVersion")))
        BaseMainForm.StatusBar.Items.AddRange({BtnShowDayTime, BtnShowUser, BtnShowDBInfo})
        Functions.Execute("状态栏显示时间")
        BaseMainForm.Show()
        Forms("系统导航窗口").Open()
    End Sub
End Module
