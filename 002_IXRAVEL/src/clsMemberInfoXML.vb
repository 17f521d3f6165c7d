' Keeps per-member settings in one XML file whose path is held in strMemberInfoXMLFile, in two
' tables keyed by MemberID: SendTextSetup for the send key and text font, and ShowLocalMIDILevel
' for a MIDI level and its flag. Constructing an instance loads the file, or starts a new DataSet
' if the file is missing, adds any missing tables and columns, and writes the file back. No data
' is cached in memory. Each property get or set reads the whole file again and finds this member's
' row. If the row is missing, a default row is written to the file first and the file is read
' again. A set then changes one column and writes the whole DataSet back, so each assignment saves
' on its own.
Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' Only the member ID is held in memory. All other state lives in the XML file, so two instances
''' with the same ID, or a change made outside this class, are seen at the next property access.
''' </summary>
Public Class clsMemberInfoXML
    ''' <summary>
    ''' Every property reads or writes the row whose MemberID matches this value. Changing it
    ''' through MemberID switches the row, and that member's default row is created on first access
    ''' if needed.
    ''' </summary>
    Private m_MemberID As Integer
    Public Property MemberID() As Integer
        Get
            Return m_MemberID
        End Get
        Set(value As Integer)
            m_MemberID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the stored MIDILevel byte. A get reads the file once if the row exists. If it doesn't,
    ''' the get makes three reads and one write: the first read, the read and write inside
    ''' CreatNewShowLocalMIDILevel, and the read again here.
    ''' </summary>
    Public Property ShowMIDILevel() As Byte
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            ' The filter is built from the integer, so MemberID 42 gives the expression
            ' "MemberID=42". The trailing empty string adds nothing to it.
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewShowLocalMIDILevel(m_MemberID)
                ' The DataSet loaded above was read before CreatNewShowLocalMIDILevel wrote the
                ' new row, so it must be read again. Without this, the Select below would still
                ' return no rows and foundRows(0) would throw.
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            ' If several rows share the same MemberID, only the first one returned by Select is
            ' used.
            Return CByte(foundRows(0)("MIDILevel"))
        End Get
        Set(value As Byte)
            ' A set follows the same load-and-create steps as the get, then changes the first
            ' matching row and writes the whole DataSet back to the file. The value is stored at
            ' once, and nothing needs to be saved later.
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewShowLocalMIDILevel(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("MIDILevel") = value
            ' AcceptChanges marks the edited row as unchanged in memory before the DataSet is
            ' written out whole. Other rows for the same MemberID are left as they were.
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
            dsMember.Dispose()
        End Set
    End Property

    ''' <summary>
    ''' Holds the SpecifyMIDILevel flag from the same ShowLocalMIDILevel row as ShowMIDILevel. A row
    ''' created on first access stores False here.
    ''' </summary>
    Public Property SpecifyShowMIDILevel() As Boolean
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewShowLocalMIDILevel(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            Return CBool(foundRows(0)("SpecifyMIDILevel"))
        End Get
        Set(value As Boolean)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewShowLocalMIDILevel(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("SpecifyMIDILevel") = value
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
            dsMember.Dispose()
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the SendKeyType column of this member's SendTextSetup row. The row is
    ''' created with the Keys.Enter code, 13, when it is missing.
    ''' </summary>
    Public Property SendKeyType() As Integer
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            ' CInt takes the stored value whatever type the loaded column has, because the
            ' returned row comes from the file as it was just read.
            Return CInt(foundRows(0)("SendKeyType"))
        End Get
        Set(value As Integer)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("SendKeyType") = value
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
            dsMember.Dispose()
        End Set
    End Property

    ''' <summary>
    ''' The font properties below all use the same SendTextSetup row as SendKeyType, so the first
    ''' access to any one of them creates the row with all of its defaults.
    ''' </summary>
    Public Property FontName() As String
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            Return CStr(foundRows(0)("FontName"))
        End Get
        Set(value As String)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("FontName") = value
            dsMember.AcceptChanges()
            ' Unlike the MIDI-level setters, this setter and the later ones in this table don't
            ' call Dispose on the DataSet they load.
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
        End Set
    End Property

    Public Property FontSize() As Integer
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            ' The column is created as Byte by FixTableStructure, but the property gets and sets
            ' an Integer.
            Return CInt(foundRows(0)("FontSize"))
        End Get
        Set(value As Integer)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("FontSize") = value
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
        End Set
    End Property

    Public Property ForeColor() As Integer
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            ' The colour is stored as a signed ARGB integer. The default black from
            ' Color.Black.ToArgb() is 0xFF000000, which is stored as -16777216.
            Return CInt(foundRows(0)("ForeColor"))
        End Get
        Set(value As Integer)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("ForeColor") = value
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
        End Set
    End Property

    ''' <summary>
    ''' FontBold, FontItalic and FontUnderLine each hold one style flag, and each starts as False in
    ''' a newly created row.
    ''' </summary>
    Public Property FontBold() As Boolean
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            Return CBool(foundRows(0)("FontBold"))
        End Get
        Set(value As Boolean)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("FontBold") = value
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
        End Set
    End Property

    Public Property FontItalic() As Boolean
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            Return CBool(foundRows(0)("FontItalic"))
        End Get
        Set(value As Boolean)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("FontItalic") = value
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
        End Set
    End Property

    Public Property FontUnderLine() As Boolean
        Get
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            ' FixTableStructure names this column "FontUnderline", with a lower-case l. The lookup
            ' still finds it because DataColumnCollection falls back to a case-insensitive match
            ' when no exact name is found.
            Return CBool(foundRows(0)("FontUnderLine"))
        End Get
        Set(value As Boolean)
            Dim foundRows As DataRow()
            Dim dsMember As DataSet = New DataSet()

            dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            If foundRows.Length = 0 Then
                Call CreatNewSendTextSetup(m_MemberID)
                dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
            End If
            foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & m_MemberID & "")
            foundRows(0)("FontUnderLine") = value
            dsMember.AcceptChanges()
            WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
        End Set
    End Property

    ''' <summary>
    ''' Stores the ID before creating the file. The file is then checked and written back on every
    ''' construction, even when nothing in it changes.
    ''' </summary>
    Public Sub New(ByVal intMemberID As Integer)
        m_MemberID = intMemberID
        Call CreatMemberInfoXML()
    End Sub

    ''' <summary>
    ''' Brings the file up to the current layout. A missing file gets its directory through DirAndMd
    ''' and starts from an empty DataSet. An existing file is loaded so its rows are kept.
    ''' </summary>
    Private Sub CreatMemberInfoXML()
        Dim dsDataSetup As DataSet

        If Not File.Exists(strMemberInfoXMLFile) Then
            Call DirAndMd(Path.GetDirectoryName(strMemberInfoXMLFile), Path.GetFileName(strMemberInfoXMLFile))
            dsDataSetup = New DataSet()
        Else
            dsDataSetup = ReadXmlFileToDataSet(strMemberInfoXMLFile)
        End If
        ' FixTableStructure changes the DataSet in place, and the caller then writes that same
        ' object. No new DataSet is returned.
        Call FixTableStructure(dsDataSetup)
        Call WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsDataSetup)
    End Sub

    ''' <summary>
    ''' Adds only what is missing. Existing tables and columns are left as loaded, whatever their
    ''' type, and no rows are ever added or removed here. Each column is first added by name only,
    ''' and its DataType and DefaultValue are then set on it.
    ''' </summary>
    Private Sub FixTableStructure(ByVal dsDataSetup As DataSet)
        Dim TableSendKeyTypeSetup As DataTable
        Dim TableShowLocalMIDILevel As DataTable

        'SendTextSetup
        If IsNothing(dsDataSetup.Tables("SendTextSetup")) Then
            dsDataSetup.Tables.Add("SendTextSetup")
        End If
        TableSendKeyTypeSetup = dsDataSetup.Tables("SendTextSetup")

        If IsNothing(TableSendKeyTypeSetup.Columns("MemberID")) Then
            TableSendKeyTypeSetup.Columns.Add("MemberID")
            ' MemberID is typed Int32 so that the numeric filter "MemberID=n" used by every
            ' property compares numbers.
            TableSendKeyTypeSetup.Columns("MemberID").DataType = Type.GetType("System.Int32")
            TableSendKeyTypeSetup.Columns("MemberID").DefaultValue = 0
        End If

        If IsNothing(TableSendKeyTypeSetup.Columns("SendKeyType")) Then
            TableSendKeyTypeSetup.Columns.Add("SendKeyType")
            TableSendKeyTypeSetup.Columns("SendKeyType").DataType = Type.GetType("System.Int16")
            ' Keys.Enter is 13, which fits the Int16 type given to this column.
            TableSendKeyTypeSetup.Columns("SendKeyType").DefaultValue = Keys.Enter
        End If

        If IsNothing(TableSendKeyTypeSetup.Columns("FontName")) Then
            TableSendKeyTypeSetup.Columns.Add("FontName")
            TableSendKeyTypeSetup.Columns("FontName").DataType = Type.GetType("System.String")
            TableSendKeyTypeSetup.Columns("FontName").DefaultValue = "宋体"
        End If

        If IsNothing(TableSendKeyTypeSetup.Columns("FontSize")) Then
            TableSendKeyTypeSetup.Columns.Add("FontSize")
            TableSendKeyTypeSetup.Columns("FontSize").DataType = Type.GetType("System.Byte")
            TableSendKeyTypeSetup.Columns("FontSize").DefaultValue = 9
        End If

        If IsNothing(TableSendKeyTypeSetup.Columns("ForeColor")) Then
            TableSendKeyTypeSetup.Columns.Add("ForeColor")
            TableSendKeyTypeSetup.Columns("ForeColor").DataType = Type.GetType("System.Int32")
            ' Color.Black.ToArgb() gives 0xFF000000, which is -16777216 when stored as Int32.
            TableSendKeyTypeSetup.Columns("ForeColor").DefaultValue = Color.Black.ToArgb()
        End If

        If IsNothing(TableSendKeyTypeSetup.Columns("FontBold")) Then
            TableSendKeyTypeSetup.Columns.Add("FontBold")
            TableSendKeyTypeSetup.Columns("FontBold").DataType = Type.GetType("System.Boolean")
            TableSendKeyTypeSetup.Columns("FontBold").DefaultValue = False
        End If

        If IsNothing(TableSendKeyTypeSetup.Columns("FontItalic")) Then
            TableSendKeyTypeSetup.Columns.Add("FontItalic")
            TableSendKeyTypeSetup.Columns("FontItalic").DataType = Type.GetType("System.Boolean")
            TableSendKeyTypeSetup.Columns("FontItalic").DefaultValue = False
        End If

        ' This column gets no DefaultValue. Rows created by CreatNewSendTextSetup still get False
        ' because that method sets every field itself.
        If IsNothing(TableSendKeyTypeSetup.Columns("FontUnderline")) Then
            TableSendKeyTypeSetup.Columns.Add("FontUnderline")
            TableSendKeyTypeSetup.Columns("FontUnderline").DataType = Type.GetType("System.Boolean")
        End If
        TableSendKeyTypeSetup = Nothing

        'ShowLocalMIDILevel
        If IsNothing(dsDataSetup.Tables("ShowLocalMIDILevel")) Then
            ' Same pattern as SendTextSetup. Only the table or columns that are absent are added,
            ' with MemberID again an Int32 so that the property filters work.
            dsDataSetup.Tables.Add("ShowLocalMIDILevel")
        End If
        TableShowLocalMIDILevel = dsDataSetup.Tables("ShowLocalMIDILevel")

        If IsNothing(TableShowLocalMIDILevel.Columns("MemberID")) Then
            TableShowLocalMIDILevel.Columns.Add("MemberID")
            TableShowLocalMIDILevel.Columns("MemberID").DataType = Type.GetType("System.Int32")
            TableShowLocalMIDILevel.Columns("MemberID").DefaultValue = 0
        End If

        If IsNothing(TableShowLocalMIDILevel.Columns("MIDILevel")) Then
            TableShowLocalMIDILevel.Columns.Add("MIDILevel")
            TableShowLocalMIDILevel.Columns("MIDILevel").DataType = Type.GetType("System.Byte")
            TableShowLocalMIDILevel.Columns("MIDILevel").DefaultValue = 0
        End If

        If IsNothing(TableShowLocalMIDILevel.Columns("SpecifyMIDILevel")) Then
            TableShowLocalMIDILevel.Columns.Add("SpecifyMIDILevel")
            TableShowLocalMIDILevel.Columns("SpecifyMIDILevel").DataType = Type.GetType("System.Boolean")
            ' Rows from CreatNewShowLocalMIDILevel store False, because that method sets the field
            ' itself. This default only fills rows added without a value.
            TableShowLocalMIDILevel.Columns("SpecifyMIDILevel").DefaultValue = True
        End If
        TableShowLocalMIDILevel = Nothing
    End Sub

    ''' <summary>
    ''' Reads the file again on its own rather than using the caller's DataSet. That is why every
    ''' caller reloads the file after calling it.
    ''' </summary>
    Private Sub CreatNewSendTextSetup(ByVal intMemberID As Integer)
        Dim foundRows As DataRow()
        Dim dsMember As DataSet = New DataSet()
        Dim row As DataRow

        dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
        foundRows = dsMember.Tables("SendTextSetup").Select("MemberID=" & intMemberID & "")
        ' Checks again before adding, so calling this for a member who already has a row adds
        ' nothing. The file is still rewritten below.
        If foundRows.Length = 0 Then
            row = dsMember.Tables("SendTextSetup").NewRow
            row.Item("MemberID") = intMemberID
            ' Every column is filled in here, so the row's contents don't depend on which column
            ' defaults FixTableStructure set up.
            row.Item("SendKeyType") = Keys.Enter
            row.Item("FontName") = "宋体"
            row.Item("FontSize") = 9
            row.Item("ForeColor") = Color.Black.ToArgb()
            row.Item("FontBold") = False
            row.Item("FontItalic") = False
            row.Item("FontUnderLine") = False
            dsMember.Tables("SendTextSetup").Rows.Add(row)
        End If
        ' Runs whether or not a row was added. The AcceptChanges and the write happen even when no
        ' row was added.
        dsMember.AcceptChanges()
        WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
    End Sub

    ''' <summary>
    ''' Same pattern as CreatNewSendTextSetup, for the ShowLocalMIDILevel table. It re-checks for an
    ''' existing row, adds one only when none exists, and always writes the file.
    ''' </summary>
    Private Sub CreatNewShowLocalMIDILevel(ByVal intMemberID As Integer)
        Dim foundRows As DataRow()
        Dim dsMember As DataSet = New DataSet()
        Dim row As DataRow

        dsMember = ReadXmlFileToDataSet(strMemberInfoXMLFile)
        foundRows = dsMember.Tables("ShowLocalMIDILevel").Select("MemberID=" & intMemberID & "")
        If foundRows.Length = 0 Then
            row = dsMember.Tables("ShowLocalMIDILevel").NewRow
            row.Item("MemberID") = intMemberID
            ' A new member starts with MIDILevel 0 and SpecifyMIDILevel False.
            row.Item("MIDILevel") = 0
            row.Item("SpecifyMIDILevel") = False
            dsMember.Tables("ShowLocalMIDILevel").Rows.Add(row)
        End If
        dsMember.AcceptChanges()
        WriteXmlFileFromDataSet(strMemberInfoXMLFile, dsMember)
    End Sub
End Class
