Imports System.Text

''' <summary>
''' 消息内容的读写，stubs/Server 的替身服务器也链接本文件，两端同一格式。
''' </summary>
Partial Public Class clsNet

    ''' <summary>
    ''' 组消息内容(小端序)
    ''' </summary>
    Public Class PacketWriter
        ''' <summary>
        ''' Bytes accumulate in call order without separators, so reads must follow the same order.
        ''' </summary>
        Private listData As New List(Of Byte)
        Public Sub AddU8(ByVal intValue As Integer)
            listData.Add(CByte(intValue))
        End Sub
        Public Sub AddU16(ByVal intValue As Integer)
            ' BitConverter writes in the machine's byte order, which is little-endian on usual
            ' targets; for example 300 becomes 2C 01.
            listData.AddRange(BitConverter.GetBytes(CUShort(intValue)))
        End Sub
        Public Sub AddU32(ByVal lngValue As Long)
            listData.AddRange(BitConverter.GetBytes(CUInt(lngValue)))
        End Sub
        Public Sub AddI64(ByVal lngValue As Long)
            listData.AddRange(BitConverter.GetBytes(lngValue))
        End Sub
        Public Sub AddBytes(ByVal bytData() As Byte)
            ' No length prefix is written and Nothing adds zero bytes, so the reader must know the
            ' count beforehand.
            If Not bytData Is Nothing Then listData.AddRange(bytData)
        End Sub
        ''' <summary>
        ''' [长度 2字节][UTF-16字节]
        ''' </summary>
        Public Sub AddStr(ByVal strValue As String)
            ' Appending an empty string turns Nothing into an empty string, so a null writes only
            ' a zero length.
            Dim bytData() As Byte = Encoding.Unicode.GetBytes(strValue & "")
            ' The prefix counts bytes, not characters: "ab" encodes to four bytes and writes 04 00
            ' first.
            AddU16(bytData.Length)
            listData.AddRange(bytData)
        End Sub
        Public Function ToArray() As Byte()
            Return listData.ToArray
        End Function
    End Class

    ''' <summary>
    ''' 读消息内容(小端序)
    ''' </summary>
    Public Class PacketReader
        Private bytData() As Byte
        Private intPosition As Integer
        Public Sub New(ByVal bytMessage() As Byte, ByVal intStart As Integer)
            ' The array is kept by reference, not copied; intStart skips bytes before the content.
            bytData = bytMessage
            intPosition = intStart
        End Sub
        Public ReadOnly Property Remaining() As Integer
            Get
                Return bytData.Length - intPosition
            End Get
        End Property
        Public Function ReadU8() As Byte
            ' Position moves before indexing, so a read past the end throws with the position
            ' already advanced.
            intPosition += 1
            Return bytData(intPosition - 1)
        End Function
        Public Function ReadU16() As Integer
            intPosition += 2
            Return BitConverter.ToUInt16(bytData, intPosition - 2)
        End Function
        Public Function ReadU32() As Long
            intPosition += 4
            Return BitConverter.ToUInt32(bytData, intPosition - 4)
        End Function
        Public Function ReadI64() As Long
            intPosition += 8
            Return BitConverter.ToInt64(bytData, intPosition - 8)
        End Function
        Public Function ReadBytes(ByVal intCount As Integer) As Byte()
            Dim bytResult(intCount - 1) As Byte
            ' A count of zero gives an empty array; the position moves only after the copy
            ' succeeds.
            Array.Copy(bytData, intPosition, bytResult, 0, intCount)
            intPosition += intCount
            Return bytResult
        End Function
        Public Function ReadStr() As String
            Dim intLength As Integer = ReadU16()
            Return Encoding.Unicode.GetString(ReadBytes(intLength))
        End Function
        Public Function ReadUnicodeToEnd() As String
            ' Consumes all remaining bytes; with none left it returns an empty string.
            Return Encoding.Unicode.GetString(ReadBytes(Remaining))
        End Function
    End Class

End Class
