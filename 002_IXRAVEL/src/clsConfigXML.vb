' Keeps four voice settings in one row of a VoiceSetup table in an XML file: recording and
' playback device index and volume. The file is loaded into a DataSet through ReadXmlFileToDataSet
' and saved through WriteXmlFileFromDataSet. The constructor first brings the file's structure up
' to date. After that, every property get or set reloads the whole file, adds a default row if the
' table is empty, and works on the first row. A set writes the whole DataSet back, and nothing is
' cached, so each access costs a full read and a set costs a write as well.
Imports System.Data
Imports System.IO

Public Class clsConfigXML
    'RecordingDeviceIndex
    Public Property RecordingDeviceIndex() As Integer
        Get
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            ' The file is read again on every access, so a change made to it between calls is seen
            ' here.
            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            ' An empty table gets a default row on first use, so even a get can write the file.
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                ' CreatNewVoiceSetup saves its own DataSet, so the local one must be reloaded from
                ' the file before it holds the new row.
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            ' Select is repeated because the DataSet may have been replaced above. The first row
            ' is taken as the settings, and any further rows are ignored.
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            Return CInt(drFoundRows(0)("RecordingDeviceIndex"))
        End Get
        Set(ByVal value As Integer)
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            ' A RecordingDeviceIndex column added by FixTableStructure is typed Byte, so only 0 to
            ' 255 fits here.
            drFoundRows(0)("RecordingDeviceIndex") = value
            dsXMLFile.AcceptChanges()
            ' The whole DataSet is written back, so the other three settings are saved again as
            ' they were just read.
            WriteXmlFileFromDataSet(strConfigXMLFile, dsXMLFile)
        End Set
    End Property

    'RecordingDeviceVolume
    Public Property RecordingDeviceVolume() As Integer
        Get
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            ' Example on a fresh file: the table is empty, CreatNewVoiceSetup adds the row 0,
            ' 65535, 0, 65535, the file is reread, and this returns 65535.
            Return CInt(drFoundRows(0)("RecordingDeviceVolume"))
        End Get
        Set(ByVal value As Integer)
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            ' A volume column added by FixTableStructure is typed UInt16, so only 0 to 65535 fits.
            drFoundRows(0)("RecordingDeviceVolume") = value
            dsXMLFile.AcceptChanges()
            WriteXmlFileFromDataSet(strConfigXMLFile, dsXMLFile)
        End Set
    End Property

    'PlaybackDeviceIndex
    Public Property PlaybackDeviceIndex() As Integer
        Get
            ' Same read, fill-if-empty and first-row steps as the recording properties, repeated
            ' on their own for each playback setting.
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            Return CInt(drFoundRows(0)("PlaybackDeviceIndex"))
        End Get
        Set(ByVal value As Integer)
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            drFoundRows(0)("PlaybackDeviceIndex") = value
            dsXMLFile.AcceptChanges()
            WriteXmlFileFromDataSet(strConfigXMLFile, dsXMLFile)
        End Set
    End Property

    'PlaybackDeviceVolume
    Public Property PlaybackDeviceVolume() As Integer
        Get
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            Return CInt(drFoundRows(0)("PlaybackDeviceVolume"))
        End Get
        Set(ByVal value As Integer)
            Dim dsXMLFile As New DataSet
            Dim drFoundRows() As DataRow

            dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            If drFoundRows.Length = 0 Then
                'config xml has no this config list, creat it
                CreatNewVoiceSetup()
                dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
            End If
            drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
            drFoundRows(0)("PlaybackDeviceVolume") = value
            dsXMLFile.AcceptChanges()
            WriteXmlFileFromDataSet(strConfigXMLFile, dsXMLFile)
        End Set
    End Property

    ''' <summary>
    ''' Must complete before any property is used, because the properties look up the VoiceSetup
    ''' table with no check that it exists.
    ''' </summary>
    Sub New()
        Call CreatConfigXML()
    End Sub


    Private Sub CreatConfigXML()
        Dim ds As DataSet

        ' A missing file starts from an empty DataSet, while an existing one keeps its rows and
        ' values.
        If File.Exists(strConfigXMLFile) = False Then
            ds = New DataSet
        Else
            ds = ReadXmlFileToDataSet(strConfigXMLFile)
        End If

        ' Repairing before saving lets a file lacking some columns gain them without losing the
        ' data it already holds.
        FixTableStructure(ds)
        WriteXmlFileFromDataSet(strConfigXMLFile, ds)
    End Sub

    Private Sub FixTableStructure(ByVal dsDataSetup As DataSet)
        Dim dtTable As DataTable

        '---------- VoiceSetup ----------
        If IsNothing(dsDataSetup.Tables("VoiceSetup")) Then dsDataSetup.Tables.Add("VoiceSetup")
        dtTable = dsDataSetup.Tables("VoiceSetup")
        ' Only absent columns get a type and default here. Columns already read from the file keep
        ' whatever type the read gave them, which is why the getters convert with CInt.
        If IsNothing(dtTable.Columns("RecordingDeviceIndex")) Then
            dtTable.Columns.Add("RecordingDeviceIndex")
            dtTable.Columns("RecordingDeviceIndex").DataType = Type.GetType("System.Byte")
            dtTable.Columns("RecordingDeviceIndex").DefaultValue = 0
        End If
        If IsNothing(dtTable.Columns("RecordingDeviceVolume")) Then
            dtTable.Columns.Add("RecordingDeviceVolume")
            dtTable.Columns("RecordingDeviceVolume").DataType = Type.GetType("System.UInt16")
            dtTable.Columns("RecordingDeviceVolume").DefaultValue = 65535
        End If
        If IsNothing(dtTable.Columns("PlaybackDeviceIndex")) Then
            dtTable.Columns.Add("PlaybackDeviceIndex")
            dtTable.Columns("PlaybackDeviceIndex").DataType = Type.GetType("System.Byte")
            dtTable.Columns("PlaybackDeviceIndex").DefaultValue = 0
        End If
        If IsNothing(dtTable.Columns("PlaybackDeviceVolume")) Then
            dtTable.Columns.Add("PlaybackDeviceVolume")
            dtTable.Columns("PlaybackDeviceVolume").DataType = Type.GetType("System.UInt16")
            dtTable.Columns("PlaybackDeviceVolume").DefaultValue = 65535
        End If

        dtTable = Nothing

    End Sub

    ''' <summary>
    ''' Checks for an empty table itself, so a call when a row already exists only rewrites the file
    ''' unchanged.
    ''' </summary>
    Private Sub CreatNewVoiceSetup()
        Dim dsXMLFile As New DataSet
        Dim drFoundRows() As DataRow
        Dim drNew As DataRow

        dsXMLFile = ReadXmlFileToDataSet(strConfigXMLFile)
        drFoundRows = dsXMLFile.Tables("VoiceSetup").Select()
        If drFoundRows.Length = 0 Then
            drNew = dsXMLFile.Tables("VoiceSetup").NewRow
            ' These values match the column defaults set in FixTableStructure: device index 0 and
            ' volume 65535, the top of the UInt16 range.
            drNew("RecordingDeviceIndex") = 0
            drNew("RecordingDeviceVolume") = 65535
            drNew("PlaybackDeviceIndex") = 0
            drNew("PlaybackDeviceVolume") = 65535
            dsXMLFile.Tables("VoiceSetup").Rows.Add(drNew)
        End If
        dsXMLFile.AcceptChanges()
        WriteXmlFileFromDataSet(strConfigXMLFile, dsXMLFile)
    End Sub

End Class
