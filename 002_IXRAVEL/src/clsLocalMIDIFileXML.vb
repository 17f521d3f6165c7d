' Keeps a catalogue of MIDI files in the XML file named by strLocalMIDIXMLFile. It uses four
' tables: library folders (LocalMIDIPath), library files and downloaded files (LocalMIDIFile and
' NetMIDIFile, both keyed by full file name) and cached best scores (HighestScore). The
' constructor creates or extends that file's tables and columns. Each public method that touches
' the catalogue then reads the whole file into a fresh DataSet, changes it and writes it back, so
' the file on disk is the only state shared between calls. New files are parsed through
' clsMIDIFileInfo, and RefreshLocalMIDIFileXML rescans the stored folders and drops rows whose
' files are gone or no longer lie under a stored folder.
Option Explicit On
Imports System.IO
Public Class clsLocalMIDIFileXML

#Region "Variables and Properties"
  ''' <summary>
  ''' One catalogue row plus two best scores for its ID, as filled by GetMIDIFileInfoFromXML. The
  ''' Member fields come from the top-ranked HighestScore row for the ID and the Your fields from
  ''' the current user's own row; either group stays at its defaults when no matching row exists.
  ''' </summary>
  Public Structure strucMIDIFileInfo
    ''' <summary>
    ''' Resource ID read from the MIDI file. Several catalogue rows may share one, since the tables
    ''' are keyed by file name; only IDs above zero are sent in server requests.
    ''' </summary>
    Public ID As Integer
    ''' <summary>Include the full file name with path</summary>
    Public MIDIFileName As String
    Public MIDITitle As String
    Public MIDIAlias As String
    Public Author As String
    Public Category As String
    Public Remarks As String
    Public Level As Integer
    Public Fingers As Boolean
    Public DownloadNum As Integer
    Public ReviewNum As Integer
    ''' <summary>
    ''' Read from a Byte column, so stored values lie between 0 and 255.
    ''' </summary>
    Public Rating As Integer
    Public CreatTime As DateTime
    Public EditTime As DateTime
    Public Uploader As strucMemberInfo
    Public MIDILength As Integer
    Public BarNum As Integer
    Public NoteNum As Integer
    Public Difficulty As Single
    Public YourHighestScoreCreatTime As DateTime
    Public YourRank As Integer
    Public YourHighestHitRate As Integer
    Public YourHighestScore As Integer
    Public MemberHighestScoreCreatTime As DateTime
    Public MemberRank As Integer
    Public MemberHighestHitRate As Integer
    Public MemberHighestScore As Integer
    Public HighestScoreMember As strucMemberInfo
  End Structure

  Public Structure strucMemberInfo
    Public MemberID As Integer
    Public NickName As String
  End Structure
  ''' <summary>
  ''' Score record handed to SaveHighestScore. A Creater.MemberID of zero or less means there is no
  ''' score, and for the user's own score a Rank of zero or less is skipped as well.
  ''' </summary>
  Public Structure strucHighestScore
    Public CreatTime As DateTime
    Public HitRate As Integer
    Public Score As Integer
    Public Creater As strucMemberInfo
    Public Rank As Integer
  End Structure
  ''' <summary>
  ''' Orders boxed strucMIDIFileInfo values by ascending ID, with Nothing before any value. An
  ''' object of another type throws at the cast, which sits outside the Try.
  ''' </summary>
  Private Class CompareForMIDIResourceIDCls
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
      If x Is Nothing And y Is Nothing Then Return 0
      If x Is Nothing Then Return -1
      If y Is Nothing Then Return 1

      Dim intTemp As Integer
      Dim strucTempX As strucMIDIFileInfo = CType(x, strucMIDIFileInfo)
      Dim strucTempY As strucMIDIFileInfo = CType(y, strucMIDIFileInfo)
      Try
        If strucTempX.ID = strucTempY.ID Then
          intTemp = strucTempX.ID - strucTempY.ID
          If intTemp = 0 Then Return 0
          If intTemp < 0 Then Return -1
          If intTemp > 0 Then Return 1
        End If
        intTemp = strucTempX.ID - strucTempY.ID
        If intTemp = 0 Then Return 0
        If intTemp < 0 Then Return -1
        If intTemp > 0 Then Return 1
      Catch ex As Exception
        Return 0
      End Try
    End Function
  End Class
#End Region
  ''' <summary>
  ''' Must run before the other methods, which index the four tables by name; a table that is
  ''' missing would come back as Nothing and fail on first use.
  ''' </summary>
  Public Sub New()
    CreatLocalMIDIXML()
  End Sub
  ''' <summary>
  ''' Matches by substring of whole folder names, so a file in any subfolder of a stored path counts
  ''' as inside it, and one in a sibling folder whose name only begins alike does not. Returns
  ''' False when no paths are stored.
  ''' </summary>
  Public Function ISInMIDIPath(ByVal strMIDIFile As String, ByVal dsDataSet As DataSet) As Boolean
    Dim drRows As DataRow() = dsDataSet.Tables("LocalMIDIPath").Select()
    For Each drRow As DataRow In drRows
      ' Appending the separator to both sides is what makes only whole folder names match:
      ' C:\Music\Pop\a.mid becomes C:\Music\Pop\a.mid\, which contains C:\Music\ but not C:\Mus\.
      If InStr(strMIDIFile & Path.DirectorySeparatorChar, CType(drRow.Item("LocalMIDIPathName"), String) & Path.DirectorySeparatorChar) > 0 Then
        Return True
      End If
    Next
    Return False
  End Function
  ''' <summary>
  ''' Removes the given stored folder and every stored folder beneath it, but only from the caller's
  ''' DataSet; the caller must write the file. With C:\Music passed, C:\Music and C:\Music\Pop are
  ''' removed while C:\Musical is kept.
  ''' </summary>
  Public Function DeleteChildOfMIDIPath(ByVal strMIDIPath As String, ByVal dsDataSet As DataSet) As Boolean
    Dim drRows As DataRow() = dsDataSet.Tables("LocalMIDIPath").Select()
    ' Select returns a separate array, so rows can be removed from the table while this loop runs
    ' over it.
    For Each drRow As DataRow In drRows
      If InStr(CType(drRow.Item("LocalMIDIPathName"), String) & Path.DirectorySeparatorChar, strMIDIPath & Path.DirectorySeparatorChar) > 0 Then
        dsDataSet.Tables("LocalMIDIPath").Rows.Remove(drRow)
        dsDataSet.Tables("LocalMIDIPath").AcceptChanges()
      End If
    Next
  End Function
  ''' <summary>
  ''' A missing file starts from an empty DataSet, while an existing one keeps its rows and only
  ''' gains absent tables and columns. It is then written back so that later reads see the full
  ''' layout.
  ''' </summary>
  Private Sub CreatLocalMIDIXML()
    Dim dsXML As DataSet
    If File.Exists(strLocalMIDIXMLFile) = False Then
      dsXML = New DataSet()
    Else
      dsXML = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
    End If
    FixTableStructure(dsXML)
    WriteXmlFileFromDataSet(strLocalMIDIXMLFile, dsXML)
  End Sub
  ''' <summary>
  ''' Adds a row for one file to the table named by strType (LocalMIDIFile or NetMIDIFile), parsing
  ''' the file with clsMIDIFileInfo. An existing row is reparsed only when bolUpdate is set. For
  ''' library files, the file's folder is then recorded unless a stored folder already covers it.
  ''' </summary>
  Public Sub SaveMIDIFileInfoInXML(ByVal strType As String, ByVal strMIDIFileName As String, Optional ByVal bolUpdate As Boolean = False)
    Dim dsDataSetup As New DataSet
    Dim drMIDI As DataRow
    Dim drPath As DataRow
    Dim intID As Integer
    Dim MIDIInfo As clsMIDIFileInfo = New clsMIDIFileInfo
    dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
    ' Single quotes are doubled so a name such as a'b.mid stays a valid literal inside the filter.
    Dim drRows As DataRow() = dsDataSetup.Tables(strType).Select("MIDIFileName='" & strMIDIFileName.Replace("'", "''") & "'")
    If drRows.Length = 0 Then  '路径不存在
      drMIDI = dsDataSetup.Tables(strType).NewRow
      MIDIInfo.MIDIFile = strMIDIFileName
      ' An empty MIDIFile after assignment ends the call before anything is written. An unreadable
      ' file therefore leaves no row, and for library files its folder is not recorded by this
      ' method either.
      If MIDIInfo.MIDIFile = "" Then Return
      intID = CInt(MIDIInfo.MidiInfo.MIDIResourceID)
      ' Columns not set here, such as Author, Category and the upload fields, take the defaults
      ' given by FixMIDIFileTableStructure.
      drMIDI("ID") = MIDIInfo.MidiInfo.MIDIResourceID
      drMIDI("MIDIFileName") = strMIDIFileName
      drMIDI("Title") = MIDIInfo.MidiInfo.Title
      drMIDI("Level") = MIDIInfo.MidiInfo.MIDIResourceLevel
      drMIDI("Fingers") = MIDIInfo.MidiInfo.Fingers
      drMIDI("MIDILength") = MIDIInfo.MidiInfo.MidiLength
      drMIDI("MIDITickLength") = MIDIInfo.MidiInfo.MidiTickLength
      drMIDI("TrackNum") = MIDIInfo.MidiInfo.NumberOfTracks
      drMIDI("BarNum") = MIDIInfo.MidiInfo.BarLine.Length
      drMIDI("NoteNum") = MIDIInfo.MidiInfo.NumberOfNotes
      drMIDI("Difficulty") = MIDIInfo.MidiDifficulty
      dsDataSetup.Tables(strType).Rows.Add(drMIDI)
      '----------------------推送报文
      If intID > 0 Then ' 保证发出的ID是有效的
        ' These requests go out before the new row is written to the file below. The date passed
        ' is the same value the table layout uses as the default for CreatTime and EditTime.
        IXRAVELNet.RequestMIDIDetailsInfo(intID, "1900-1-1 0:0:0")
        IXRAVELNet.RequestMIDIDynamicInfo(intID)
        ' With no logged-in member (ID zero or less), only the personal score request is skipped.
        If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID > 0 Then
          IXRAVELNet.RequestMIDIHighestScore(intID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        End If
      End If

    Else    '路径存在
      drMIDI = drRows(0)
      If bolUpdate Then
        ' Reparsing overwrites the parsed columns only. It keeps the key MIDIFileName and the
        ' columns filled from elsewhere, such as Author, Remarks and the upload fields.
        MIDIInfo.MIDIFile = strMIDIFileName
        If MIDIInfo.MIDIFile = "" Then Return
        intID = CInt(MIDIInfo.MidiInfo.MIDIResourceID)
        drMIDI("ID") = MIDIInfo.MidiInfo.MIDIResourceID
        drMIDI("Title") = MIDIInfo.MidiInfo.Title
        drMIDI("Level") = MIDIInfo.MidiInfo.MIDIResourceLevel
        drMIDI("Fingers") = MIDIInfo.MidiInfo.Fingers
        drMIDI("MIDILength") = MIDIInfo.MidiInfo.MidiLength
        drMIDI("MIDITickLength") = MIDIInfo.MidiInfo.MidiTickLength
        drMIDI("TrackNum") = MIDIInfo.MidiInfo.NumberOfTracks
        drMIDI("BarNum") = MIDIInfo.MidiInfo.BarLine.Length
        drMIDI("NoteNum") = MIDIInfo.MidiInfo.NumberOfNotes
        drMIDI("Difficulty") = MIDIInfo.MidiDifficulty

      Else
        intID = CInt(drMIDI("ID"))
      End If
    End If
    dsDataSetup.Tables(strType).AcceptChanges()
    WriteXmlFileFromDataSet(strLocalMIDIXMLFile, dsDataSetup)
    '----------------------------路径保存----------------------------------
    ' Only a library file's folder is a library folder; downloaded files stay out of the scan.
    If strType = "LocalMIDIFile" AndAlso Not ISInMIDIPath(strMIDIFileName, dsDataSetup) Then
      ' The file's own folder is recorded, so the first file saved from C:\Music\Pop records
      ' C:\Music\Pop, not C:\Music.
      drPath = dsDataSetup.Tables("LocalMIDIPath").NewRow
      drPath.Item("LocalMIDIPathName") = Path.GetDirectoryName(strMIDIFileName)
      dsDataSetup.Tables("LocalMIDIPath").Rows.Add(drPath)
      dsDataSetup.AcceptChanges()
      WriteXmlFileFromDataSet(strLocalMIDIXMLFile, dsDataSetup)
    End If
  End Sub
  ''' <summary>
  ''' Only the LocalMIDIFile table is searched, so a downloaded file with this ID gives False.
  ''' </summary>
  Public Function MIDIFileInLocalXML(ByVal intMIDIID As Integer) As Boolean
    Dim dsDataSetup As New DataSet
    dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
    Dim drRows As DataRow() = dsDataSetup.Tables("LocalMIDIFile").Select("ID=" & intMIDIID & "")
    If drRows.Length > 0 Then
      Return True
    Else
      Return False
    End If
  End Function
  ''' <summary>
  ''' Returns an empty string for an ID of zero or less and when no row matches. Only LocalMIDIFile
  ''' is searched, and when several rows share the ID, the first row Select returns wins.
  ''' </summary>
  Public Function GetMIDIFIleNameFromXMLWithID(ByVal intMIDIID As Integer) As String
    GetMIDIFIleNameFromXMLWithID = ""
    If intMIDIID > 0 Then
      Dim dsDataSetup As New DataSet
      Dim drRows As DataRow()
      dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
      drRows = dsDataSetup.Tables("LocalMIDIFile").Select("ID='" & intMIDIID & "'")
      If drRows.Length > 0 Then
        GetMIDIFIleNameFromXMLWithID = CStr(drRows(0).Item("MIDIFileName"))
      Else

      End If
    Else

    End If
  End Function
  ''' <summary>
  ''' Returns Nothing when the file is not on disk or cannot be parsed. Otherwise the row is created
  ''' if needed and then read back together with the stored scores.
  ''' </summary>
  Public Function GetMIDIFileInfoFromXML(ByVal strType As String, ByVal strMIDIFileName As String) As strucMIDIFileInfo
    ' Unlike SaveMIDIFileInfoInXML, this method records a library folder before parsing. A file
    ' that fails to parse therefore still leaves its folder stored, which later scans will then
    ' cover.
    If IO.File.Exists(strMIDIFileName) Then
      Dim dsDataSetup As New DataSet
      Dim strucTemp As New strucMIDIFileInfo
      Dim drPath As DataRow
      dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
      Dim drRows As DataRow() = dsDataSetup.Tables(strType).Select("MIDIFileName='" & strMIDIFileName.Replace("'", "''") & "'")
      If drRows.Length = 0 Then
        If strType = "LocalMIDIFile" Then
          '----------------------------路径保存----------------------------------
          If Not ISInMIDIPath(strMIDIFileName, dsDataSetup) Then
            drPath = dsDataSetup.Tables("LocalMIDIPath").NewRow
            drPath.Item("LocalMIDIPathName") = Path.GetDirectoryName(strMIDIFileName)
            dsDataSetup.Tables("LocalMIDIPath").Rows.Add(drPath)
            dsDataSetup.AcceptChanges()
            WriteXmlFileFromDataSet(strLocalMIDIXMLFile, dsDataSetup)
          End If
        End If
      End If
      ' Called without bolUpdate, so a file already in the table is not reparsed. The DataSet is
      ' read again afterwards because this call wrote its own copy of the file.
      SaveMIDIFileInfoInXML(strType, strMIDIFileName)
      dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
      drRows = dsDataSetup.Tables(strType).Select("MIDIFileName='" & strMIDIFileName.Replace("'", "''") & "'")
      ' A file that could not be parsed got no row, and is treated like a missing file.
      If drRows.Length = 0 Then Return Nothing
      GetMIDIFileInfoFromXML.ID = CInt(drRows(0)("ID"))
      GetMIDIFileInfoFromXML.MIDIFileName = CStr(drRows(0)("MIDIFileName"))
      GetMIDIFileInfoFromXML.MIDITitle = CStr(drRows(0)("Title"))
      GetMIDIFileInfoFromXML.MIDIAlias = CStr(drRows(0)("MIDIAlias"))
      GetMIDIFileInfoFromXML.Author = CStr(drRows(0)("Author"))
      GetMIDIFileInfoFromXML.Category = CStr(drRows(0)("Category"))
      GetMIDIFileInfoFromXML.Remarks = CStr(drRows(0)("Remarks"))
      GetMIDIFileInfoFromXML.Level = CInt(drRows(0)("Level"))
      GetMIDIFileInfoFromXML.Fingers = CBool(drRows(0)("Fingers"))
      GetMIDIFileInfoFromXML.DownloadNum = CInt(drRows(0)("DownloadNum"))
      GetMIDIFileInfoFromXML.ReviewNum = CInt(drRows(0)("ReviewNum"))
      GetMIDIFileInfoFromXML.Rating = CInt(drRows(0)("Rating"))

      GetMIDIFileInfoFromXML.Uploader.MemberID = CInt(drRows(0)("UploaderID"))
      GetMIDIFileInfoFromXML.Uploader.NickName = CStr(drRows(0)("UploaderNickName"))
      GetMIDIFileInfoFromXML.CreatTime = CDate(drRows(0)("CreatTime"))
      GetMIDIFileInfoFromXML.EditTime = CDate(drRows(0)("EditTime"))
      GetMIDIFileInfoFromXML.MIDILength = CInt(drRows(0)("MIDILength"))
      GetMIDIFileInfoFromXML.BarNum = CInt(drRows(0)("BarNum"))
      GetMIDIFileInfoFromXML.NoteNum = CInt(drRows(0)("NoteNum"))
      GetMIDIFileInfoFromXML.Difficulty = CSng(drRows(0)("Difficulty"))

      ' Takes the best score overall for this ID, ordered by hit rate first and score second.
      ' Among rows (90, 5000), (90, 6000) and (85, 9000), the row (90, 6000) is taken.
      drRows = dsDataSetup.Tables("HighestScore").Select("ID='" & GetMIDIFileInfoFromXML.ID & "'", "HitRate desc,Score desc")
      If drRows.Length > 0 Then
        GetMIDIFileInfoFromXML.MemberHighestScoreCreatTime = CDate(drRows(0)("CreatTime"))
        GetMIDIFileInfoFromXML.MemberHighestHitRate = CInt(drRows(0)("HitRate"))
        GetMIDIFileInfoFromXML.MemberHighestScore = CInt(drRows(0)("Score"))
        GetMIDIFileInfoFromXML.MemberRank = CInt(drRows(0)("Rank"))
        GetMIDIFileInfoFromXML.HighestScoreMember.MemberID = CInt(drRows(0)("MemberID"))
        ' Appending an empty string turns a DBNull nickname into an empty string instead of
        ' failing the conversion.
        GetMIDIFileInfoFromXML.HighestScoreMember.NickName = CStr(drRows(0)("MemberNickName") & "")
      End If
      ' Looks up the current user's own best row. When that user holds the overall best, this
      ' lookup and the one above can land on the same row.
      drRows = dsDataSetup.Tables("HighestScore").Select("ID='" & GetMIDIFileInfoFromXML.ID & "' and memberid=" & IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID & "", "HitRate desc,Score desc")
      If drRows.Length > 0 Then
        GetMIDIFileInfoFromXML.YourHighestScoreCreatTime = CDate(drRows(0)("CreatTime"))
        GetMIDIFileInfoFromXML.YourHighestHitRate = CInt(drRows(0)("HitRate"))
        GetMIDIFileInfoFromXML.YourHighestScore = CInt(drRows(0)("Score"))
        GetMIDIFileInfoFromXML.YourRank = CInt(drRows(0)("Rank"))
      End If

      dsDataSetup.Dispose()
      Return GetMIDIFileInfoFromXML
    Else
      ' Nothing for this structure gives every field its default, so callers see ID 0 and a
      ' MIDIFileName of Nothing.
      Return Nothing
    End If
  End Function
  ''' <summary>
  ''' Each call touches only its own table, adding it if it is absent, so the order of the four
  ''' calls does not affect the result.
  ''' </summary>
  Private Sub FixTableStructure(ByVal dsDataSetup As DataSet)
    FixMIDIPathTableStructure(dsDataSetup)
    FixMIDIFileTableStructure(dsDataSetup, "LocalMIDIFile")
    FixMIDIFileTableStructure(dsDataSetup, "NetMIDIFile")
    FixHighestScoreTableStructure(dsDataSetup)
  End Sub
  Private Sub FixMIDIPathTableStructure(ByVal dsDataSetup As DataSet)
    Dim dtTable As DataTable
    If IsNothing(dsDataSetup.Tables("LocalMIDIPath")) Then
      dsDataSetup.Tables.Add("LocalMIDIPath")
    End If
    dtTable = dsDataSetup.Tables("LocalMIDIPath")
    If IsNothing(dtTable.Columns.Item("LocalMIDIPathName")) Then
      dtTable.Columns.Add("LocalMIDIPathName")
      dtTable.Columns.Item("LocalMIDIPathName").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("LocalMIDIPathName").DefaultValue = ""
      ' The primary key is set only when the column itself is created here. A file read with the
      ' column already present keeps whatever key the read gave it.
      Dim dcPrimaryKey(1) As DataColumn
      dcPrimaryKey(0) = dtTable.Columns("LocalMIDIPathName")
      dtTable.PrimaryKey = dcPrimaryKey
    End If
    dtTable = Nothing
  End Sub
#Region "KeyTable的标准化"
  ''' <summary>
  ''' Shared by LocalMIDIFile and NetMIDIFile so that both tables get the same columns. Each absent
  ''' column is added with its type and a default, and NewRow puts those defaults into every column
  ''' that SaveMIDIFileInfoInXML leaves unset.
  ''' </summary>
  Private Sub FixMIDIFileTableStructure(ByVal dsDataSetup As DataSet, ByVal strType As String)
    Dim dtTable As DataTable
    If IsNothing(dsDataSetup.Tables(strType)) Then
      dsDataSetup.Tables.Add(strType)
    End If
    dtTable = dsDataSetup.Tables(strType)
    If IsNothing(dtTable.Columns.Item("ID")) Then
      dtTable.Columns.Add("ID")
      dtTable.Columns.Item("ID").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("ID").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("MIDIFileName")) Then
      dtTable.Columns.Add("MIDIFileName")
      dtTable.Columns.Item("MIDIFileName").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("MIDIFileName").DefaultValue = ""
      Dim dcPrimaryKey(1) As DataColumn
      dcPrimaryKey(0) = dtTable.Columns("MIDIFileName")
      dtTable.PrimaryKey = dcPrimaryKey
    End If
    If IsNothing(dtTable.Columns.Item("Title")) Then
      dtTable.Columns.Add("Title")
      dtTable.Columns.Item("Title").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("Title").DefaultValue = ""
    End If
    If IsNothing(dtTable.Columns.Item("Level")) Then
      dtTable.Columns.Add("Level")
      dtTable.Columns.Item("Level").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("Level").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("Fingers")) Then
      dtTable.Columns.Add("Fingers")
      dtTable.Columns.Item("Fingers").DataType = Type.GetType("System.Boolean")
      dtTable.Columns.Item("Fingers").DefaultValue = False
    End If
    If IsNothing(dtTable.Columns.Item("DownloadNum")) Then
      dtTable.Columns.Add("DownloadNum")
      dtTable.Columns.Item("DownloadNum").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("DownloadNum").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("ReviewNum")) Then
      dtTable.Columns.Add("ReviewNum")
      dtTable.Columns.Item("ReviewNum").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("ReviewNum").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("Rating")) Then
      dtTable.Columns.Add("Rating")
      ' Byte limits stored ratings to 0 through 255.
      dtTable.Columns.Item("Rating").DataType = Type.GetType("System.Byte")
      dtTable.Columns.Item("Rating").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("UploaderID")) Then
      dtTable.Columns.Add("UploaderID")
      dtTable.Columns.Item("UploaderID").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("UploaderID").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("UploaderNickName")) Then
      dtTable.Columns.Add("UploaderNickName")
      dtTable.Columns.Item("UploaderNickName").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("UploaderNickName").DefaultValue = ""
    End If
    If IsNothing(dtTable.Columns.Item("MIDIAlias")) Then
      dtTable.Columns.Add("MIDIAlias")
      dtTable.Columns.Item("MIDIAlias").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("MIDIAlias").DefaultValue = ""
    End If
    If IsNothing(dtTable.Columns.Item("Author")) Then
      dtTable.Columns.Add("Author")
      dtTable.Columns.Item("Author").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("Author").DefaultValue = ""
    End If
    If IsNothing(dtTable.Columns.Item("Category")) Then
      dtTable.Columns.Add("Category")
      dtTable.Columns.Item("Category").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("Category").DefaultValue = ""
    End If
    If IsNothing(dtTable.Columns.Item("Remarks")) Then
      dtTable.Columns.Add("Remarks")
      dtTable.Columns.Item("Remarks").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("Remarks").DefaultValue = ""
    End If
    If IsNothing(dtTable.Columns.Item("CreatTime")) Then
      dtTable.Columns.Add("CreatTime")
      dtTable.Columns.Item("CreatTime").DataType = Type.GetType("System.DateTime")
      dtTable.Columns.Item("CreatTime").DefaultValue = "1900-1-1 0:0:0" ' 以默认值标识为未更新
    End If
    If IsNothing(dtTable.Columns.Item("EditTime")) Then
      dtTable.Columns.Add("EditTime")
      dtTable.Columns.Item("EditTime").DataType = Type.GetType("System.DateTime")
      dtTable.Columns.Item("EditTime").DefaultValue = "1900-1-1 0:0:0" ' 以默认值标识为未更新
    End If
    If IsNothing(dtTable.Columns.Item("MIDILength")) Then
      dtTable.Columns.Add("MIDILength")
      dtTable.Columns.Item("MIDILength").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("MIDILength").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("MIDITickLength")) Then
      dtTable.Columns.Add("MIDITickLength")
      dtTable.Columns.Item("MIDITickLength").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("MIDITickLength").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("TrackNum")) Then
      dtTable.Columns.Add("TrackNum")
      dtTable.Columns.Item("TrackNum").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("TrackNum").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("BarNum")) Then
      dtTable.Columns.Add("BarNum")
      dtTable.Columns.Item("BarNum").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("BarNum").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("NoteNum")) Then
      dtTable.Columns.Add("NoteNum")
      dtTable.Columns.Item("NoteNum").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("NoteNum").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("Difficulty")) Then
      dtTable.Columns.Add("Difficulty")
      dtTable.Columns.Item("Difficulty").DataType = Type.GetType("System.Single")
      dtTable.Columns.Item("Difficulty").DefaultValue = 0
    End If
    dtTable = Nothing
  End Sub
  ''' <summary>
  ''' No primary key is set, so the table can hold several rows for one ID; the lookups tell them
  ''' apart by MemberID and by the hit-rate and score order.
  ''' </summary>
  Private Sub FixHighestScoreTableStructure(ByVal dsDataSetup As DataSet)
    Dim dtTable As DataTable
    If IsNothing(dsDataSetup.Tables("HighestScore")) Then
      dsDataSetup.Tables.Add("HighestScore")
    End If
    dtTable = dsDataSetup.Tables("HighestScore")
    If IsNothing(dtTable.Columns.Item("ID")) Then
      dtTable.Columns.Add("ID")
      dtTable.Columns.Item("ID").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("ID").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("CreatTime")) Then
      dtTable.Columns.Add("CreatTime")
      dtTable.Columns.Item("CreatTime").DataType = Type.GetType("System.DateTime")
      dtTable.Columns.Item("CreatTime").DefaultValue = "1900-1-1 0:0:0" ' 以默认值标识为未更新
    End If
    If IsNothing(dtTable.Columns.Item("HitRate")) Then
      dtTable.Columns.Add("HitRate")
      dtTable.Columns.Item("HitRate").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("HitRate").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("Score")) Then
      dtTable.Columns.Add("Score")
      dtTable.Columns.Item("Score").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("Score").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("MemberID")) Then
      dtTable.Columns.Add("MemberID")
      dtTable.Columns.Item("MemberID").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("MemberID").DefaultValue = 0
    End If
    If IsNothing(dtTable.Columns.Item("MemberNickName")) Then
      dtTable.Columns.Add("MemberNickName")
      dtTable.Columns.Item("MemberNickName").DataType = Type.GetType("System.String")
      dtTable.Columns.Item("MemberNickName").DefaultValue = ""
    End If
    If IsNothing(dtTable.Columns.Item("Rank")) Then
      dtTable.Columns.Add("Rank")
      dtTable.Columns.Item("Rank").DataType = Type.GetType("System.Int32")
      dtTable.Columns.Item("Rank").DefaultValue = 0
    End If
    dtTable = Nothing
  End Sub
#End Region

#Region "从服务器返回信息"
  ''' <summary>
  ''' Stores the overall best and the user's own best score for one ID in HighestScore. It then
  ''' copies the title and level onto the matching library row and writes the file once at the end.
  ''' </summary>
  Public Sub SaveHighestScore(ByVal intID As Integer, ByVal strTitle As String, ByVal intLevel As Integer, ByVal MemberHighestScore As strucHighestScore, ByVal YourHighestScore As strucHighestScore)
    Dim dsDataSetup As DataSet
    Dim drHighestScore As DataRow
    Dim drRows As DataRow()
    dsDataSetup = New DataSet
    dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
    If MemberHighestScore.Creater.MemberID > 0 Then
      ' The overall best overwrites whatever row currently ranks first for the ID, whoever owns
      ' it, so the previous best is replaced rather than kept beside it. For example, a top row
      ' for member 3 becomes member 4's row when member 4 is reported as best.
      drRows = dsDataSetup.Tables("HighestScore").Select("id=" & intID & "", "hitrate desc,score desc")
      If drRows.Length = 0 Then
        drHighestScore = dsDataSetup.Tables("HighestScore").NewRow
        drHighestScore("ID") = intID
        drHighestScore("CreatTime") = MemberHighestScore.CreatTime
        drHighestScore("HitRate") = MemberHighestScore.HitRate
        drHighestScore("Score") = MemberHighestScore.Score
        drHighestScore("MemberID") = MemberHighestScore.Creater.MemberID
        drHighestScore("MemberNickName") = MemberHighestScore.Creater.NickName
        drHighestScore("Rank") = MemberHighestScore.Rank
        dsDataSetup.Tables("HighestScore").Rows.Add(drHighestScore)
      Else
        drRows(0)("CreatTime") = MemberHighestScore.CreatTime
        drRows(0)("HitRate") = MemberHighestScore.HitRate
        drRows(0)("Score") = MemberHighestScore.Score
        drRows(0)("MemberID") = MemberHighestScore.Creater.MemberID
        drRows(0)("MemberNickName") = MemberHighestScore.Creater.NickName
        drRows(0)("Rank") = MemberHighestScore.Rank
      End If
    End If
    ' The user's own score is saved only when it carries both a member ID and a rank above zero.
    ' It updates that member's top row for the ID, or adds one if the overall-best step above took
    ' over the member's previous row.
    If YourHighestScore.Creater.MemberID > 0 And YourHighestScore.Rank > 0 Then
      drRows = dsDataSetup.Tables("HighestScore").Select("id=" & intID & " and memberid=" & YourHighestScore.Creater.MemberID & "", "hitrate desc,score desc")
      If drRows.Length = 0 Then
        drHighestScore = dsDataSetup.Tables("HighestScore").NewRow
        drHighestScore("ID") = intID
        drHighestScore("CreatTime") = YourHighestScore.CreatTime
        drHighestScore("HitRate") = YourHighestScore.HitRate
        drHighestScore("Score") = YourHighestScore.Score
        drHighestScore("MemberID") = YourHighestScore.Creater.MemberID
        drHighestScore("MemberNickName") = YourHighestScore.Creater.NickName
        If YourHighestScore.Rank > 0 Then drHighestScore("Rank") = YourHighestScore.Rank
        dsDataSetup.Tables("HighestScore").Rows.Add(drHighestScore)
      Else
        drRows(0)("CreatTime") = YourHighestScore.CreatTime
        drRows(0)("HitRate") = YourHighestScore.HitRate
        drRows(0)("Score") = YourHighestScore.Score
        drRows(0)("MemberID") = YourHighestScore.Creater.MemberID
        drRows(0)("MemberNickName") = YourHighestScore.Creater.NickName
        If YourHighestScore.Rank > 0 Then drRows(0)("Rank") = YourHighestScore.Rank

      End If
    End If
    dsDataSetup.Tables("HighestScore").AcceptChanges()
    ' Title and level go only to the first LocalMIDIFile row with this ID; NetMIDIFile rows are
    ' not touched.
    drRows = dsDataSetup.Tables("LocalMIDIFile").Select("id=" & intID & "")
    If drRows.Length > 0 Then
      drRows(0)("Title") = strTitle
      drRows(0)("Level") = intLevel
    End If
    dsDataSetup.Tables("LocalMIDIFile").AcceptChanges()
    WriteXmlFileFromDataSet(strLocalMIDIXMLFile, dsDataSetup)
  End Sub
#End Region

  ''' <summary>
  ''' Rescans every stored library folder that still exists and drops folders that are gone. It then
  ''' removes library rows whose file is missing or outside all stored folders, and downloaded rows
  ''' whose file is missing, before writing the file.
  ''' </summary>
  Public Sub RefreshLocalMIDIFileXML()
    Dim dsDataSetup As DataSet
    Dim drRow As DataRow
    Dim intRowIndex As Integer
    Dim strMIDIFileName As String
    dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
    If Not IsNothing(dsDataSetup.Tables("LocalMIDIPath")) Then
      ' Walked from the end so that a removed row does not shift the rows still to visit. The scan
      ' adds no folder rows, because each file it finds already lies under the stored folder being
      ' scanned, so the index stays valid after the re-read.
      For intRowIndex = dsDataSetup.Tables("LocalMIDIPath").Rows.Count - 1 To 0 Step -1
        drRow = dsDataSetup.Tables("LocalMIDIPath").Rows(intRowIndex)
        If Directory.Exists(CStr(drRow.Item("LocalMIDIPathName"))) Then
          SearchMIDIInfo(CStr(drRow.Item("LocalMIDIPathName")))
          ' Re-read so the rows the scan wrote to the file are present before the file checks
          ' below.
          dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
        Else
          dsDataSetup.Tables("LocalMIDIPath").Rows.Remove(drRow)
          ' Written at once, or the next folder's re-read would bring the row back.
          WriteXmlFileFromDataSet(strLocalMIDIXMLFile, dsDataSetup)
        End If
      Next
      For intRowIndex = dsDataSetup.Tables("LocalMIDIFile").Rows.Count - 1 To 0 Step -1
        drRow = dsDataSetup.Tables("LocalMIDIFile").Rows(intRowIndex)
        strMIDIFileName = CStr(drRow.Item("MIDIFileName"))
        If Not IO.File.Exists(strMIDIFileName) Then
          dsDataSetup.Tables("LocalMIDIFile").Rows.Remove(drRow)
        End If
        ' A row already removed just above is checked again here; the second Remove then throws,
        ' and the empty Catch absorbs it. Rows under a folder dropped by DeleteChildOfMIDIPath
        ' leave the catalogue at this step.
        If Not ISInMIDIPath(strMIDIFileName, dsDataSetup) Then
          Try
            dsDataSetup.Tables("LocalMIDIFile").Rows.Remove(drRow)
          Catch ex As Exception

          End Try
        End If
        dsDataSetup.AcceptChanges()
      Next
    ElseIf Not IsNothing(dsDataSetup.Tables("LocalMIDIFile")) Then
      For intRowIndex = dsDataSetup.Tables("LocalMIDIFile").Rows.Count - 1 To 0 Step -1
        drRow = dsDataSetup.Tables("LocalMIDIFile").Rows(intRowIndex)
        dsDataSetup.Tables("LocalMIDIFile").Rows.Remove(drRow)
        dsDataSetup.Tables("LocalMIDIFile").AcceptChanges()
      Next
    End If
    ' Downloaded files are kept wherever they are stored and dropped only when the file no longer
    ' exists.
    For intRowIndex = dsDataSetup.Tables("NetMIDIFile").Rows.Count - 1 To 0 Step -1
      drRow = dsDataSetup.Tables("NetMIDIFile").Rows(intRowIndex)
      If Not IO.File.Exists(CStr(drRow.Item("MIDIFileName"))) Then
        dsDataSetup.Tables("NetMIDIFile").Rows.Remove(drRow)
        dsDataSetup.AcceptChanges()
      End If
    Next
    WriteXmlFileFromDataSet(strLocalMIDIXMLFile, dsDataSetup)
  End Sub
  ''' <summary>
  ''' Adds every .mid file under the folder, subfolders included, that is not yet in LocalMIDIFile.
  ''' </summary>
  Private Sub SearchMIDIInfo(ByVal strMIDIPath As String)
    Dim strMIDIPathName As String
    Dim strMIDIFileName As String
    Dim strMIDIFilesName As String()
    Dim drRows As DataRow()
    Dim dsDataSetup As DataSet
    ' Subfolders are scanned first, depth first, and each one writes the file before this level
    ' reads it.
    For Each strMIDIPathName In Directory.GetDirectories(strMIDIPath)
      ''搜集.mid文件
      SearchMIDIInfo(strMIDIPathName)
    Next
    dsDataSetup = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
    ' A three-letter extension pattern in Directory.GetFiles also matches longer extensions that
    ' begin with mid, such as .midi.
    strMIDIFilesName = Directory.GetFiles(strMIDIPath, "*.mid")
    For Each strMIDIFileName In strMIDIFilesName
      drRows = dsDataSetup.Tables("LocalMIDIFile").Select("MIDIFileName='" & strMIDIFileName.Replace("'", "''") & "'")
      ' Only names not yet in the table are saved, so a scan never reparses an existing row. Each
      ' new file costs a full read and write of the XML file and, for a positive ID, a round of
      ' server requests.
      If drRows.Length = 0 Then
        SaveMIDIFileInfoInXML("LocalMIDIFile", strMIDIFileName)
      End If
    Next
  End Sub
End Class
