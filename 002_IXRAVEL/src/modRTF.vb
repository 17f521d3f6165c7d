' Merges new content into an existing RTF string by rebuilding the whole document: a fixed header,
' a font table, a color table, then the old body followed by the new content and a closing brace.
' InsertTextAsRtf takes plain text with a Font and two colors, adds any missing font and color
' entries, and wraps the escaped text in control words that point at those entries. InsertRtfAsRtf
' takes a second RTF string, merges its font and color tables into the old ones and renumbers the
' \f, \cf and \cb references in its body to match. The parsing helpers split each table into item
' strings and find an item by exact string comparison, so items must be built in the same textual
' form in which they are read back. The shared rtfFontFamily dictionary is rebuilt inside
' CreatFontItem on every call, so nothing carries over between calls.
Imports System.text

Module modRTF
    ''' <summary>
    ''' RTF font family control words; CreatFontItem maps the three .NET generic family names to
    ''' Modern, Swiss and Roman and uses Unknown for every other font.
    ''' </summary>
    Structure RtfFontFamilyDef
        Dim i As Byte

        Public Const Unknown As String = "\fnil"
        Public Const Roman As String = "\froman"
        Public Const Swiss As String = "\fswiss"
        Public Const Modern As String = "\fmodern"
        Public Const Script As String = "\fscript"
        Public Const Decor As String = "\fdecor"
        Public Const Technical As String = "\ftech"
        Public Const BiDirect As String = "\fbidi"
    End Structure
    ''' <summary>
    ''' Opens the document group, which stays open until each insert function appends its final "}".
    ''' </summary>
    Private Const RTF_HEADER As String = "{\rtf1\ansi\ansicpg936\deff0\deflang1033\deflangfe2052"
    Private Const FF_UNKNOWN As String = "UNKNOWN"
    ''' <summary>
    ''' Marks the start of the body; GetDocumentArea cuts the old body after it and both
    ''' CreatDocumentArea functions write it back first.
    ''' </summary>
    Private Const RTF_DOCUMENT_PRE As String = "\viewkind4"
    Private Const RTF_DOCUMENT_POST As String = "\cf0\fs17"
    Private RTF_IMAGE_POST As String = "}"
    Private rtfFontFamily As New Collections.Specialized.HybridDictionary

    Public Function CreatTextAsRtf(ByVal _text As String, ByVal _font As Font, ByVal _textColor As Color, ByVal _backColor As Color)

    End Function

    ''' <summary>
    ''' Steps run in a fixed order: the font table is rebuilt and re-parsed before the font ID is
    ''' looked up, and the color table is rebuilt and re-parsed before the color IDs are looked up,
    ''' so each lookup sees any entry just added. Example: with old colors " ;" and
    ''' "\red0\green0\blue0;" and a red text color, "\red255\green0\blue0;" is appended at position
    ''' 2, so the text is written with \cf2.
    ''' </summary>
    Public Function InsertTextAsRtf(ByVal _OldRtf As String, ByVal _Newtext As String, ByVal _font As Font, ByVal _textColor As Color, ByVal _backColor As Color)
        Dim sbAll As New Text.StringBuilder
        Dim strFontTable() As String
        Dim strNewFontTable() As String
        Dim strColorTable() As String
        Dim strNewColorTable() As String
        Dim intTextColorItemID As Integer
        Dim intBackColorItemID As Integer
        Dim intFontItemID As Integer
        Dim strDocument As String
        Dim strNewFontAndColor As String
        Dim strNewDocument As String


        ' Each parser returns Nothing when its table is absent from the old RTF.
        strFontTable = GetFontTable(_OldRtf)
        strColorTable = GetColorTable(_OldRtf)

        strDocument = GetDocumentArea(_OldRtf)

        sbAll.Append(RTF_HEADER)

        ' The returned value is the whole "{\fonttbl...}" group plus CRLF, appended as is and then
        ' parsed again so the new item has a position.
        strNewFontAndColor = CreatFontTableUseFont(strFontTable, _font)
        sbAll.Append(strNewFontAndColor)
        strNewFontTable = GetFontTable(strNewFontAndColor)

        ' The ID is the item's array position, which equals its \f number only when the table is
        ' numbered from 0 without gaps.
        intFontItemID = GetFontItemIDFromFontTable(strNewFontTable, CreatFontItem(_font))

        ' The old table is always written. For a Color, Nothing is Color.Empty, so an unset color
        ' adds no entry; the back color is added to the table that already holds the text color.
        strNewFontAndColor = CreatColorTableUseColorTable(strColorTable, Nothing)
        If _textColor <> Nothing Then
            strNewFontAndColor = CreatColorTableUseColor(GetColorTable(strNewFontAndColor), _textColor)
        End If
        If _backColor <> Nothing Then
            strNewFontAndColor = CreatColorTableUseColor(GetColorTable(strNewFontAndColor), _backColor)
        End If
        sbAll.Append(strNewFontAndColor)
        strNewColorTable = GetColorTable(strNewFontAndColor)

        ' A Color.Empty argument yields the item "\red0\green0\blue0;", so it resolves to an
        ' existing black entry if one is present, and otherwise to -1, in which case no \cf or \cb
        ' is written.
        intTextColorItemID = GetColorItemIDFromColorTable(strNewColorTable, ColorToRTFColorItem(_textColor))
        intBackColorItemID = GetColorItemIDFromColorTable(strNewColorTable, ColorToRTFColorItem(_backColor))

        strNewDocument = CreatDocumentAreaUseText(strDocument, _Newtext, _font, intFontItemID, intTextColorItemID, intBackColorItemID)
        sbAll.Append(strNewDocument)

        ' Closes the group opened by RTF_HEADER.
        sbAll.Append("}")

        Return sbAll.ToString()
    End Function

    ''' <summary>
    ''' Merges both tables first and computes, for each font and color position in the new RTF, its
    ''' position in the merged table; those maps are then used to renumber the references in the new
    ''' body before it is appended after the old body.
    ''' </summary>
    Public Function InsertRtfAsRtf(ByVal _OldRtf As String, ByVal _NewRtf As String)
        Dim sbAll As New Text.StringBuilder
        Dim strFontTable() As String
        Dim strColorTable() As String
        Dim strNewFontTable() As String
        Dim strNewColorTable() As String
        Dim strAllFontTable() As String
        Dim strAllColorTable() As String
        Dim strNewFontAndColor As String
        Dim strDocument As String
        Dim strNewDocument As String
        Dim intColorItemID() As Integer
        Dim intFontItemID() As Integer

        strFontTable = GetFontTable(_OldRtf)
        strColorTable = GetColorTable(_OldRtf)

        strDocument = GetDocumentArea(_OldRtf)

        sbAll.Append(RTF_HEADER)

        strNewFontTable = GetFontTable(_NewRtf)
        strNewFontAndColor = CreatFontTableUseFontTable(strFontTable, strNewFontTable)
        sbAll.Append(strNewFontAndColor)
        strAllFontTable = GetFontTable(strNewFontAndColor)

        ' One entry per font of the new RTF. Example: if its \f0 matches old position 0 and its
        ' \f1 was appended as position 3, the map is {0, 3}.
        intFontItemID = GetFontItemIDArrayFromFontTable(strAllFontTable, strNewFontTable)

        strNewColorTable = GetColorTable(_NewRtf)
        strNewFontAndColor = CreatColorTableUseColorTable(strColorTable, strNewColorTable)
        sbAll.Append(strNewFontAndColor)
        strAllColorTable = GetColorTable(strNewFontAndColor)

        ' Entries are -1 where no match exists; a new table's leading " ;" item maps to the old "
        ' ;" at position 0.
        intColorItemID = GetColorItemIDArrayFromColorTable(strAllColorTable, strNewColorTable)

        strNewDocument = GetDocumentArea(_NewRtf)

        strNewDocument = CreatDocumentAreaUseRtf(strDocument, strNewDocument, intFontItemID, intColorItemID)
        sbAll.Append(strNewDocument)

        sbAll.Append("}")

        Return sbAll.ToString()
    End Function

    ''' <summary>
    ''' Returns the text after the \viewkind4 marker, dropping the last three characters of the
    ''' input. When the marker is missing, or sits at position 0, the whole string is returned
    ''' unchanged.
    ''' </summary>
    Private Function GetDocumentArea(ByVal Rtf As String) As String
        Dim LeftP As Integer
        Dim strDocument As String

        LeftP = Rtf.IndexOf(RTF_DOCUMENT_PRE)
        If LeftP > 0 Then
            strDocument = Rtf.Substring(LeftP + Len(RTF_DOCUMENT_PRE))
            strDocument = strDocument.Substring(0, strDocument.Length - 3)
        Else
            strDocument = Rtf
        End If
        Return strDocument
    End Function

    ''' <summary>
    ''' Splits the color table into items that each end in ';'; the first character after a ';'
    ''' starts a new item, and reading stops at a ';' directly followed by '}'. Example: "{\colortbl
    ''' ;\red255\green0\blue0;}" gives {" ;", "\red255\green0\blue0;"}, so each position equals the
    ''' \cf index that refers to it.
    ''' </summary>
    Private Function GetColorTable(ByVal Rtf As String) As String()
        Dim i As Integer
        Dim arrayColorTable() As String = Nothing
        Dim bStartColorItem As Boolean

        i = Rtf.IndexOf("{\colortbl")
        If i >= 0 Then
            For i = i + Len("{\colortbl") To Rtf.Length - 1
                If bStartColorItem = False Then
                    If arrayColorTable Is Nothing Then
                        ReDim Preserve arrayColorTable(0)
                    Else
                        ReDim Preserve arrayColorTable(arrayColorTable.Length)
                    End If
                    arrayColorTable(arrayColorTable.Length - 1) = arrayColorTable(arrayColorTable.Length - 1) + Rtf.Substring(i, 1)
                    bStartColorItem = True
                Else
                    If Rtf.Substring(i, 1) = ";" Then
                        arrayColorTable(arrayColorTable.Length - 1) = arrayColorTable(arrayColorTable.Length - 1) + Rtf.Substring(i, 1)
                        If Rtf.Substring(i + 1, 1) = "}" Then
                            Exit For
                        End If
                        bStartColorItem = False
                    Else
                        arrayColorTable(arrayColorTable.Length - 1) = arrayColorTable(arrayColorTable.Length - 1) + Rtf.Substring(i, 1)
                    End If
                End If
            Next
        End If

        Return arrayColorTable
    End Function

    ''' <summary>
    ''' Each item runs from a '{' to its '}' inclusive, and reading stops at a '}' directly followed
    ''' by another '}'. Characters between items, such as a CRLF, are appended to the item before
    ''' them. Example: "{\fonttbl{\f0\fswiss Arial;}{\f1\fnil X;}}" gives {"{\f0\fswiss Arial;}",
    ''' "{\f1\fnil X;}"}.
    ''' </summary>
    Private Function GetFontTable(ByVal rtf As String) As String()
        Dim i As Integer
        Dim arrayFontTable() As String = Nothing

        i = rtf.IndexOf("{\fonttbl")
        If i >= 0 Then
            For i = i + Len("{\fonttbl") To rtf.Length - 1
                If rtf.Substring(i, 1) = "{" Then
                    If arrayFontTable Is Nothing Then
                        ReDim Preserve arrayFontTable(0)
                    Else
                        ReDim Preserve arrayFontTable(arrayFontTable.Length)
                    End If
                    arrayFontTable(arrayFontTable.Length - 1) = rtf.Substring(i, 1)
                ElseIf rtf.Substring(i, 1) = "}" Then
                    arrayFontTable(arrayFontTable.Length - 1) = arrayFontTable(arrayFontTable.Length - 1) + rtf.Substring(i, 1)
                    If rtf.Substring(i + 1, 1) = "}" Then
                        Exit For
                    End If
                Else
                    arrayFontTable(arrayFontTable.Length - 1) = arrayFontTable(arrayFontTable.Length - 1) + rtf.Substring(i, 1)
                End If
            Next
        End If
        Return arrayFontTable
    End Function

    ''' <summary>
    ''' Copies every old item verbatim and appends the font only if no item has the same body. The
    ''' new item's number is one more than the number of the last old item, so a last item "{\f2..."
    ''' makes the new one "{\f3" &amp; body &amp; ";}".
    ''' </summary>
    Private Function CreatFontTableUseFont(ByVal arrayFontTable() As String, ByVal _font As Font) As String
        Dim sbFonts As New Text.StringBuilder
        Dim i As Integer
        Dim Index As Integer
        Dim strNewFontItem As String
        Dim newFontItemID As Integer

        sbFonts.Append("{\fonttbl")

        If arrayFontTable Is Nothing = False Then
            For i = 0 To arrayFontTable.Length - 1
                sbFonts.Append(arrayFontTable(i))
            Next
        End If

        ' The body has no braces, number or trailing ';', which is the form
        ' GetFontItemFromFontItemAndFontID extracts from table items for comparison.
        strNewFontItem = CreatFontItem(_font)
        newFontItemID = GetFontItemIDFromFontTable(arrayFontTable, strNewFontItem)

        If newFontItemID < 0 Then
            Index = GetFontItemIDFromFontItem(arrayFontTable(arrayFontTable.Length - 1))
            newFontItemID = Index + 1
            sbFonts.Append("{\f" & newFontItemID & strNewFontItem & ";}")
        End If

        sbFonts.Append("}" & vbCrLf)
        Return sbFonts.ToString()
    End Function

    ''' <summary>
    ''' Index begins at the last old item's number and rises only for fonts that are added, so added
    ''' fonts get consecutive numbers. Each new font is compared against the old table only.
    ''' </summary>
    Private Function CreatFontTableUseFontTable(ByVal arrayOldFontTable() As String, ByVal arrayNewFontTable() As String) As String
        Dim sbFonts As New Text.StringBuilder
        Dim i As Integer
        Dim Index As Integer
        Dim strNewFontItem As String

        sbFonts.Append("{\fonttbl")

        If arrayOldFontTable Is Nothing = False Then
            For i = 0 To arrayOldFontTable.Length - 1
                sbFonts.Append(arrayOldFontTable(i))
            Next
        End If

        Index = GetFontItemIDFromFontItem(arrayOldFontTable(arrayOldFontTable.Length - 1))

        If arrayNewFontTable Is Nothing = False Then
            For i = 0 To arrayNewFontTable.Length - 1
                strNewFontItem = GetFontItemFromFontItemAndFontID(arrayNewFontTable(i))

                If GetFontItemIDFromFontTable(arrayOldFontTable, strNewFontItem) < 0 Then
                    Index = Index + 1
                    sbFonts.Append("{\f" & Index & strNewFontItem & ";}")
                End If
            Next
        End If

        sbFonts.Append("}" & vbCrLf)
        Return sbFonts.ToString()
    End Function

    ''' <summary>
    ''' Strips the "{\fN" prefix by starting at the first backslash found from position 4, and drops
    ''' the last two characters, ";}". Example: "{\f0\fswiss\fcharset0 Arial;}" gives
    ''' "\fswiss\fcharset0 Arial"; for "{\f12\..." position 4 holds '2', so the backslash at
    ''' position 5 is used.
    ''' </summary>
    Private Function GetFontItemFromFontItemAndFontID(ByVal strFontItemAndFontID As String)
        Dim LeftP As Integer
        Dim strFontItem As String

        LeftP = strFontItemAndFontID.IndexOf("\", 4)
        strFontItem = strFontItemAndFontID.Substring(LeftP)
        strFontItem = strFontItem.Substring(0, strFontItem.Length - 2)

        Return strFontItem
    End Function

    ''' <summary>
    ''' Builds the body of a font table entry: family word, a fixed charset word, then the encoded
    ''' font name.
    ''' </summary>
    Private Function CreatFontItem(ByVal _font As Font) As String
        Dim strFontItem As String

        ' Recreated on each call, so Add never meets keys left over from an earlier call.
        rtfFontFamily = New Collections.Specialized.HybridDictionary
        rtfFontFamily.Add(FontFamily.GenericMonospace.Name, RtfFontFamilyDef.Modern)
        rtfFontFamily.Add(FontFamily.GenericSansSerif.Name, RtfFontFamilyDef.Swiss)
        rtfFontFamily.Add(FontFamily.GenericSerif.Name, RtfFontFamilyDef.Roman)
        rtfFontFamily.Add(FF_UNKNOWN, RtfFontFamilyDef.Unknown)

        ' Any font not found by name is written as \fnil. The name follows, encoded byte by byte.
        If rtfFontFamily.Contains(_font.FontFamily.Name) = True Then
            strFontItem = rtfFontFamily(_font.FontFamily.Name)
            strFontItem = strFontItem & "\fcharset134 "
            strFontItem = strFontItem & CreatFontNameRtfString(_font)
        Else
            strFontItem = rtfFontFamily(FF_UNKNOWN)
            strFontItem = strFontItem & "\fcharset134 "
            strFontItem = strFontItem & CreatFontNameRtfString(_font)
        End If
        Return strFontItem
    End Function

    ''' <summary>
    ''' Writes each byte of the font name, in the system default encoding, as \' followed by
    ''' lowercase hex. Example: "Arial" becomes "\'41\'72\'69\'61\'6c".
    ''' </summary>
    Private Function CreatFontNameRtfString(ByVal _font As Font) As String
        Dim i As Integer
        Dim strFontName As String
        Dim Bytes() As Byte
        Dim strNewFontName As String

        strFontName = _font.Name
        Bytes = Text.Encoding.Default.GetBytes(strFontName)

        strNewFontName = ""
        For i = 0 To Bytes.Length - 1
            strNewFontName = strNewFontName & "\'" & Hex(Bytes(i)).ToLower
        Next

        Return strNewFontName
    End Function

    ''' <summary>
    ''' Compares the body of every item and keeps the last matching position, so with duplicate
    ''' bodies the higher position wins; returns -1 when there is no match.
    ''' </summary>
    Private Function GetFontItemIDFromFontTable(ByVal arrayFontTable() As String, ByVal strFontItem As String) As Integer
        Dim i As Integer
        Dim strTempFontItem As String
        Dim FontItemID As Integer

        FontItemID = -1
        For i = 0 To arrayFontTable.Length - 1
            strTempFontItem = GetFontItemFromFontItemAndFontID(arrayFontTable(i))

            If strFontItem = strTempFontItem Then
                FontItemID = i
            End If
        Next

        Return FontItemID
    End Function

    ''' <summary>
    ''' Returns Nothing when the new table is Nothing; otherwise it gives one merged-table position
    ''' per new item, with -1 where none matches.
    ''' </summary>
    Private Function GetFontItemIDArrayFromFontTable(ByVal arrayFontTable() As String, ByVal arrayNewFontTable() As String) As Integer()
        Dim i As Integer
        Dim strFontItem As String
        Dim FontItemID As Integer
        Dim arrayFontID() As Integer = Nothing

        If arrayNewFontTable Is Nothing = False Then
            ReDim Preserve arrayFontID(arrayNewFontTable.Length - 1)
            If arrayNewFontTable Is Nothing = False Then
                For i = 0 To arrayNewFontTable.Length - 1
                    strFontItem = GetFontItemFromFontItemAndFontID(arrayNewFontTable(i))
                    FontItemID = GetFontItemIDFromFontTable(arrayFontTable, strFontItem)
                    arrayFontID(i) = FontItemID
                Next
            End If
        End If

        Return arrayFontID
    End Function

    ''' <summary>
    ''' Reads the characters after "{\f" up to the next backslash and converts them, so
    ''' "{\f12\fnil..." gives 12. When nothing is read, the function returns Integer's default of 0.
    ''' </summary>
    Private Function GetFontItemIDFromFontItem(ByVal strFontItem As String) As Integer
        Dim strTempFontID As String
        Dim i As Integer

        strTempFontID = ""
        i = strFontItem.IndexOf("{\f")
        For i = i + Len("{\f") To strFontItem.Length - 1
            If strFontItem.Substring(i, 1) = "\" Then
                Exit For
            End If

            strTempFontID = strTempFontID & strFontItem.Substring(i, 1)
        Next

        If strTempFontID <> "" Then
            Return CInt(strTempFontID)
        End If
    End Function

    ''' <summary>
    ''' When there is no old table, the output starts with the " ;" auto entry, so index 0 stays the
    ''' default color. The color is appended only if an identical item is not already present, so
    ''' its index is then the old item count.
    ''' </summary>
    Private Function CreatColorTableUseColor(ByVal arrayColorTable() As String, ByVal _Color As Color) As String
        Dim sbColor As New Text.StringBuilder
        Dim i As Integer
        Dim newColorID As Integer

        sbColor.Append("{\colortbl")

        If arrayColorTable Is Nothing = False Then
            For i = 0 To arrayColorTable.Length - 1
                sbColor.Append(arrayColorTable(i))
            Next
        Else
            sbColor.Append(" ;")
        End If

        newColorID = GetColorItemIDFromColorTable(arrayColorTable, ColorToRTFColorItem(_Color))

        If newColorID < 0 Then
            sbColor.Append(ColorToRTFColorItem(_Color))
        End If

        sbColor.Append("}" & vbCrLf)
        Return sbColor.ToString()
    End Function

    ''' <summary>
    ''' Old items are kept in place so existing \cf and \cb numbers in the old body stay valid; new
    ''' items are appended only when no old item matches exactly.
    ''' </summary>
    Private Function CreatColorTableUseColorTable(ByVal arrayOldColorTable() As String, ByVal arrayNewColorTable() As String) As String
        Dim sbColor As New Text.StringBuilder
        Dim i As Integer
        Dim newColorID As Integer

        sbColor.Append("{\colortbl")

        If arrayOldColorTable Is Nothing = False Then
            For i = 0 To arrayOldColorTable.Length - 1
                sbColor.Append(arrayOldColorTable(i))
            Next
        Else
            sbColor.Append(" ;")
        End If

        If arrayNewColorTable Is Nothing = False Then
            For i = 0 To arrayNewColorTable.Length - 1
                ' The new table's own " ;" item matches the old one, so the merged table keeps a
                ' single auto entry.
                newColorID = GetColorItemIDFromColorTable(arrayOldColorTable, arrayNewColorTable(i))
                If newColorID < 0 Then
                    sbColor.Append(arrayNewColorTable(i))
                End If
            Next
        End If

        sbColor.Append("}" & vbCrLf)
        Return sbColor.ToString()
    End Function

    ''' <summary>
    ''' If the merged table is Nothing, the returned array keeps its initial zeros instead of lookup
    ''' results.
    ''' </summary>
    Private Function GetColorItemIDArrayFromColorTable(ByVal arrayColorTable() As String, ByVal arrayNewColorTable() As String) As Integer()
        Dim i As Integer
        Dim arrayColorItemID() As Integer = Nothing

        If arrayNewColorTable Is Nothing = False Then
            ReDim arrayColorItemID(arrayNewColorTable.Length - 1)
            If arrayColorTable Is Nothing = False Then
                For i = 0 To arrayNewColorTable.Length - 1
                    arrayColorItemID(i) = GetColorItemIDFromColorTable(arrayColorTable, arrayNewColorTable(i))
                Next
            End If
        End If

        Return arrayColorItemID
    End Function

    ''' <summary>
    ''' Exact string comparison; the last matching position wins, and -1 is returned when the table
    ''' is Nothing or has no match.
    ''' </summary>
    Private Function GetColorItemIDFromColorTable(ByVal arrayColorTable() As String, ByVal strColorItem As String) As Integer
        Dim i As Integer
        Dim ColorItemID As Integer

        ColorItemID = -1
        If arrayColorTable Is Nothing = False Then
            For i = 0 To arrayColorTable.Length - 1
                If strColorItem = arrayColorTable(i) Then
                    ColorItemID = i
                End If
            Next
        End If

        Return ColorItemID
    End Function

    ''' <summary>
    ''' Writes decimal channel values in the same form GetColorTable produces, so lookups can match
    ''' by string. Example: Color.Red gives "\red255\green0\blue0;".
    ''' </summary>
    Private Function ColorToRTFColorItem(ByVal _Color As Color) As String
        Dim strNewColor As String
        Dim B As UShort
        Dim R As UShort
        Dim G As UShort

        R = _Color.R
        G = _Color.G
        B = _Color.B

        strNewColor = "\red" & R & "\green" & G & "\blue" & B & ";"

        Return strNewColor
    End Function

    ''' <summary>
    ''' Renumbers in two passes using a '-' marker so one replacement cannot be undone by a later
    ''' one. Example: with the map {1, 0}, \f0 first becomes \f-1 and \f1 becomes \f-0; only then
    ''' are the markers removed, whereas direct replacement would turn \f0 into \f1 and then back
    ''' into \f0. A number is matched only when it is followed by a backslash or a space.
    ''' </summary>
    Private Function CreatDocumentAreaUseRtf(ByVal OldDocument As String, ByVal NewDocument As String, ByVal ArrayFontItemID() As Integer, ByVal ArrayColorItemID() As Integer) As String
        Dim sbNewDocument As New Text.StringBuilder
        Dim i As Integer

        sbNewDocument.Append(RTF_DOCUMENT_PRE)
        ' The old body comes first, and the new body follows after a CRLF.
        sbNewDocument.Append(OldDocument & vbCrLf)

        If ArrayFontItemID Is Nothing = False Then
            For i = 0 To ArrayFontItemID.Length - 1
                NewDocument = NewDocument.Replace("\f" & i & "\", "\f-" & ArrayFontItemID(i) & "\")
                NewDocument = NewDocument.Replace("\f" & i & " ", "\f-" & ArrayFontItemID(i) & " ")
            Next
            For i = 0 To ArrayFontItemID.Length - 1
                NewDocument = NewDocument.Replace("\f-" & ArrayFontItemID(i) & "\", "\f" & ArrayFontItemID(i) & "\")
                NewDocument = NewDocument.Replace("\f-" & ArrayFontItemID(i) & " ", "\f" & ArrayFontItemID(i) & " ")
            Next
        End If

        If ArrayColorItemID Is Nothing = False Then
            For i = 0 To ArrayColorItemID.Length - 1
                NewDocument = NewDocument.Replace("\cf" & i & "\", "\cf-" & ArrayColorItemID(i) & "\")
                NewDocument = NewDocument.Replace("\cf" & i & " ", "\cf-" & ArrayColorItemID(i) & " ")
                NewDocument = NewDocument.Replace("\cb" & i & "\", "\cb-" & ArrayColorItemID(i) & "\")
                NewDocument = NewDocument.Replace("\cb" & i & " ", "\cb-" & ArrayColorItemID(i) & " ")
            Next
            For i = 0 To ArrayColorItemID.Length - 1
                NewDocument = NewDocument.Replace("\cf-" & ArrayColorItemID(i) & "\", "\cf" & ArrayColorItemID(i) & "\")
                NewDocument = NewDocument.Replace("\cf-" & ArrayColorItemID(i) & " ", "\cf" & ArrayColorItemID(i) & " ")
                NewDocument = NewDocument.Replace("\cb-" & ArrayColorItemID(i) & "\", "\cb" & ArrayColorItemID(i) & "\")
                NewDocument = NewDocument.Replace("\cb-" & ArrayColorItemID(i) & " ", "\cb" & ArrayColorItemID(i) & " ")
            Next
        End If

        ' Ends the inserted content with a size word and a paragraph break.
        NewDocument = NewDocument & "\fs18 " & " \par"

        sbNewDocument.Append(NewDocument)

        Return sbNewDocument.ToString()
    End Function

    ''' <summary>
    ''' Removes everything from the old body's last CRLF onward, then also everything from the CRLF
    ''' before that one if it lies past position 0. Example: "A" CRLF "B" CRLF becomes "A" CRLF "B",
    ''' then "A".
    ''' </summary>
    Private Function CreatDocumentAreaUseText(ByVal OldDocument As String, ByVal Newtext As String, ByVal _font As Font, ByVal FontItemID As Integer, ByVal TextColorItemID As Integer, ByVal BackColorItemID As Integer) As String
        Dim sbNewDocument As New Text.StringBuilder
        Dim LeftP As Integer

        sbNewDocument.Append(RTF_DOCUMENT_PRE)
        LeftP = OldDocument.LastIndexOf(vbCrLf)
        OldDocument = OldDocument.Substring(0, LeftP)
        LeftP = OldDocument.LastIndexOf(vbCrLf)
        If LeftP > 0 Then
            OldDocument = OldDocument.Substring(0, LeftP)
        End If
        sbNewDocument.Append(OldDocument)

        ' Each style switched on here is switched off again after the text, so it does not spread
        ' to later content.
        If _font.Bold = True Then
            sbNewDocument.Append("\b")
        End If
        If _font.Italic = True Then
            sbNewDocument.Append("\i")
        End If
        If _font.Strikeout = True Then
            sbNewDocument.Append("\strike")
        End If
        If _font.Underline = True Then
            sbNewDocument.Append("\ul")
        End If

        ' A -1 ID means the color has no table entry, so no color word is written.
        If TextColorItemID >= 0 Then
            sbNewDocument.Append("\cf" & TextColorItemID)
        End If
        If BackColorItemID >= 0 Then
            sbNewDocument.Append("\cb" & BackColorItemID)
        End If
        sbNewDocument.Append("\f" & FontItemID)
        sbNewDocument.Append("\fs")
        ' \fs counts half-points, so a 10.5 pt font gives \fs21 and a 9 pt font gives \fs18.
        sbNewDocument.Append(System.Math.Round(2 * _font.SizeInPoints))
        sbNewDocument.Append(" ")

        ' A backslash or brace is escaped so it reads as text, and CRLF becomes \par.
        Newtext = Newtext.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}")
        Newtext = Newtext.Replace(vbCrLf, "\par" & vbCrLf)

        sbNewDocument.Append(Newtext)

        If _font.Bold = True Then
            sbNewDocument.Append("\b0")
        End If
        If _font.Italic = True Then
            sbNewDocument.Append("\i0")
        End If
        If _font.Strikeout = True Then
            sbNewDocument.Append("\strike0")
        End If
        If _font.Underline = True Then
            sbNewDocument.Append("\ulnone")
        End If
        ' Resets to color entry 0, font 0 and a 10 pt size (\fs20) for whatever follows.
        sbNewDocument.Append("\cf0")
        sbNewDocument.Append("\cb0")
        sbNewDocument.Append("\f0")
        sbNewDocument.Append("\fs20" & vbCrLf)

        Return sbNewDocument.ToString()
    End Function
End Module
