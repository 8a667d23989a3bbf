''' <summary>
''' Parses the Exif metadata of a JPEG held in memory and answers lookups by tag number. ExifLoad
''' must run first: InspectByteArray finds the first APP1 marker and checks the Exif signature,
''' subRtoLTest reads the TIFF byte-order mark, and GetTags walks the IFD chain and then the Exif
''' subIFD, appending one IFD_Data entry per directory entry to aryIFDDir. Every value becomes a
''' display string as it is read, decoded through BitConverter for little-endian data and through
''' fnBA2Nbr for big-endian data. The default Tag property and BtAryOffset then scan aryIFDDir for
''' the first entry with a given tag, and DivideTag and FlashMode reformat returned strings. All
''' parse state lives in instance fields, so a load that passes inspection clears the results of the
''' previous one.
''' </summary>
Friend Class clsExifReader

    ' Reads Exif tags from the bytes of a jpeg image.
    ' - ExifLoad takes a byte array of the entire jpeg image
    ' - ExifLoad looks for the first APP1 block, then checks for the string "Exif"
    ' - the IFD offset is passed to GetTags, because the loop continues
    '       into the Exif subIFD after the first IFD
    ' - BitConverter is used for little-endian data (Int32, UInt16);
    '       big-endian data is read through fnBA2Nbr

    Private ExifTemp As Byte()
    ''' <summary>
    ''' Offset of the first IFD counted from the TIFF header, as stored 4 bytes into that header;
    ''' GetTags starts at Offset2TIFF plus this value.
    ''' </summary>
    Private Offset2IFD0 As Integer
    ''' <summary>
    ''' Index in ExifTemp of the FF byte of the first FF E1 pair after the start marker; 0 means no
    ''' such pair was found.
    ''' </summary>
    Private Offset2APP1 As Integer
    ''' <summary>
    ''' Always Offset2APP1 + 10: two marker bytes, two length bytes and the six-byte Exif signature
    ''' come before it. Every IFD pointer and value offset read from the data is added to this
    ''' index.
    ''' </summary>
    Private Offset2TIFF As Integer      ' this is the TIFF header; during the first pass, also the TIFF data area
    Private APP1Length As Integer
    ''' <summary>
    ''' Next-IFD pointer of the directory just parsed, relative to Offset2TIFF; a value of 0 ends
    ''' the walk in GetTags.
    ''' </summary>
    Private Offset2NextIFD As Integer
    ''' <summary>
    ''' Starts with upper bound -1. GetTags fills entries from index 1, so index 0 never holds a tag
    ''' and both lookups start their search at 1.
    ''' </summary>
    Private aryIFDDir(-1) As IFD_Data
    ''' <summary>
    ''' Set from the ExifOffset entry while the main chain is parsed, and followed once after that
    ''' chain ends. ExifLoad resets it to 0 so the previous image's pointer is never followed.
    ''' </summary>
    Private Offset2ExifSubIFD As Integer
    ''' <summary>
    ''' File name passed to ExifLoad; appears only in error message boxes.
    ''' </summary>
    Private strCurrFile As String
    Private IsLoaded As Boolean
    ''' <summary>
    ''' True when the TIFF header starts with byte 0x49; every multi-byte read in GetTags branches
    ''' on it.
    ''' </summary>
    Private boRL As Boolean      ' set to reflect the byte order of the Exif data

    ''' <summary>
    ''' One parsed 12-byte directory entry: tag, format, count, where the data lies, and the decoded
    ''' display text.
    ''' </summary>
    Private Structure IFD_Data
        Dim Tag_No As ExifTagEnum
        Dim Data_Format As ExifFormatEnum
        Dim TagCount As Integer
        ''' <summary>
        ''' Set only when the data does not fit in the entry's 4-byte value field; relative to
        ''' Offset2TIFF, not to the start of the array.
        ''' </summary>
        Dim Offset_To_Value As Integer
        ''' <summary>
        ''' Display text built by GetTags; numbers reach it through implicit conversion to String,
        ''' and text is cut at the first null character.
        ''' </summary>
        Dim Value As String
        ''' <summary>
        ''' Filled only for STRING and UNDEFINED formats, as an absolute index into the image array;
        ''' it stays 0 for every other format.
        ''' </summary>
        Dim TagOffset As UInt32           ' this is the offset in bytes to the actual start of the data
    End Structure

    ''' <summary>
    ''' Caps STRING reads at 60 characters plus one possible final byte, and UNDEFINED reads at 61
    ''' bytes; longer values are truncated.
    ''' </summary>
    Private Const maxStrLgth As Integer = 60

    ''' <summary>
    ''' Linear search of aryIFDDir from index 1 for the first entry with this tag; returns an empty
    ''' string when the tag is 0 or absent. IFD0 entries are stored before those of later
    ''' directories and the Exif subIFD, so a tag present in several directories yields the IFD0
    ''' value.
    ''' </summary>
    Default Public ReadOnly Property Tag(ByVal ExifTag As ExifTagEnum) As String
        Get
            Dim KK As Integer
            Tag = ""
            ' Comparing an enum with Nothing tests for 0, so tag number 0 gives an empty string
            ' without searching.
            If ExifTag = Nothing Then
                Tag = ""
            Else
                For KK = 1 To UBound(aryIFDDir)
                    If aryIFDDir(KK).Tag_No = ExifTag Then
                        Tag = aryIFDDir(KK).Value
                        Exit For
                    End If
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the absolute index in the image array where the first matching entry's text data
    ''' starts, or 0 when the tag is not given, absent, or of a format other than STRING or
    ''' UNDEFINED. For an offset-stored UserComment the index already points past the 8-byte
    ''' character-code header.
    ''' </summary>
    Public ReadOnly Property BtAryOffset(Optional ByVal ExifTag As ExifTagEnum = Nothing) As UInt32
        Get
            Dim KK As Integer
            BtAryOffset = 0
            If ExifTag = Nothing Then
                BtAryOffset = 0
            Else
                For KK = 1 To UBound(aryIFDDir)
                    If aryIFDDir(KK).Tag_No = ExifTag Then
                        BtAryOffset = aryIFDDir(KK).TagOffset
                        Exit For
                    End If
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the bytes fail the JPEG or Exif checks, leaving the entries of any
    ''' earlier load in place. Otherwise it rebuilds the tag list and returns True. GetTags shows
    ''' its own exceptions in a message box, so a partly parsed file still returns True with the
    ''' entries read before the error.
    ''' </summary>
    Public Function ExifLoad(ByVal picFile As String, ByVal imagebytes() As Byte) As Boolean
        ' Load the tags and set IsLoaded if tags are successfully loaded.
        ' The whole image file is passed in as a byte array; tag data may lie anywhere in it.

        ExifTemp = imagebytes

        ' ExifTemp keeps a reference to the caller's array, not a copy, and later reads use it
        ' directly.
        If Not InspectByteArray() Then
            IsLoaded = 0
            Return 0
        End If

        strCurrFile = picFile
        ' Byte order must be known before the IFD0 offset is read, because it decides which
        ' decoder reads it.
        Call subRtoLTest()
        If boRL Then
            ' The IFD0 offset lies 4 bytes into the TIFF header, at Offset2APP1 + 14. Example:
            ' APP1 at index 2 puts the TIFF header at 12 and this 32-bit value at 16; a stored
            ' value of 8 makes GetTags start at index 20.
            Offset2IFD0 = BitConverter.ToInt32(ExifTemp, Me.Offset2APP1 + 14)
        Else
            Offset2IFD0 = fnBA2Nbr(Me.Offset2APP1 + 14, 4, True)
        End If

        ' Parse the ExifTemp array for Exif tags
        ReDim aryIFDDir(-1)
        ' Cleared so that an image without an ExifOffset tag does not jump to the previous image's
        ' subIFD.
        Offset2ExifSubIFD = 0
        ' GetTags receives an absolute index: the TIFF header position plus the relative IFD0
        ' offset.
        Call GetTags(Offset2TIFF + Me.Offset2IFD0)
        IsLoaded = True

        Return 1
    End Function

    ''' <summary>
    ''' Validates the buffer and finds the Exif APP1 segment, setting Offset2APP1, Offset2TIFF and
    ''' APP1Length for the steps that follow. It expects at least two bytes, because the start check
    ''' reads indexes 0 and 1 directly.
    ''' </summary>
    Private Function InspectByteArray() As Boolean
        ' the byte array already contains all photo data
        Dim KK As Integer

        ' The image must begin with the JPEG start-of-image marker FF D8.
        If ExifTemp(0) <> &HFF Or ExifTemp(1) <> &HD8 Then Return 0
        ' A marker found in an earlier image does not count.
        Offset2APP1 = 0
        ' parse the ExifTemp array for the APP1 block
        For KK = 2 To UBound(ExifTemp) - 1
            ' The loop ends one byte before the last so that KK + 1 stays in range; the first FF
            ' E1 pair is taken, whichever segment it lies in.
            If ExifTemp(KK) = &HFF And ExifTemp(KK + 1) = &HE1 Then
                Offset2APP1 = KK
                Exit For
            End If
        Next

        ' Index 0 can never match because the search starts at 2, so 0 means no APP1 marker.
        If Offset2APP1 = 0 Then Return 0

        ' confirm this is the Exif block
        Me.Offset2TIFF = Me.Offset2APP1 + 10   ' start of TIFF header
        ' The segment length is stored big-endian in the two bytes after the marker, whatever the
        ' TIFF byte order is.
        Me.APP1Length = (ExifTemp(Me.Offset2APP1 + 2) * 256) + ExifTemp(Me.Offset2APP1 + 3)
        ' Only the four letters after the length are compared; the two bytes after them are
        ' covered by the +10 used for Offset2TIFF.
        If ((Chr(ExifTemp(Me.Offset2APP1 + 4)) & Chr(ExifTemp(Me.Offset2APP1 + 5)) & Chr(ExifTemp(Me.Offset2APP1 + 6)) & Chr(ExifTemp(Me.Offset2APP1 + 7))) <> "Exif") Then Return 0
        Return 1
    End Function
    ''' <summary>
    ''' A first TIFF byte of 0x49 selects little-endian; any other byte, not only 0x4D, selects
    ''' big-endian.
    ''' </summary>
    Private Sub subRtoLTest()
        ' "49" ("II") at the start of the TIFF header marks little-endian data
        If Hex(ExifTemp(Offset2TIFF)) = "49" Then
            boRL = True
        Else
            boRL = False
        End If
    End Sub
    ''' <summary>
    ''' Walks the chain of IFDs starting at the absolute index Offset and appends their entries to
    ''' aryIFDDir. Each IFD is a 2-byte entry count, then 12-byte entries (tag, format, count,
    ''' 4-byte value or offset), then a 4-byte next-IFD offset. After the chain ends it follows the
    ''' Exif subIFD pointer once. Any exception, including one from CheckTagRange, stops the walk
    ''' and is shown in a message box; entries already parsed stay in aryIFDDir.
    ''' </summary>
    Private Sub GetTags(ByRef Offset As Integer)
        Dim NumTags As Integer
        Dim NumOfBytes As Integer
        Dim KK As Integer, TT As Integer
        ' Becomes True once the walk has switched to the Exif subIFD; after that the subIFD's own
        ' next-IFD pointer is ignored.
        Dim boAlreadyDone As Boolean
        ' Absolute start indexes of the IFDs already parsed, so a next-IFD pointer that leads back
        ' to one of them ends the chain instead.
        Dim VisitedIFDs As New System.Collections.Generic.HashSet(Of Integer)
        Try
            Do
                VisitedIFDs.Add(Offset)
                If boRL Then
                    ' Entry count is a 16-bit value in the file's byte order; for example, the
                    ' bytes 0A 00 in little-endian order give 10.
                    NumTags = Me.ExifTemp(Offset + 1) * 256 + Me.ExifTemp(Offset + 0)
                Else
                    NumTags = Me.ExifTemp(Offset + 0) * 256 + Me.ExifTemp(Offset + 1)
                End If

                Dim LDim As Integer
                ' LDim is the last used index, or 0 for an empty array, so new entries go to
                ' LDim+1 through LDim+NumTags and index 0 stays empty. Example: 10 tags in IFD0
                ' fill 1-10, and 5 tags in the next IFD fill 11-15.
                If UBound(Me.aryIFDDir) >= 0 Then
                    LDim = UBound(Me.aryIFDDir)
                Else
                    LDim = 0
                End If
                Dim UBnd As Integer = LDim + NumTags
                ' The array grows before the entries are read, so an exception partway through
                ' leaves default entries with tag 0 at the end; Tag and BtAryOffset never search
                ' for tag 0.
                ReDim Preserve Me.aryIFDDir(UBnd)
                For KK = 1 To NumTags
                    Me.aryIFDDir(LDim + KK).TagOffset = 0
                    If boRL Then
                        ' Entry KK begins at Offset + 2 + (KK-1)*12, with the tag at +0, the
                        ' format at +2, the count at +4 and the value or offset at +8. Example:
                        ' entry 3 of an IFD at index 20 starts at 46.
                        Me.aryIFDDir(LDim + KK).Tag_No = BitConverter.ToUInt16(Me.ExifTemp, Offset + 2 + (KK - 1) * 12)
                        Me.aryIFDDir(LDim + KK).Data_Format = BitConverter.ToUInt16(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 2)
                        Me.aryIFDDir(LDim + KK).TagCount = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 4)
                        Select Case Me.aryIFDDir(LDim + KK).Data_Format
                            Case ExifFormatEnum.fmtBYTE, ExifFormatEnum.fmtSBYTE
                                NumOfBytes = 1
                                ' A BYTE value of up to 4 bytes sits in the value field itself;
                                ' all four bytes are shown in hex whatever the count, so a count
                                ' of 1 still lists four bytes.
                                If (Me.aryIFDDir(LDim + KK).TagCount * NumOfBytes) <= 4 Then
                                    ' if the tag exists then the minimum is 1, but a zero really could have been stored
                                    Me.aryIFDDir(LDim + KK).Value = "Hex: " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 8)) & " " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 9)) & " " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 10)) & " " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 11))
                                Else
                                    ' Byte fields longer than 4 bytes are stored at an offset
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                    ' Checks the whole byte range before the loop reads it; an
                                    ' offset outside the array throws here and ends parsing
                                    ' through the Catch below.
                                    CheckTagRange(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value, Me.aryIFDDir(LDim + KK).TagCount)
                                    Me.aryIFDDir(LDim + KK).Value = "Hex: "
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Hex(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT)) & " "
                                    Next
                                End If
                            Case ExifFormatEnum.fmtSTRING
                                ' A STRING of up to 4 bytes is stored inline. The loop stops at
                                ' count - 2 and drops the last byte as the terminator, so a count
                                ' of 4 yields 3 characters.
                                If Me.aryIFDDir(LDim + KK).TagCount <= 4 Then
                                    ' getting additional junk past terminating zero
                                    Me.aryIFDDir(LDim + KK).Value = ""
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 2         ' hope aren't missing a trailing zero
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(ExifTemp(Offset + 2 + (KK - 1) * 12 + 8 + TT))
                                    Next
                                    ' Records the absolute index of the inline text so that
                                    ' BtAryOffset can return it.
                                    Me.aryIFDDir(LDim + KK).TagOffset = Offset + 2 + (KK - 1) * 12 + 8
                                Else
                                    Dim maxTagCount As Integer
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                    maxTagCount = Me.aryIFDDir(LDim + KK).TagCount
                                    ' Caps the read at 61 bytes: the loop copies bytes 0 to
                                    ' maxTagCount-2, at most 60 characters, and the check below
                                    ' adds the last byte only when it is not zero. Example: a
                                    ' count of 100 copies 60 characters and then tests byte 60; a
                                    ' count of 12 copies 11 and tests byte 11.
                                    If maxTagCount > maxStrLgth + 1 Then
                                        maxTagCount = maxStrLgth + 1
                                    End If
                                    For TT = 0 To maxTagCount - 2       ' -2 to limit to a "1"-based zero-terminated string under the max allowed char count
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT))
                                    Next
                                    Me.aryIFDDir(LDim + KK).TagOffset = Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value
                                    ' Appends the final byte of the capped range unless it is a
                                    ' zero terminator.
                                    If Asc(Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + maxTagCount - 1))) <> 0 Then
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + maxTagCount - 1))
                                    End If
                                End If
                            Case ExifFormatEnum.fmtUNDEFINED
                                ' Look for a comments tag here (exif data seems to be undefined, but tags should be human-readable)
                                Me.aryIFDDir(LDim + KK).Value = ""
                                ' Up to 4 UNDEFINED bytes are taken from the value field as
                                ' characters, then three known tags are replaced by fixed
                                ' descriptions.
                                If Me.aryIFDDir(LDim + KK).TagCount <= 4 Then
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 8 + TT))
                                    Next
                                    Me.aryIFDDir(LDim + KK).TagOffset = Offset + 2 + (KK - 1) * 12 + 8
                                    Select Case Me.aryIFDDir(LDim + KK).Tag_No
                                        Case ExifTagEnum.ComponentsConfiguration
                                            ' InStr returns a 1-based position or 0, and any
                                            ' nonzero position counts as True, so a 2 anywhere
                                            ' among the bytes wins over a 4. Example: the bytes 01
                                            ' 02 03 00 contain 2 and give the Y-Cb-Cr text.
                                            If InStr(Me.aryIFDDir(LDim + KK).Value, Chr(2)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "Y-Cb-Cr"
                                            ElseIf InStr(Me.aryIFDDir(LDim + KK).Value, Chr(4)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "R-G-B"
                                            Else
                                                Me.aryIFDDir(LDim + KK).Value = "Unknown components config"
                                            End If
                                        Case ExifTagEnum.FileSource
                                            ' The value 3 anywhere among the inline bytes selects
                                            ' the camera description; any other content gives the
                                            ' unknown text.
                                            If InStr(Me.aryIFDDir(LDim + KK).Value, Chr(3)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "DSC: digital still camera"
                                            Else
                                                Me.aryIFDDir(LDim + KK).Value = "Unknown file source"
                                            End If
                                        Case ExifTagEnum.SceneType
                                            If InStr(Me.aryIFDDir(LDim + KK).Value, Chr(1)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "Directly photographed image"
                                            Else
                                                Me.aryIFDDir(LDim + KK).Value = "Unknown scene type"
                                            End If
                                    End Select
                                Else
                                    ' The data for the tag is stored elsewhere (at an offset)
                                    Dim maxTagCount As Integer
                                    ' An UNDEFINED value longer than 4 bytes is read from the
                                    ' offset, capped at 61 bytes like strings.
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                    maxTagCount = Me.aryIFDDir(LDim + KK).TagCount
                                    If maxTagCount > maxStrLgth + 1 Then
                                        maxTagCount = maxStrLgth + 1
                                    End If
                                    If Me.aryIFDDir(LDim + KK).Tag_No = ExifTagEnum.UserComment Then
                                        ' UserComment starts with an 8-byte character-code header,
                                        ' so copying starts at byte 8. With the cap this keeps at
                                        ' most 53 characters, and a count of 8 or less gives an
                                        ' empty string.
                                        For TT = 8 To maxTagCount - 1       ' skip the 8-byte character code, still capped at 61 bytes max
                                            Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT))
                                        Next
                                        ' The recorded index skips the same 8-byte header, so
                                        ' BtAryOffset points at the comment text itself.
                                        Me.aryIFDDir(LDim + KK).TagOffset = Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + 8
                                    Else
                                        For TT = 0 To maxTagCount - 1       ' for now just copy whatever is there
                                            Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT))
                                        Next
                                        Me.aryIFDDir(LDim + KK).TagOffset = Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value
                                    End If

                                End If
                            Case ExifFormatEnum.fmtSHORT, ExifFormatEnum.fmtSSHORT
                                NumOfBytes = 2
                                ' A count of 1 or 2 fits inline, and only the first 16-bit value
                                ' is read, so a count of 2 still gives just the first SHORT.
                                If (Me.aryIFDDir(LDim + KK).TagCount * NumOfBytes) <= 4 Then
                                    Me.aryIFDDir(LDim + KK).Value = BitConverter.ToUInt16(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                Else
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                    CheckTagRange(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value, Me.aryIFDDir(LDim + KK).TagCount)
                                    ' For longer arrays the decimal value of each of TagCount raw
                                    ' bytes at the offset is appended with no separator;
                                    ' CheckTagRange above checks exactly those TagCount bytes.
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT)
                                    Next
                                End If
                            Case ExifFormatEnum.fmtLONG, ExifFormatEnum.fmtSLONG
                                NumOfBytes = 4
                                ' Only a count of 0 or 1 passes this test; then a single 32-bit
                                ' value is read from the value field.
                                If (Me.aryIFDDir(LDim + KK).TagCount * NumOfBytes) <= 4 Then
                                    Me.aryIFDDir(LDim + KK).Value = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                Else
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                    CheckTagRange(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value, Me.aryIFDDir(LDim + KK).TagCount)
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT)
                                    Next
                                End If
                            ' RATIONAL data is always read through the offset as two 32-bit
                            ' integers, numerator then denominator, joined as n/d. Example: 1 and
                            ' 250 give "1/250", which DivideTag can turn into a decimal. When the
                            ' count is above 1, only the first pair is read.
                            Case ExifFormatEnum.fmtRATIONAL, ExifFormatEnum.fmtSRATIONAL
                                NumOfBytes = 8
                                ' numerator and denominator are stored at an offset
                                Me.aryIFDDir(LDim + KK).Offset_To_Value = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (KK - 1) * 12 + 8)
                                Me.aryIFDDir(LDim + KK).Value = BitConverter.ToInt32(Me.ExifTemp, Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value)
                                Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & "/" & BitConverter.ToInt32(Me.ExifTemp, Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + 4)
                            ' SINGLE, DOUBLE and unknown formats keep an empty Value.
                            Case Else
                                Me.aryIFDDir(LDim + KK).Value = ""
                        End Select
                    Else
                        ' Same entry layout as the little-endian branch, read most-significant
                        ' byte first: tag and format from two bytes each, the count through
                        ' fnBA2Nbr.
                        Me.aryIFDDir(LDim + KK).Tag_No = ExifTemp(Offset + 2 + (KK - 1) * 12 + 0) * 256 + ExifTemp(Offset + 2 + (KK - 1) * 12 + 1)
                        Me.aryIFDDir(LDim + KK).Data_Format = ExifTemp(Offset + 2 + (KK - 1) * 12 + 2) * 256 + ExifTemp(Offset + 2 + (KK - 1) * 12 + 3)
                        Me.aryIFDDir(LDim + KK).TagCount = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 4, 4, True)
                        Select Case Me.aryIFDDir(LDim + KK).Data_Format
                            Case ExifFormatEnum.fmtBYTE, ExifFormatEnum.fmtSBYTE
                                ' This test uses the count alone, which matches the little-endian
                                ' test because these formats use one byte per item.
                                If Me.aryIFDDir(LDim + KK).TagCount <= 4 Then
                                    ' if the tag exists then the minimum is 1, but a zero really could have been stored
                                    Me.aryIFDDir(LDim + KK).Value = "Hex: " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 8)) & " " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 9)) & " " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 10)) & " " & Hex(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 11))
                                Else
                                    ' Byte fields longer than 4 bytes are stored at an offset
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 4, True)
                                    CheckTagRange(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value, Me.aryIFDDir(LDim + KK).TagCount)
                                    Me.aryIFDDir(LDim + KK).Value = "Hex: "
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Hex(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT)) & " "
                                    Next
                                End If
                            Case ExifFormatEnum.fmtSTRING
                                If Me.aryIFDDir(LDim + KK).TagCount <= 4 Then
                                    ' getting additional junk past terminating zero
                                    Me.aryIFDDir(LDim + KK).Value = ""
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 2         ' hope aren't missing a trailing zero
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(ExifTemp(Offset + 2 + (KK - 1) * 12 + 8 + TT))
                                    Next
                                    Me.aryIFDDir(LDim + KK).TagOffset = Offset + 2 + (KK - 1) * 12 + 8
                                Else
                                    Dim maxTagCount As Integer
                                    ' As in the little-endian branch: read at most 61 bytes from
                                    ' the offset, drop a zero terminator, and record the absolute
                                    ' start index.
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 4, True)
                                    maxTagCount = Me.aryIFDDir(LDim + KK).TagCount
                                    If maxTagCount > maxStrLgth + 1 Then
                                        maxTagCount = maxStrLgth + 1
                                    End If
                                    For TT = 0 To maxTagCount - 2       ' -2 to limit to a "1"-based zero-terminated string under the max allowed char count
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT))
                                    Next
                                    Me.aryIFDDir(LDim + KK).TagOffset = Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value
                                    If Asc(Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + maxTagCount - 1))) <> 0 Then
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + maxTagCount - 1))
                                    End If
                                End If
                            Case ExifFormatEnum.fmtUNDEFINED
                                ' Look for a comments tag here (exif data seems to be undefined, but tags should be human-readable)
                                Me.aryIFDDir(LDim + KK).Value = ""
                                If Me.aryIFDDir(LDim + KK).TagCount <= 4 Then
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset + 2 + (KK - 1) * 12 + 8 + TT))
                                    Next
                                    Me.aryIFDDir(LDim + KK).TagOffset = Offset + 2 + (KK - 1) * 12 + 8
                                    Select Case Me.aryIFDDir(LDim + KK).Tag_No
                                        Case ExifTagEnum.ComponentsConfiguration
                                            If InStr(Me.aryIFDDir(LDim + KK).Value, Chr(2)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "Y-Cb-Cr"
                                            ElseIf InStr(Me.aryIFDDir(LDim + KK).Value, Chr(4)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "R-G-B"
                                            Else
                                                Me.aryIFDDir(LDim + KK).Value = "Unknown components config"
                                            End If
                                        Case ExifTagEnum.FileSource
                                            If InStr(Me.aryIFDDir(LDim + KK).Value, Chr(3)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "DSC: digital still camera"
                                            Else
                                                Me.aryIFDDir(LDim + KK).Value = "Unknown file source"
                                            End If
                                        Case ExifTagEnum.SceneType
                                            If InStr(Me.aryIFDDir(LDim + KK).Value, Chr(1)) Then
                                                Me.aryIFDDir(LDim + KK).Value = "Directly photographed image"
                                            Else
                                                Me.aryIFDDir(LDim + KK).Value = "Unknown scene type"
                                            End If
                                    End Select
                                Else
                                    ' The data for the tag is stored elsewhere (at an offset)
                                    Dim maxTagCount As Integer
                                    ' The offset is decoded big-endian; the UserComment header
                                    ' skip and the 61-byte cap work as in the little-endian
                                    ' branch.
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 4, True)
                                    maxTagCount = Me.aryIFDDir(LDim + KK).TagCount
                                    If maxTagCount > maxStrLgth + 1 Then
                                        maxTagCount = maxStrLgth + 1
                                    End If
                                    If Me.aryIFDDir(LDim + KK).Tag_No = ExifTagEnum.UserComment Then
                                        For TT = 8 To maxTagCount - 1       ' skip the 8-byte character code, still capped at 61 bytes max
                                            Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT))
                                        Next
                                        Me.aryIFDDir(LDim + KK).TagOffset = Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + 8
                                    Else
                                        For TT = 0 To maxTagCount - 1       ' for now just copy whatever is there
                                            Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Chr(Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT))
                                        Next
                                        Me.aryIFDDir(LDim + KK).TagOffset = Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value
                                    End If

                                End If
                            Case ExifFormatEnum.fmtSHORT, ExifFormatEnum.fmtSSHORT
                                NumOfBytes = 2
                                If (Me.aryIFDDir(LDim + KK).TagCount * NumOfBytes) <= 4 Then
                                    ' A 2-byte fnBA2Nbr read returns the first SHORT in the value
                                    ' field.
                                    Me.aryIFDDir(LDim + KK).Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 2, True)
                                Else
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 4, True)
                                    CheckTagRange(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value, Me.aryIFDDir(LDim + KK).TagCount)
                                    ' The bytes at the offset are appended as decimal numbers in
                                    ' reverse order, last byte first.
                                    For TT = Me.aryIFDDir(LDim + KK).TagCount - 1 To 0 Step -1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT)
                                    Next
                                End If
                            Case ExifFormatEnum.fmtLONG, ExifFormatEnum.fmtSLONG
                                NumOfBytes = 4
                                If (Me.aryIFDDir(LDim + KK).TagCount * NumOfBytes) <= 4 Then
                                    Me.aryIFDDir(LDim + KK).Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 4, True)
                                Else
                                    Me.aryIFDDir(LDim + KK).Offset_To_Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 4, True)
                                    CheckTagRange(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value, Me.aryIFDDir(LDim + KK).TagCount)
                                    For TT = 0 To Me.aryIFDDir(LDim + KK).TagCount - 1
                                        Me.aryIFDDir(LDim + KK).Value = Me.aryIFDDir(LDim + KK).Value & Me.ExifTemp(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + TT)
                                    Next
                                End If
                            Case ExifFormatEnum.fmtRATIONAL, ExifFormatEnum.fmtSRATIONAL
                                NumOfBytes = 8
                                ' numerator and denominator are stored at an offset
                                Me.aryIFDDir(LDim + KK).Offset_To_Value = Me.fnBA2Nbr(Offset + 2 + (KK - 1) * 12 + 8, 4, True)
                                ' Numerator and denominator are both read as big-endian 32-bit
                                ' values and joined as n/d.
                                Me.aryIFDDir(LDim + KK).Value = Me.fnBA2Nbr(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + 0, 4, True) & "/" & Me.fnBA2Nbr(Offset2TIFF + Me.aryIFDDir(LDim + KK).Offset_To_Value + 4, 4, True)
                            Case Else
                                Me.aryIFDDir(LDim + KK).Value = ""
                        End Select
                    End If
                    If Me.aryIFDDir(LDim + KK).Value IsNot Nothing Then
                        ' Cuts the text at the first null character. Example: "ABC" followed by
                        ' two null bytes becomes "ABC", and a Value that starts with a null
                        ' becomes empty.
                        Dim ZeroLoc As Integer = InStr(Me.aryIFDDir(LDim + KK).Value, vbNullChar)
                        If ZeroLoc > 0 Then
                            ' Strip stray or terminating nulls from the tag.value
                            Me.aryIFDDir(LDim + KK).Value = Left(Me.aryIFDDir(LDim + KK).Value, ZeroLoc - 1)
                        End If
                    End If
                    ' In this code section we yank the Tag value for the Exif offset pointer for subIFD
                    If Me.aryIFDDir(LDim + KK).Tag_No = ExifTagEnum.ExifOffset Then
                        ' The ExifOffset value is the subIFD position relative to Offset2TIFF.
                        ' CInt throws for text that is not numeric, which ends parsing through the
                        ' Catch, and if the tag appears more than once, the last one read is used.
                        Me.Offset2ExifSubIFD = CInt(Me.aryIFDDir(LDim + KK).Value)
                    End If
                Next
                If boRL Then
                    If Not boAlreadyDone Then
                        ' The next-IFD pointer follows the last entry at Offset + 2 + NumTags*12;
                        ' for example, 10 entries in an IFD at 20 put it at 142. In the subIFD
                        ' pass it is not read and is set to 0.
                        Me.Offset2NextIFD = BitConverter.ToInt32(Me.ExifTemp, Offset + 2 + (NumTags * 12) + 0)
                    Else
                        Me.Offset2NextIFD = 0
                    End If
                Else
                    If Not boAlreadyDone Then
                        ' Assembles the 4 bytes most-significant first, the same result fnBA2Nbr
                        ' gives for a 4-byte read.
                        Me.Offset2NextIFD = Me.ExifTemp(Offset + 2 + (NumTags * 12) + 0) * 256 * 256 * 256 + Me.ExifTemp(Offset + 2 + (NumTags * 12) + 1) * 256 * 256 + Me.ExifTemp(Offset + 2 + (NumTags * 12) + 2) * 256 + Me.ExifTemp(Offset + 2 + (NumTags * 12) + 3)
                    Else
                        Me.Offset2NextIFD = 0
                    End If

                End If
                ' An IFD that has already been read is not read again
                If Me.Offset2NextIFD <> 0 AndAlso VisitedIFDs.Contains(Offset2TIFF + Me.Offset2NextIFD) Then
                    ' A pointer to an IFD parsed earlier ends the main chain instead of parsing
                    ' that IFD again.
                    Me.Offset2NextIFD = 0
                End If
                ' When there is no further IFD, continue once with the Exif subIFD
                If Me.Offset2NextIFD = 0 And Not boAlreadyDone Then
                    Me.Offset2NextIFD = Me.Offset2ExifSubIFD
                    boAlreadyDone = True
                End If
                ' File offsets are relative to the TIFF header, so the next absolute index is
                ' Offset2TIFF plus the pointer; when the pointer is 0 the loop exits and this
                ' index is not used.
                Offset = Offset2TIFF + Offset2NextIFD
            Loop Until Me.Offset2NextIFD = 0
        Catch ex As Exception
            ' Shows the error with the file name and returns normally, so ExifLoad continues as if
            ' parsing had finished.
            MessageBox.Show(ex.Message & vbCrLf & ex.ToString & vbCrLf & "File: " & Me.strCurrFile, "Read Exif Tags", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Throws IndexOutOfRangeException when Count bytes from Start would fall outside ExifTemp;
    ''' CLng keeps Start + Count from overflowing Integer. A count of 0 or less never throws.
    ''' Example: Start 5000 with Count 10 on a 5005-byte array throws.
    ''' </summary>
    Private Sub CheckTagRange(ByVal Start As Integer, ByVal Count As Integer)
        ' the tag data has to lie inside the image bytes
        If Count > 0 AndAlso (Start < 0 OrElse CLng(Start) + Count > ExifTemp.Length) Then
            Throw New IndexOutOfRangeException()
        End If
    End Sub
    ''' <summary>
    ''' Converts NumBytes bytes at Offset, most-significant first, into an Integer by reversing them
    ''' into a 4-byte buffer and decoding it with BitConverter. When boLR is False the bytes are
    ''' copied in their stored order and a warning box is shown first. Any exception is shown in a
    ''' message box and gives 0, so callers receive 0 and no error.
    ''' </summary>
    Private Function fnBA2Nbr(ByVal Offset As Integer, ByVal NumBytes As Integer, ByVal boLR As Boolean) As Integer
        ' Reads a big-endian 2- or 4-byte integer at Offset

        Dim LclAry(3) As Byte
        Dim KK As Integer
        Dim LclShift As Integer
        Try

            ' LclShift places a 2-byte value in buffer indexes 2-3, where the ToUInt16 call below
            ' reads it.
            LclShift = 4 - NumBytes
            If boLR = False Then
                For KK = 0 To NumBytes - 1
                    LclAry(KK) = Me.ExifTemp(Offset + KK)
                Next
                MessageBox.Show("Potential error; should not be in this code section" & vbCrLf & _
                                "File: " & Me.strCurrFile & vbCrLf & _
                                "Offset: " & Offset & "   # of bytes: " & NumBytes & "   L-to-R: " & boLR & _
                                vbCrLf & vbCrLf & "Will try to continue", "Parse Exif Data", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                For KK = 0 To NumBytes - 1
                    ' Byte KK goes to index 3 - KK for both sizes. Example on a little-endian
                    ' host: the bytes 01 02 in a 2-byte read land at indexes 3 and 2, and ToUInt16
                    ' at index 2 gives 0x0102 = 258; 00 00 00 08 in a 4-byte read gives 8.
                    LclAry(NumBytes + LclShift - 1 - KK) = Me.ExifTemp(Offset + KK)
                Next
            End If
            If NumBytes = 4 Then
                fnBA2Nbr = BitConverter.ToInt32(LclAry, 0)
            ElseIf NumBytes = 2 Then
                ' The UInt16 result widens to Integer, so 2-byte reads are never negative.
                fnBA2Nbr = BitConverter.ToUInt16(LclAry, 2)
            Else
                ' Sizes other than 2 or 4 show a box and return 0.
                MessageBox.Show("Internal error: can parse only 2 or 4 bytes, not " & NumBytes, "fnBA2Nbr", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                fnBA2Nbr = 0
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.ToString & "File: " & Me.strCurrFile & vbCrLf & "# of bytes: " & NumBytes & "  L-to-R: " & boLR, "Parse Exif Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            fnBA2Nbr = 0
        End Try

    End Function
    ''' <summary>
    ''' Turns an n/d string, such as a RATIONAL Value, into a number with one decimal. Text without
    ''' a slash, with a part that does not parse, or with a zero denominator comes back unchanged.
    ''' Example: "28/10" gives "2.8", and "1/250" gives "0.0" because 0.004 rounds to one decimal.
    ''' The decimal separator follows the current culture.
    ''' </summary>
    Function DivideTag(ByVal tagvalue As String) As String
        If tagvalue.IndexOf("/") < 0 Then Return tagvalue
        Dim num, den As Integer
        Dim iratio As Double
        ' And, unlike AndAlso, runs both TryParse calls; both must succeed before dividing.
        If Integer.TryParse(tagvalue.Substring(0, tagvalue.IndexOf("/")), num) _
        And Integer.TryParse(tagvalue.Substring(tagvalue.IndexOf("/") + 1), den) Then
            If den = 0 Then Return tagvalue
            ' In Visual Basic, / on two Integers yields a Double, so the quotient is not
            ' truncated.
            iratio = num / den
            Return iratio.ToString("0.0")
        Else
            Return tagvalue
        End If
    End Function

    ''' <summary>
    ''' Parses the text as an integer and returns the first of two fixed strings for even values and
    ''' the second for odd ones; text that is not numeric is returned as it is. Example: 16 gives
    ''' the first string and 25 the second.
    ''' </summary>
    Function FlashMode(ByVal tagvalue As String) As String
        ' Bit 0 of the Exif Flash tag value tells whether the flash fired
        Dim i As Integer
        If Integer.TryParse(tagvalue, i) Then
            If i Mod 2 = 0 Then Return "オフ" Else Return "使用"
        Else
            Return tagvalue
        End If
    End Function

    ''' <summary>
    ''' Values of the entry's data-format field, read 2 bytes into each entry. GetTags decodes
    ''' formats 1 to 10 and gives SINGLE and DOUBLE an empty Value.
    ''' </summary>
    Private Enum ExifFormatEnum As Integer
        fmtBYTE = 1
        fmtSTRING = 2
        fmtSHORT = 3
        fmtLONG = 4
        fmtRATIONAL = 5
        fmtSBYTE = 6
        fmtUNDEFINED = 7
        fmtSSHORT = 8
        fmtSLONG = 9
        fmtSRATIONAL = 10
        fmtSINGLE = 11
        fmtDOUBLE = 12
    End Enum
    ''' <summary>
    ''' Tag numbers compared with the 16-bit tag field of each entry. Several names share a number,
    ''' so either name finds the same entries, and Tag returns the first match whichever IFD the
    ''' name is listed under.
    ''' </summary>
    Public Enum ExifTagEnum As Integer
        ImageDescription = 270
        Make = 271
        Model = 272
        Orientation = 274
        XResolution = 282
        YResolution = 283
        ResolutionUnit = 296
        Software = 305
        DateTime = 306
        WhitePoint = 318
        PrimaryChromaticities = 319
        YCbCrCoefficients = 529
        YCbCrPositioning = 531
        ReferenceBlackWhite = 532
        Copyright = 33432   'Copyright holder
        '--Exif IFD Values
        ExifOffset = 34665        'This value allows to access to the ExifIFD
        ExposureTime = 33434
        FNumber = 33437
        ExposureProgram = 34850
        ISOSpeedRatings = 34855
        ExifVersion = 36864
        DateTimeOriginal = 36867
        DateTimeDigitized = 36868
        ''' <summary>
        ''' When stored inline, GetTags replaces its value with a fixed description chosen from the
        ''' component bytes.
        ''' </summary>
        ComponentsConfiguration = 37121
        CompressedBitsPerPixel = 37122
        ShutterSpeedValue = 37377
        ApertureValue = 37378
        BrightnessValue = 37379
        ExposureBiasValue = 37380
        MaxApertureValue = 37381
        SubjectDistance = 37382
        MeteringMode = 37383
        LightSource = 37384
        ''' <summary>
        ''' The text Value of this tag is the input FlashMode expects.
        ''' </summary>
        Flash = 37385
        FocalLength = 37386
        MakerNote = 37500
        ''' <summary>
        ''' When stored at an offset, GetTags drops the first 8 bytes of this value.
        ''' </summary>
        UserComment = 37510
        SubsecTime = 37520
        SubsecTimeOriginal = 37521
        SubsecTimeDigitized = 37522
        '-- More Exif IFD Values - Exif IFD read via EXIFOFFSET Tag :
        FlashPixVersion = 40960
        ColorSpace = 40961
        ExifImageWidth = 40962
        ExifImageHeight = 40963
        RelatedSoundFile = 40964
        ExifInteroperabilityOffset = 40965
        FocalPlaneXResolution = 41486
        FocalPlaneYResolution = 41487
        FocalPlaneResolutionUnit = 41488
        ExposureIndex = 41493
        SensingMethod = 41495
        ''' <summary>
        ''' Stored inline, this tag and SceneType are replaced by fixed descriptions in GetTags.
        ''' </summary>
        FileSource = 41728
        SceneType = 41729
        CFAPattern = 41730
        '-- Second list
        InteroperabilityIndex = 1
        InteroperabilityVersion = 2
        RelatedImageFileFormat = 4096
        RelatedImageWidth = 4097
        RelatedImageLength = 4098
        '-- SubImage
        ImageWidth = 256
        ImageHeight = 257
        BitsPerSample = 258
        Compression = 259
        PhotometricInterpretation = 262
        StripOffsets = 273
        SamplePerPixel = 277
        RowsPerStrip = 278
        StripByteCounts = 279
        XResolution2 = 282           '-- is the same as the exif tag XResolution define before
        YResolution2 = 283           '-- is the same as the exif tag YResolution define before
        PlanarConfiguration = 284
        ResolutionUnit2 = 296        '-- is the same as the exif tag ResolutionUnit define before
        JPEGInterchangeFormat = 513
        JPEGInterchangeFormatLength = 514
        YCbCrCoeffecients = 529      '-- is the same as the exif tag YCbCrCoefficients define before
        YCbCrSubSampling = 530
        YCbCrPositioning2 = 531      '-- is the same as the exif tag YCbCrPositioning define before
        ReferenceBlackWhite2 = 532   '-- is the same as the exif tag ReferenceBlackWhite define before
        NewSubfileType = 254
        SubfileType = 255
        TransferFunction = 301
        Artist = 315
        Predictor = 317
        TileWidth = 322
        TileLength = 323
        TileOffsets = 324
        TileByteCounts = 325
        SubIFDs = 330
        JPEGTables = 347
        CFARepeatPatternDim = 33421
        CFAPattern2 = 33422
        BatteryLevel = 33423
        IPTC_NAA = 33723
        InterColorProfile = 34675
        SpectralSensitivity = 34852
        GPSInfo = 34853
        OECF = 34856
        Interlace = 34857
        TimeZoneOffset = 34858
        SelfTimerMode = 34859
        FlashEnergy = 37387
        SpatialFrequencyResponse = 37388
        Noise = 37389
        ImageNumber = 37393
        SecurityClassification = 37394
        ImageHistory = 37395
        SubjectLocation = 37396
        ExposureIndex2 = 37397
        TIFFEPStandardID = 37398
        FlashEnergy2 = 41483
        SpatialFrequencyResponse2 = 41484
        SubjectLocation2 = 41492
        FocalLengthIn35mmFilm = 41989
        DigitalZoomRatio = 41988

    End Enum
End Class
