''' <summary>
''' Acts as the updater that replaces the IXRAVEL client with a staged copy from the Update folder.
''' On load, it checks that an update is staged, then ends every running IXRAVEL process. It then
''' shows the old and new assembly versions. Confirming copies the staged file over the client,
''' deletes the staged copy and launches the new client. Cancelling only closes the form.
''' </summary>
Public Class frmMain
#Region "事件"
    ''' <summary>
    ''' 开始更新
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click

        ' Appending "\.." to the executable's own file path gives a path that resolves to its
        ' folder once normalized.
        Dim Path As String = Application.ExecutablePath + "\.."

        Try
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'update start
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            FileIO.FileSystem.CopyFile(Path + "\Update\IXRAVEL.exe", Path + "\IXRAVEL.exe", True)
            ' Removing the staged file after the copy means the next run of this updater finds no
            ' pending update.
            If FileSystem.Dir(Path + "\Update\IXRAVEL.exe") > "" Then
                Kill(Path + "\Update\IXRAVEL.exe")
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'update finish
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            MsgBox("升级 IXRAVEL 客户端成功，接下来升级程序将自动启动新版本的 IXRAVEL 客户端。", MsgBoxStyle.Information, "IXRAVEL 客户端升级成功")
            ' GetFullPath collapses the "\.." segment before the client is launched.
            Shell(IO.Path.GetFullPath(Path + "\IXRAVEL.exe"))

        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "IXRAVEL - 升级失败")

        End Try

        ' Runs after both success and failure, so the form always closes.
        Me.Dispose()

    End Sub
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.Dispose()
    End Sub
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Dim Path As String = Application.ExecutablePath + "\.."
        Try

            If Dir(Path + "\Update\IXRAVEL.exe") <> "" Then

                ' Repeats until no matching process is found, because Kill can return before the
                ' process has exited. The overwrite in OK_Button_Click needs the client closed.
                While FindProcess("IXRAVEL")
                    Call KillProcess("IXRAVEL")
                End While


                Dim verOldVersion As Version
                Try
                    verOldVersion = System.Reflection.AssemblyName.GetAssemblyName(Path + "\IXRAVEL.exe").Version
                Catch ex As Exception
                    verOldVersion = New Version("0.0.0.0")
                End Try

                Dim verNewVersion As Version
                Try
                    verNewVersion = System.Reflection.AssemblyName.GetAssemblyName(Path + "\Update\IXRAVEL.exe").Version
                Catch ex As Exception
                    verNewVersion = New Version("0.0.0.0")
                End Try

                lblDescription1.Text = "在线升级程序正准备将您的 IXRAVEL 客户端程序从"
                lblDescription2.Text = "从版本：" & verOldVersion.ToString & " 升级到版本：" & verNewVersion.ToString

            Else
                MsgBox("没有更新的 IXRAVEL 客户端程序可以更新。", MsgBoxStyle.Exclamation, "IXRAVEL 客户端升级")
                Me.Dispose()
                End
            End If


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "IXRAVEL - 升级失败")

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Returns True at the first match. With no match the loop never runs, and the function returns
    ''' the default False.
    ''' </summary>
    Private Function FindProcess(ByVal strProcessName As String) As Boolean
        Dim Processes As System.Diagnostics.Process() =
      System.Diagnostics.Process.GetProcessesByName(strProcessName)

        For Each Proc As System.Diagnostics.Process In Processes
            FindProcess = True
            Exit For
        Next
    End Function

    ''' <summary>
    ''' Kills every process with this name, which is given without the .exe extension.
    ''' </summary>
    Private Sub KillProcess(ByVal strProcessName As String)
        Dim Processes As System.Diagnostics.Process() =
     System.Diagnostics.Process.GetProcessesByName(strProcessName)

        For Each Proc As System.Diagnostics.Process In Processes
            Proc.Kill()
        Next
    End Sub
End Class
