''' <summary>
''' Pictures are checked from file to screen using a JPEG whose Exif block ExifJpeg writes byte by
''' byte, so every tag value is known beforehand. That file is shown by the form, which fills the
''' file-name label and the _ExifText overlay. It is also fed to the Exif reader directly, and the
''' reader is reused across loads, so each load must replace the previous one's tags. Files that
''' aren't pictures, and folder lists with a missing entry, are covered too.
''' </summary>
Public Class PictureTests

    ''' <summary>
    ''' A JPEG with an Exif block: make Canon, model EOS 5D, F 28/10, ISO 400, flash fired, in
    ''' the byte order "II" or "MM". IFD0 points to the Exif IFD by the tag subIfdTag.
    ''' </summary>
    Private Shared Function ExifJpeg(ByVal file As String, ByVal littleEndian As Boolean, Optional ByVal subIfdTag As Integer = 34665) As String
        Dim tiff As New List(Of Byte)
        ' Writes the low size bytes of value, lowest first for "II" and highest first for "MM":
        ' put(42, 2) gives 2A 00 or 00 2A.
        Dim put = Sub(value As Long, size As Integer)
                      Dim b(size - 1) As Byte
                      For i As Integer = 0 To size - 1
                          b(If(littleEndian, i, size - 1 - i)) = CByte((value >> (8 * i)) And &HFF)
                      Next
                      tiff.AddRange(b)
                  End Sub
        ' Builds a 12-byte IFD entry: tag, format, count and a 4-byte value or offset. A 2-byte
        ' SHORT value is padded with 2 zero bytes to fill that field.
        Dim entry = Sub(tag As Integer, format As Integer, count As Integer, value As Long, size As Integer)
                        put(tag, 2) : put(format, 2) : put(count, 4) : put(value, size)
                        If size = 2 Then put(0, 2)
                    End Sub
        tiff.AddRange(Text.Encoding.ASCII.GetBytes(If(littleEndian, "II", "MM")))
        put(42, 2) : put(8, 4)
        ' IFD0 at 8 and the Exif IFD at 50, each 3 entries; their data from 92.
        put(3, 2)
        ' Each IFD takes 2 + 3 × 12 + 4 = 42 bytes, so 8 + 42 = 50 and 50 + 42 = 92. "Canon" with
        ' its null fills 92 to 97, and the model starts at 98.
        entry(271, 2, 6, 92, 4)
        entry(272, 2, 7, 98, 4)
        entry(subIfdTag, 4, 1, 50, 4)
        put(0, 4)
        put(3, 2)
        ' The model's 7 bytes end at 104, and the extra null pads to 106, where the RATIONAL 28/10
        ' lies.
        entry(33437, 5, 1, 106, 4)
        entry(34855, 3, 1, 400, 2)
        entry(37385, 3, 1, 1, 2)
        put(0, 4)
        tiff.AddRange(Text.Encoding.ASCII.GetBytes("Canon" & vbNullChar & "EOS 5D" & vbNullChar & vbNullChar))
        put(28, 4) : put(10, 4)

        Dim jpeg As Byte()
        Using b As New Bitmap(64, 48), ms As New MemoryStream()
            b.Save(ms, Imaging.ImageFormat.Jpeg)
            jpeg = ms.ToArray()
        End Using
        Dim app1 As New List(Of Byte) From {&HFF, &HE1, 0, 0}
        app1.AddRange(Text.Encoding.ASCII.GetBytes("Exif" & vbNullChar & vbNullChar))
        app1.AddRange(tiff)
        ' The APP1 length is big-endian in either byte order and counts its own two length bytes
        ' but not the FF E1 marker, hence Count - 2.
        app1(2) = CByte((app1.Count - 2) >> 8) : app1(3) = CByte((app1.Count - 2) And &HFF)
        Dim all As New List(Of Byte)(jpeg.Take(2))
        all.AddRange(app1)
        all.AddRange(jpeg.Skip(2))
        IO.File.WriteAllBytes(file, all.ToArray())
        Return file
    End Function

    <Fact>
    Public Sub PictureShowsNameSizeAndExifOverlay()
        Dim dir As String = NewFolder()
        Dim f As PhotoFrame.MainForm = ShowForm(dir)
        Dim jpg As String = ExifJpeg(Path.Combine(dir, "photo.jpg"), True)

        CallPrivate(f, "DispPicture", jpg)

        Assert.Equal(jpg & "(64 x 48)", f.FileName.Text)
        Dim overlay As String = CStr(Field(f, "_ExifText"))
        Assert.Contains("メーカー：Canon", overlay)
        Assert.Contains("モデル：EOS 5D", overlay)
        Assert.Contains("F値：2.8", overlay)
        Assert.Contains("ISO：400", overlay)
        Assert.Contains("Flash：使用", overlay)
    End Sub

    <Fact>
    Public Sub ExifRules()
        Dim dir As String = NewFolder()
        Dim exif As New PhotoFrame.clsExifReader()

        ' Big-endian ("MM") Exif is read as well.
        Dim mm As String = ExifJpeg(Path.Combine(dir, "mm.jpg"), False)
        Assert.True(exif.ExifLoad(mm, File.ReadAllBytes(mm)))
        Assert.Equal("Canon", exif(PhotoFrame.clsExifReader.ExifTagEnum.Make))
        Assert.Equal("EOS 5D", exif(PhotoFrame.clsExifReader.ExifTagEnum.Model))
        Assert.Equal("28/10", exif(PhotoFrame.clsExifReader.ExifTagEnum.FNumber))
        Assert.Equal("400", exif(PhotoFrame.clsExifReader.ExifTagEnum.ISOSpeedRatings))

        ' The same reader then takes images without an Exif IFD pointer, or without an APP1 block.
        Dim noPointer As String = ExifJpeg(Path.Combine(dir, "nopointer.jpg"), True, 274)
        Assert.True(exif.ExifLoad(noPointer, File.ReadAllBytes(noPointer)))
        Assert.Equal("Canon", exif(PhotoFrame.clsExifReader.ExifTagEnum.Make))
        Assert.Equal("", exif(PhotoFrame.clsExifReader.ExifTagEnum.ISOSpeedRatings))
        ' A file holding only the start and end markers, with no APP1 block between, makes the
        ' load fail.
        Assert.False(exif.ExifLoad("cut.jpg", {&HFF, &HD8, &HFF, &HD9}))

        ' A JPEG without Exif: no tags, and an empty overlay.
        Dim plain As String = Path.Combine(dir, "plain.jpg")
        Using b As New Bitmap(8, 8)
            b.Save(plain, Imaging.ImageFormat.Jpeg)
        End Using
        Assert.False(New PhotoFrame.clsExifReader().ExifLoad(plain, File.ReadAllBytes(plain)))
        Dim f As PhotoFrame.MainForm = ShowForm(dir)
        CallPrivate(f, "DispExif", plain, File.ReadAllBytes(plain))
        Assert.Equal("", CStr(Field(f, "_ExifText")))

        ' The quotient is formatted with one decimal in the current culture, which is why the
        ' expected value is built the same way. A zero denominator, or text with no slash, comes
        ' back unchanged.
        Assert.Equal((2.8).ToString("0.0"), exif.DivideTag("28/10"))
        Assert.Equal("5/0", exif.DivideTag("5/0"))
        Assert.Equal("400", exif.DivideTag("400"))
        ' In Exif's Flash tag the lowest bit tells whether the flash fired: 25 has it set and 16
        ' doesn't. Text that isn't a number comes back as it is.
        Assert.Equal("使用", exif.FlashMode("25"))
        Assert.Equal("オフ", exif.FlashMode("16"))
        Assert.Equal("auto", exif.FlashMode("auto"))
    End Sub

    <Fact>
    Public Sub FileThatIsNoPictureShowsAnError()
        Dim dir As String = NewFolder()
        Dim f As PhotoFrame.MainForm = ShowForm(dir)
        Dim bad As String = Path.Combine(dir, "bad.jpg")
        File.WriteAllText(bad, "not a picture")

        CallPrivate(f, "DispPicture", bad)

        Assert.StartsWith("DispPicture Error:", f.FileName.Text)
    End Sub

    <Fact>
    Public Sub LoadingFolders()
        Dim dir As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        Dim upper As String = SavePicture(Path.Combine(dir, "sub", "A.JPG"), 4, 4)
        Dim wide As String = SavePicture(Path.Combine(dir, "b.ｐｎｇ"), 4, 4)
        File.WriteAllText(Path.Combine(dir, "notes.txt"), "")
        Settings("PlayMovie") = 0
        Settings("DispPDF") = 0
        Dim f As PhotoFrame.MainForm = ShowForm(Path.Combine(dir, "missing") & "," & dir)

        ' The missing folder is logged, and the real one still loads.
        Dim files As ArrayList = DirectCast(Field(f, "_Files"), ArrayList)
        ' Subfolders are searched, upper-case and full-width extensions are taken, and notes.txt
        ' is left out; the order is not compared.
        Assert.Equal({upper, wide}.OrderBy(Function(x) x), files.Cast(Of String).OrderBy(Function(x) x))
    End Sub
End Class
