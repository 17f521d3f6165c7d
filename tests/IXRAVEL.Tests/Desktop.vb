''' <summary>
''' 以用户的方式运行程序：在 Xvfb 显示上启动 mono 进程，用 xdotool 等待窗口并按键。
''' </summary>
Public Module Desktop
    ''' <summary>
    ''' Folder of the test assembly. NewInstallFolder and NewFolderWithUpdater copy from it, and
    ''' tests read their data files (such as ServerData) from it.
    ''' </summary>
    Public ReadOnly BuildFolder As String = Path.GetDirectoryName(GetType(Desktop).Assembly.Location)

    ''' <summary>在 folder 里用 mono 启动 exe，MONO_IOMAP=all，同 README 的启动命令。</summary>
    Public Function StartProgram(ByVal exe As String, ByVal folder As String) As Process
        ' The exe path is quoted so that a folder name with spaces reaches mono as one argument.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """")
        psi.WorkingDirectory = folder
        psi.UseShellExecute = False
        ' EnvironmentVariables starts as a copy of this process's environment. Variables a test
        ' sets with Environment.SetEnvironmentVariable before this call therefore reach the child
        ' too. Setting it requires UseShellExecute to be False.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>在 folder 里启动 IXRAVEL 并运行 body；之后仍在运行的程序被结束。</summary>
    Public Sub WithClient(ByVal folder As String, ByVal body As Action(Of Process))
        ' Using releases the process handle after the Finally clause has run.
        Using client As Process = StartProgram(Path.Combine(folder, "IXRAVEL.exe"), folder)
            Try
                body(client)
            Finally
                ' Kill runs only if the process is still running. A body that waits for a normal
                ' exit keeps its exit code, and a failed assertion still ends the program.
                If Not client.HasExited Then client.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Gives xdotool's trimmed standard output: a window id, a name, or an empty string.
    ''' </summary>
    Public Function XDoTool(ByVal args As String) As String
        Return ProgramOutput("xdotool", args)
    End Function

    ''' <summary>运行 program，返回它的标准输出。</summary>
    Public Function ProgramOutput(ByVal program As String, ByVal args As String) As String
        Dim psi As New ProcessStartInfo(program, args)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            ' The whole output is read before WaitForExit. Otherwise a child that fills the pipe
            ' would block while this side waits for it to exit.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Trim removes the trailing newline, so a single id or name compares equal to a plain
            ' string.
            Return output.Trim()
        End Using
    End Function

    ''' <summary>等待标题为 title 的可见窗口出现，返回窗口号；超时返回空。</summary>
    Public Function WaitForWindow(ByVal title As String, Optional ByVal seconds As Integer = 30) As String
        ' The deadline is checked only at the end of each round. Even with seconds = 1 every
        ' visible window is compared at least once.
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do
            ' xdotool 的正则匹配不了中文标题，逐个比较窗口名
            For Each id As String In XDoTool("search --onlyvisible --name .").Split(ControlChars.Lf)
                ' Only an exact match counts, so a short title does not match a longer title that
                ' begins with it.
                If id <> "" AndAlso XDoTool("getwindowname " & id) = title Then Return id
            Next
            Threading.Thread.Sleep(300)
        Loop While Now < deadline
        ' An empty string means the timeout passed, and callers assert against "".
        Return ""
    End Function

    Public Sub PressKey(ByVal windowId As String, ByVal key As String)
        ' With --sync, xdotool waits until the window really has focus before the key is sent, so
        ' the key cannot go to the window that had focus before.
        XDoTool("windowfocus --sync " & windowId & " key " & key)
    End Sub

    ''' <summary>等待 IXRAVEL 的演奏窗体出现，返回各窗口名：没有服务器时先以标题为 IXRAVEL 的消息框提示网络连接失败，确认后继续启动。</summary>
    Public Function WaitForPlayer() As String()
        Dim deadline As Date = Now.AddSeconds(60)
        ' Starts empty so that a failure in the first round still leaves an array to return.
        Dim names() As String = {}
        Do
            names = WindowNames()
            ' Once the player form is listed, the loop stops. Otherwise each round waits up to 1
            ' second for a message box and confirms it with Return. The loop gives up after 60
            ' seconds.
            If names.Contains("frmMIDIPlayer") Then Exit Do
            Dim message As String = WaitForWindow("IXRAVEL", 1)
            If message <> "" Then PressKey(message, "Return")
        Loop While Now < deadline
        ' The names from the last round are returned even after a timeout, so the caller's
        ' Assert.Contains reports what was on screen.
        Return names
    End Function

    ''' <summary>用 Reflection.Emit 写出名为 IXRAVEL、带版本号的程序：启动时把版本写入同目录的 started.txt。</summary>
    Public Sub WriteClientProgram(ByVal target As String, ByVal version As String)
        Dim name As New Reflection.AssemblyName("IXRAVEL")
        name.Version = New Version(version)
        ' Save-only access puts the assembly in the target's folder. Naming the module file after
        ' the target makes the saved assembly a single file at the target path.
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(name, Reflection.Emit.AssemblyBuilderAccess.Save, Path.GetDirectoryName(target))
        Dim mb = ab.DefineDynamicModule("IXRAVEL", Path.GetFileName(target))
        Dim tb = mb.DefineType("Client", Reflection.TypeAttributes.Public)
        Dim main = tb.DefineMethod("Main", Reflection.MethodAttributes.Public Or Reflection.MethodAttributes.Static, GetType(Void), Type.EmptyTypes)
        Dim il = main.GetILGenerator()
        ' The stack is built up in order. The current domain goes through BaseDirectory to a
        ' string, then "started.txt" is pushed and Combine pops both and pushes the path. Then the
        ' version string is pushed and WriteAllText pops both, so the stack is empty at Ret.
        il.Emit(Reflection.Emit.OpCodes.Call, GetType(AppDomain).GetProperty("CurrentDomain").GetGetMethod())
        il.Emit(Reflection.Emit.OpCodes.Callvirt, GetType(AppDomain).GetProperty("BaseDirectory").GetGetMethod())
        il.Emit(Reflection.Emit.OpCodes.Ldstr, "started.txt")
        il.Emit(Reflection.Emit.OpCodes.Call, GetType(Path).GetMethod("Combine", {GetType(String), GetType(String)}))
        il.Emit(Reflection.Emit.OpCodes.Ldstr, version)
        il.Emit(Reflection.Emit.OpCodes.Call, GetType(File).GetMethod("WriteAllText", {GetType(String), GetType(String)}))
        il.Emit(Reflection.Emit.OpCodes.Ret)
        ' The type must be created before the assembly is saved.
        tb.CreateType()
        ' Without an entry point, mono would not run the saved exe.
        ab.SetEntryPoint(main, Reflection.Emit.PEFileKinds.ConsoleApplication)
        ab.Save(Path.GetFileName(target))
    End Sub

    ''' <summary>新建一个临时目录，放入构建目录里的全部程序（IXRAVEL、Update.exe、替身库），同用户的安装目录。</summary>
    Public Function NewInstallFolder() As String
        ' "N" gives 32 hex digits without hyphens, so each call gets a new folder. The folder is
        ' not deleted here.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ixravel-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each f In Directory.GetFiles(BuildFolder)
            ' Every file in the build folder is copied except the ones whose names start with the
            ' test assembly's name.
            If Not Path.GetFileName(f).StartsWith("IXRAVEL.Tests") Then File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        Return folder
    End Function

    Public Function WindowNames() As String()
        ' Uses the same search as WaitForWindow. Empty lines are dropped so that empty output
        ' gives an empty array, not one empty id.
        Return XDoTool("search --onlyvisible --name .").Split(ControlChars.Lf).Where(Function(id) id <> "").Select(Function(id) XDoTool("getwindowname " & id)).ToArray()
    End Function

    ''' <summary>新建一个临时目录，放入构建目录里的更新程序及其依赖。</summary>
    Public Function NewFolderWithUpdater() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ixravel-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' File.Copy throws if any of these is missing from the build folder.
        For Each f In {"Update.exe", "Update.exe.config", "System.Resources.Extensions.dll", "System.Memory.dll", "System.Buffers.dll", "System.Runtime.CompilerServices.Unsafe.dll", "System.Numerics.Vectors.dll"}
            File.Copy(Path.Combine(BuildFolder, f), Path.Combine(folder, f))
        Next
        Return folder
    End Function
End Module
