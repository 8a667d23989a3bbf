Imports System.Text.RegularExpressions

''' <summary>
''' Movie and PDF handling is driven through the form's private methods by reflection, and judged by
''' the form's fields, the stub controls and the log lines added meanwhile.
''' </summary>
Public Class MediaTests

    ''' <summary>
    ''' A 3-second MPEG program stream, as a DVD's VOB holds, made with ffmpeg.
    ''' </summary>
    Private Shared ReadOnly Clip As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clip.mpg")

    ''' <summary>
    ''' Always the lowest value.
    ''' </summary>
    Private Class LowestRandom
        Inherits Random
        ''' <summary>
        ''' Only this overload is replaced; the other overloads keep Random's behaviour.
        ''' </summary>
        Public Overrides Function [Next](ByVal maxValue As Integer) As Integer
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' The settings are written before ShowForm builds the form. Because they live in the shared
    ''' default settings, they stay in force for the tests that follow.
    ''' </summary>
    Private Shared Function MovieForm(ByVal dir As String) As PhotoFrame.MainForm
        Settings("PlayMovie") = 1
        Settings("MoviePlayTime") = 1
        ' The frame starts over an empty folder; the test hands it the file.
        Return ShowForm(dir)
    End Function

    ''' <summary>
    ''' Any method name other than "PrepareMovie" waits on the PDF worker. Pump gives up after 10
    ''' seconds without failing, so a worker that is still busy shows up in the assertions that
    ''' follow.
    ''' </summary>
    Private Shared Sub Prepare(ByVal f As PhotoFrame.MainForm, ByVal method As String, ByVal file As String)
        CallPrivate(f, method, file)
        Dim worker As ComponentModel.BackgroundWorker = If(method = "PrepareMovie", f.BackgroundPrepareMovie, f.BackgroundPreparePdf)
        Pump(Function() Not worker.IsBusy, 10)
    End Sub

    Private Shared Function Iso(ByVal file As String, ByVal name As String, ByVal content As Byte()) As String
        Dim builder As New DiscUtils.Iso9660.CDBuilder()
        builder.AddFile(name, content)
        builder.Build(file)
        Return file
    End Function

    Private Shared Function Pdf(ByVal file As String, ByVal pages As Integer) As String
        ' A text-only PDF: object 1 is the Pages node with /Count, and objects 2 to pages+1 are
        ' one /Page each. For 3 pages that makes objects 1 to 4; for 0 pages there is only object
        ' 1.
        Dim s As String = "%PDF-1.4" & vbLf & "1 0 obj << /Type /Pages /Count " & pages & " >> endobj" & vbLf
        For i As Integer = 1 To pages
            s &= (i + 1) & " 0 obj << /Type /Page /Parent 1 0 R >> endobj" & vbLf
        Next
        IO.File.WriteAllText(file, s & "%%EOF" & vbLf)
        Return file
    End Function

    <Fact>
    Public Sub MoviePlaysForItsTimeFromAStartInside()
        Dim dir As String = NewFolder()
        Dim f As PhotoFrame.MainForm = MovieForm(dir)
        Dim movie As String = Path.Combine(dir, "clip.mpg")
        File.Copy(Clip, movie)
        ' Only what the log gains after this length belongs to this test, since the day's log file
        ' also holds every earlier test's lines.
        Dim logStart As Integer = LogText().Length

        Prepare(f, "PrepareMovie", movie)
        Assert.True(CBool(Field(f, "_IsMovieReady")))
        CallPrivate(f, "PlayMovie", movie)

        Dim log As String = LogText().Substring(logStart)
        Assert.Contains(movie & "  時間:3", log)
        ' The play position read from the log must lie inside the 3-second clip.
        Assert.InRange(CInt(Regex.Match(log, "再生位置:(\d+)").Groups(1).Value), 0, 2)
        Assert.Contains("部分再生終了", log)
        ' These checks run right after PlayMovie returns, so the movie's playing and closing both
        ' happen within that call.
        Assert.Equal("", f.AxWindowsMediaPlayer1.URL)
        Assert.Equal(WMPLib.WMPPlayState.wmppsStopped, f.AxWindowsMediaPlayer1.playState)
    End Sub

    <Fact>
    Public Sub IsoVobIsCopiedAndPlayed()
        Dim dir As String = NewFolder()
        Dim f As PhotoFrame.MainForm = MovieForm(dir)
        Dim image As String = Iso(Path.Combine(dir, "dvd.iso"), "VIDEO_TS\VTS_01_1.VOB", File.ReadAllBytes(Clip))
        Dim logStart As Integer = LogText().Length

        Prepare(f, "PrepareMovie", image)
        Assert.True(CBool(Field(f, "_IsMovieReady")))
        ' PrepareMovie pulls the VOB out of the image into temp.vob beside the program, byte for
        ' byte.
        Assert.Equal(File.ReadAllBytes(Clip), File.ReadAllBytes(PhotoFrame.CF.GetAppPath() & "temp.vob"))
        CallPrivate(f, "PlayMovie", image)

        Assert.Contains(image & "  時間:3", LogText().Substring(logStart))
    End Sub

    <Fact>
    Public Sub PdfIsPagedThroughInBothModes()
        Dim dir As String = NewFolder()
        Settings("DispPDF") = 1
        Dim f As PhotoFrame.MainForm = ShowForm(dir)
        Prepare(f, "PreparePdf", Pdf(Path.Combine(dir, "doc.pdf"), 3))
        Assert.True(CBool(Field(f, "_IsPdfReady")))

        ' All pages, one after another.
        Settings("PDFDispPages") = 0
        CallPrivate(f, "DispPDF")
        ' The stub's Text shows the file name and the page last set, so "temp.pdf page 3" means
        ' the copy was paged up to its third and last page.
        Assert.Equal("temp.pdf page 3", f.AxAcroPDF.Text)

        ' Two pages from the lowest random start, which is the first page.
        Settings("PDFDispPages") = 2
        ' The form draws its start page from _cRandom, so swapping in this generator makes the
        ' start predictable.
        SetField(f, "_cRandom", New LowestRandom())
        CallPrivate(f, "DispPDF")
        Assert.Equal("temp.pdf page 2", f.AxAcroPDF.Text)
    End Sub

    <Fact>
    Public Sub MediaRules()
        Dim dir As String = NewFolder()
        Settings("DispPDF") = 1
        Dim f As PhotoFrame.MainForm = MovieForm(dir)

        ' A DVD image without a VOB is never ready.
        Prepare(f, "PrepareMovie", Iso(Path.Combine(dir, "data.iso"), "README.TXT", {65, 66}))
        Assert.False(CBool(Field(f, "_IsMovieReady")))

        ' Page objects are counted, else /Height entries; -1 for a missing file.
        Assert.Equal(3, PhotoFrame.CF.GetPDFPages(Pdf(Path.Combine(dir, "three.pdf"), 3)))
        Dim scanned As String = Path.Combine(dir, "scan.pdf")
        File.WriteAllText(scanned, "<< /Width 8 /Height 600/Filter /DCTDecode >>" & vbLf & "<< /Height 600/ >>" & vbLf)
        ' The scanned file has no /Page object, so its two /Height entries give the count of 2.
        Assert.Equal(2, PhotoFrame.CF.GetPDFPages(scanned))
        Assert.Equal(-1, PhotoFrame.CF.GetPDFPages(Path.Combine(dir, "missing.pdf")))

        ' A PDF without pages is not ready.
        Dim logStart As Integer = LogText().Length
        Prepare(f, "PreparePdf", Pdf(Path.Combine(dir, "empty.pdf"), 0))
        Assert.False(CBool(Field(f, "_IsPdfReady")))
        Assert.Contains("PDF Format Error!", LogText().Substring(logStart))

        ' Extensions match in any case and in full-width letters, and an .iso counts as a movie.
        For Each movie As String In {"a.MP4", "a.ｍｐ４", "a.Iso"}
            Assert.True(CBool(CallPrivate(f, "IsMovieFile", movie)))
        Next
        Assert.False(CBool(CallPrivate(f, "IsMovieFile", "a.mp3")))
        For Each doc As String In {"a.PDF", "a.ｐｄｆ"}
            Assert.True(CBool(CallPrivate(f, "IsPDFFile", doc)))
        Next
        Assert.False(CBool(CallPrivate(f, "IsPDFFile", "a.pdf.txt")))
    End Sub
End Class
