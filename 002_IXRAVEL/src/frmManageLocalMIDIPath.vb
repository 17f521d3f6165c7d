''' <summary>
''' Keeps a list of local MIDI folders in an XML file and shows it in a read-only grid. On load the
''' grid's column is set up first. Then WriteLocalMIDIPath reads the file, drops folders that no
''' longer exist on disk, saves the pruned list and binds the grid to its LocalMIDIPath table. The
''' add and delete handlers each read the file afresh, change that table, save it and call
''' WriteLocalMIDIPath again, so after every change the grid shows what the file holds. A shared
''' clsLocalMIDIFileXML instance checks a new folder against the stored ones.
''' </summary>
Public Class frmManageLocalMIDIPath
    ''' <summary>
    ''' Used only by the add handler, to test and trim overlap between a chosen folder and the
    ''' stored folders.
    ''' </summary>
    Private LocalMIDIFileXML As New clsLocalMIDIFileXML

    Private Sub frmManageLocalMIDIPath_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The column must exist before binding; its DataPropertyName matches the table column, so
        ' the bound data fills it.
        Call DrawlocalMIDIPath()
        Call WriteLocalMIDIPath()
    End Sub

    Private Sub DrawlocalMIDIPath()
        With Me.dgvLocalMIDIPath
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .BackgroundColor = Color.White
            .BorderStyle = BorderStyle.Fixed3D
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .ReadOnly = True

            .Columns.Add("LocalMIDIPathName", "本地MIDI目录")
            .Columns("LocalMIDIPathName").DataPropertyName = "LocalMIDIPathName"
            .Columns("LocalMIDIPathName").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("LocalMIDIPathName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("LocalMIDIPathName").SortMode = DataGridViewColumnSortMode.NotSortable '不可排序
            .Columns("LocalMIDIPathName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells


        End With
    End Sub


    ''' <summary>
    ''' Called on load and after each add or delete; this is the only place where the grid gets its
    ''' data source.
    ''' </summary>
    Private Sub WriteLocalMIDIPath()
        Dim drPath As DataRow
        Dim DataSet As New DataSet

        DataSet = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
        '检查XML文件中的本地MIDI目录是否存在，如果不存在，从DataSet中删除
        For i = DataSet.Tables("LocalMIDIPath").Rows.Count - 1 To 0 Step -1
            If i <= DataSet.Tables("LocalMIDIPath").Rows.Count - 1 Then
                drPath = DataSet.Tables("LocalMIDIPath").Rows(i)
                If Not (System.IO.Directory.Exists(drPath("LocalMIDIPathName"))) Then
                    DataSet.Tables("LocalMIDIPath").Rows.Remove(drPath)
                End If
            End If
        Next
        ' Saves even when nothing was removed, so vanished folders leave the file itself, not just
        ' the grid.
        Call WriteXmlFileFromDataSet(strLocalMIDIXMLFile, DataSet)

        dgvLocalMIDIPath.DataSource = DataSet.Tables("LocalMIDIPath")
        Me.dgvLocalMIDIPath.Columns("LocalMIDIPathName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvLocalMIDIPath.AutoResizeColumns()
        DataSet.Dispose()
    End Sub

    Private Sub btnAddLocalMIDIPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddLocalMIDIPath.Click
        Dim FolderDialog As New FolderBrowserDialog
        Dim defaultPath As String

        FolderDialog.Description = """浏览文件夹""-本地MIDI目录"
        ' Defaults to a MIDI folder beside the executable, created if missing, so the dialog
        ' opens on an existing path. Where the program's folder may not be written to, the
        ' dialog opens on its own default instead.
        defaultPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\MIDI"
        If Dir(defaultPath, vbDirectory) = "" Then
            Try
                MkDir(defaultPath)
            Catch ex As Exception
                defaultPath = ""
            End Try
        End If
        FolderDialog.SelectedPath = defaultPath

        If FolderDialog.ShowDialog = DialogResult.OK Then
            ' Processes pending window messages, such as repainting where the dialog was, before
            ' the file work starts.
            Application.DoEvents()
            Dim MIDIFilePathDS As New DataSet
            Dim row As DataRow

            MIDIFilePathDS = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
            ' As the message says, a folder that is already listed, or lies under a listed folder,
            ' is refused and nothing is saved.
            If LocalMIDIFileXML.ISInMIDIPath(FolderDialog.SelectedPath, MIDIFilePathDS) Then
                MsgBox("所选目录已经存在，或目录是已有目录的子目录，不能添加。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "新增本地MIDI目录")
            Else
                ' Runs before the new row is added and the file is saved, so whatever it removes
                ' from the DataSet is also gone from the file.
                LocalMIDIFileXML.DeleteChildOfMIDIPath(FolderDialog.SelectedPath, MIDIFilePathDS)
                row = MIDIFilePathDS.Tables("LocalMIDIPath").NewRow
                row("LocalMIDIPathName") = FolderDialog.SelectedPath
                MIDIFilePathDS.Tables("LocalMIDIPath").Rows.Add(row)
                Call WriteXmlFileFromDataSet(strLocalMIDIXMLFile, MIDIFilePathDS)
                MIDIFilePathDS.Dispose()
                Call WriteLocalMIDIPath()
            End If
            MIDIFilePathDS.Dispose()
        End If

    End Sub

    Private Sub btnDeleteLocalMIDIPath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteLocalMIDIPath.Click
        Dim rows() As DataRow
        Dim LocalMIDIPathName As String
        Dim MIDIFilePathDS As DataSet

        If Me.dgvLocalMIDIPath.RowCount > 0 Then
            ' With single full-row selection, the current row is the one the user picked.
            LocalMIDIPathName = Me.dgvLocalMIDIPath.Item("LocalMIDIPathName", Me.dgvLocalMIDIPath.CurrentRow.Index).Value
            MIDIFilePathDS = New DataSet
            MIDIFilePathDS = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
            ' Doubling single quotes keeps a folder named Rock'n'Roll from ending the filter
            ' literal early; every row with that exact path is removed.
            rows = MIDIFilePathDS.Tables("LocalMIDIPath").Select("LocalMIDIPathName='" & Replace(LocalMIDIPathName, "'", "''") & "'")
            For i = 0 To rows.Length - 1
                MIDIFilePathDS.Tables("LocalMIDIPath").Rows.Remove(rows(i))
            Next
            Call WriteXmlFileFromDataSet(strLocalMIDIXMLFile, MIDIFilePathDS)

            MIDIFilePathDS.Dispose()
            Call WriteLocalMIDIPath()
        End If
    End Sub


    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
        Me.Dispose()
    End Sub

End Class
