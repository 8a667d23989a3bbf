' A slideshow window that picks random files from configured folders and shows them. Pictures get
' their EXIF data, movies are played (including a VOB taken out of a DVD ISO image), PDFs are
' paged through, and an optional daily schedule puts the app to sleep and wakes it. A background
' worker builds the file list, and a 300 ms ChangeTimer picks the next item; pictures are shown at
' once, while movies and PDFs first go to their own background workers, which copy what is needed
' to temp.vob or temp.pdf beside the application and then raise _IsMovieReady or _IsPdfReady. A
' later tick sees the flag, plays or displays the item and clears the flag. Each display method
' stops ChangeTimer while it runs and restarts it in Finally, and AutoOnOffTimer moves between
' awake and sleeping at the configured off and on times.
Imports System.Drawing.Color
Imports System.Runtime.InteropServices

Public Class MainForm

    ''' <summary>
    ''' Full paths of every playable file found under the configured folders; ChangeTimer_Tick picks
    ''' from it by random index, and ReloadFile replaces it with a new list.
    ''' </summary>
    Private _Files As ArrayList
    ''' <summary>
    ''' Set by BackgroundPrepareMovie_DoWork while it runs, so a second run started while one is
    ''' active leaves at once.
    ''' </summary>
    Private _IsPreparingMovie As Boolean
    Private _IsPreparingPdf As Boolean
    ''' <summary>
    ''' Raised by the movie worker when _CurrentMovieFile (and temp.vob for an ISO) can be played;
    ''' ChangeTimer_Tick plays it and clears the flag.
    ''' </summary>
    Private _IsMovieReady As Boolean = False
    ''' <summary>
    ''' Raised by the PDF worker once temp.pdf is copied and has at least one page; ChangeTimer_Tick
    ''' displays it and clears the flag.
    ''' </summary>
    Private _IsPdfReady As Boolean = False
    ''' <summary>
    ''' Page count of temp.pdf, set by BackgroundPreparePdf_DoWork and read by DispPDF to bound its
    ''' page loops; 0 means the file could not be read as a PDF.
    ''' </summary>
    Private _PDFPages As Integer
    Private _CurrentPdfFile As String
    Private _CurrentMovieFile As String
    ''' <summary>
    ''' Path of the VOB chosen inside the current ISO, or empty when none was chosen; PlayMovie uses
    ''' it to choose between temp.vob and the file itself.
    ''' </summary>
    Private _CurrentVobFile As String
    ''' <summary>
    ''' Re-entrancy guard for ChangeTimer_Tick, held true for the whole time a picture, movie or PDF
    ''' is being shown.
    ''' </summary>
    Private _IsChanging As Boolean
    Private _IsBuffered As Boolean
    ''' <summary>
    ''' True between the scheduled off time and on time; while it is set, ChangeTimer_Tick does
    ''' nothing.
    ''' </summary>
    Private _IsAppSleeping As Boolean
    Private _IsPlayMovie As Boolean
    Private _IsDispPDF As Boolean
    ''' <summary>
    ''' Text built by DispExif and drawn by ExifInfo_Paint; empty when the picture has no readable
    ''' EXIF data.
    ''' </summary>
    Private _ExifText As String
    ''' <summary>
    ''' Next wake-up time, set from the AutoOnTime setting when the app goes to sleep.
    ''' </summary>
    Private _NextOnTime As DateTime
    ''' <summary>
    ''' Next sleep time, set from the AutoOffTime setting at startup and on each wake-up.
    ''' </summary>
    Private _NextOffTime As DateTime

    Const SC_SCREENSAVE As Integer = &HF140
    Const WM_SYSCOMMAND As Integer = &H112
    Private Declare Function SendMessageA Lib "user32" (ByVal hWnd As Integer, _
     ByVal Msg As Integer, _
     ByVal wParam As Integer, _
     ByVal lParam As Integer) As Integer

    Private _cRandom As Random
    '定数宣言
    Const VK_SHIFT As Integer = &H10
    Const KEYEVENTF_KEYUP As Integer = &H2
    Const KEYEVENTF_EXTENDEDKEY As Integer = &H1
    Const INPUT_KEYBOARD As Integer = 1

    'User32関数宣言
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function SendInput( _
     ByVal nInputs As Integer, _
     ByVal pInputs() As INPUT, _
     ByVal cbsize As Integer) As Integer
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function MapVirtualKey( _
     ByVal wCode As Integer, _
     ByVal wMapType As Integer) As Integer
    End Function


    '構造体定義
    <StructLayout(LayoutKind.Sequential, Size:=28)> _
    Private Structure INPUT
        Dim type As Int32
        Dim ki As KEYBDINPUT
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
     Private Structure KEYBDINPUT
        Public wVk As Short    '16ビット変換キーコード
        Public wScan As Short   '16ビットハードウェアスキャンコード
        Public dwFlags As Integer   'キーストロークフラグ   
        Public time As Integer   '関連するタイムスタンプ
        Public dwExtraInfo As IntPtr   '追加情報
        ' INPUT's union is as large as MOUSEINPUT: 8 more bytes, so that INPUT is 28 bytes in a
        ' 32-bit process and 40 in a 64-bit one.
        Public pad1, pad2 As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure keyEvents
        Dim kCode As Integer   'キーコード
        Dim kFlag As Short   '押し下げフラグ（0=ダウン 1=アップ）
    End Structure

    '----------------------------------------------------------------------
    'キーボード入力シミュレート関数(キーイベント生成)
    Private Sub SendKeyInput(ByVal wkey() As keyEvents)
        Dim intWcnt As Integer
        '構造体の設定
        Dim inputs() As INPUT
        ' GetUpperBound gives the last index, so inputs gets exactly one INPUT per key event; for
        ' the two-element array from ScreenSaverOff, intWcnt is 1 and two inputs are sent.
        intWcnt = wkey.GetUpperBound(0)
        ReDim inputs(intWcnt)
        For I As Integer = 0 To intWcnt
            inputs(I).type = INPUT_KEYBOARD
            With inputs(I).ki
                .wVk = wkey(I).kCode                         'キーコード
                ' Map type 0 turns the virtual key code into its hardware scan code, so each event
                ' carries both the key code and the scan code.
                .wScan = MapVirtualKey(wkey(I).kCode, 0)     'キースキャンコード取得
                ' Any nonzero kFlag is sent as a key-up.
                If wkey(I).kFlag = 0 Then                    'キーダウン
                    .dwFlags = KEYEVENTF_EXTENDEDKEY
                Else
                    .dwFlags = KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP    'キーアップ
                End If
                .time = 0
                .dwExtraInfo = IntPtr.Zero
            End With
        Next I

        'キーイベントの生成
        SendInput(inputs.Length, inputs, Marshal.SizeOf(GetType(INPUT)))
    End Sub

    ''' <summary>
    ''' Asks Windows, through this window, to start the screen saver; AutoOnOffTimer_Tick calls this
    ''' when the app goes to sleep.
    ''' </summary>
    Private Sub ScreenSaverOn()
        SendMessageA(Me.Handle, WM_SYSCOMMAND, SC_SCREENSAVE, 0)
    End Sub

    ''' <summary>
    ''' Wakes the display after a sleep. It taps Shift, moves the mouse and waits five seconds, then
    ''' asks ScreenSaver to turn the screen saver off. The two stages are in separate Try blocks so
    ''' a failure in the first still lets the second run, and each failure is only logged.
    ''' </summary>
    Private Sub ScreenSaverOff()

        Dim kEvents() As keyEvents
        ReDim Preserve kEvents(1)

        kEvents(0).kCode = VK_SHIFT      'キーコード設定(Shift)
        kEvents(0).kFlag = 0             '押し下げ中にする
        kEvents(1).kCode = VK_SHIFT      'キーコード設定(Shift)
        kEvents(1).kFlag = 1             '押し下げ終了にする
        'キーイベント要求発行

        Try
            SendKeyInput(kEvents)
            CF.MouseMove()
            CF.Wait(5000)
        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, " ScreenSaver復帰処理エラー:" & ex.Message))
        End Try
        Try

            Dim s As New ScreenSaver()
            s.TurnOffScreenSaver()

        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, " ScreenSaverからの復帰エラー:" & ex.Message))
        End Try

    End Sub

    Private Sub MonitorOff()
        CF.LogWrite(New CF.LogParam(MsgType.ANY, "モニタOFFにします"))
        ' The log text marks this as turning the monitor off; the same system command is sent with
        ' lParam 2 here and -1 in MonitorOn.
        SendMessageA(-1, WM_SYSCOMMAND, &HF170, 2)
    End Sub

    Private Sub MonitorOn()
        CF.LogWrite(New CF.LogParam(MsgType.ANY, "モニタONにします"))
        SendMessageA(-1, WM_SYSCOMMAND, &HF170, -1)
        ' A mouse move follows the on message so the display also sees user input.
        CF.MouseMove()
    End Sub

    Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        CF.LogWrite(New CF.LogParam(MsgType.ANY, "終了します"))
        End
    End Sub

    Private Sub SaveWindowPos()
        ' Stored as "left,top,width,height", the exact comma-separated order that RestoreWindowPos
        ' reads back.
        My.Settings.WindowPosition = Me.Left & "," & Me.Top & "," & Me.Width & "," & Me.Height
        My.Settings.Save()
        CF.LogWrite(New CF.LogParam(MsgType.ANY, " Window位置を保存しました:" & My.Settings.WindowPosition))
    End Sub

    Private Sub RestoreWindowPos()
        Dim p() As String
        ' An empty or short setting makes the p(...) lookups or CInt throw; FullScreen catches
        ' that and maximizes the window instead.
        p = Split(My.Settings.WindowPosition, ",")
        Me.Left = CInt(p(0))
        Me.Top = CInt(p(1))
        Me.Width = CInt(p(2))
        Me.Height = CInt(p(3))
        CF.LogWrite(New CF.LogParam(MsgType.ANY, " Window位置を読み込みました:" & My.Settings.WindowPosition))
    End Sub

    ''' <summary>
    ''' Returns False instead of throwing when the PDF control fails to turn the page, so the page
    ''' loops in DispPDF end quietly.
    ''' </summary>
    Private Function PDFNextPage() As Boolean
        Try
            With AxAcroPDF
                .gotoNextPage()
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub DispPDF()
        Try
            ' The timer is stopped for the whole display, which can last many RefreshSecond
            ' periods, and Finally restarts it even after an error.
            ChangeTimer.Stop()

            FileName.Text = "Loading..." & _CurrentPdfFile
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " Loading"))
            With Me.AxAcroPDF
                ' The control always loads the temp.pdf copy made by BackgroundPreparePdf_DoWork,
                ' not _CurrentPdfFile itself, which appears only in the label and log.
                .LoadFile(CF.GetAppPath & "temp.pdf")
                CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " Loaded"))
                .setLayoutMode("singlepage")
                .setView("Fit")
            End With

            FileName.Text = _CurrentPdfFile
            Me.AxAcroPDF.Visible = True
            Me.PictureFrame.Visible = False
            Me.ExifInfo.Visible = False
            Me.AxWindowsMediaPlayer1.Visible = False

            ' A PDFDispPages of 0 means every page in order; any other value is the number of
            ' pages to show, starting at a random page.
            If My.Settings.PDFDispPages = 0 Then
                'ページをめくって表示
                With Me.AxAcroPDF
                    .setCurrentPage(1)
                End With
                Dim i As Integer
                i = 1
                ' Each page stays up for one RefreshSecond wait before the next is shown. With
                ' _PDFPages = 3: page 1 waits, i = 1 so turn to page 2, i = 2, wait, turn to page
                ' 3, i = 3, wait, then i >= 3 ends the loop after three waits.
                Do
                    CF.Wait(My.Settings.RefreshSecond * 1000)
                    If i >= _PDFPages Then Exit Do
                    If Not PDFNextPage() Then Exit Do
                    i += 1
                Loop

            Else
                'ページをランダム選択
                Dim pageNo As Integer = 1
                Dim page As Integer
                ' Random.Next(n) returns 0 to n - 1, so pageNo falls in 1.._PDFPages; a one-page
                ' file keeps page 1.
                If _PDFPages > 1 Then pageNo = _cRandom.Next(_PDFPages) + 1

                CF.Wait(1000)
                CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " page:" & pageNo & " loading"))
                With Me.AxAcroPDF
                    .setCurrentPage(pageNo)
                End With
                CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " page:" & pageNo & " loaded"))

                page = pageNo
                Dim i As Integer
                i = 1
                ' Shows up to PDFDispPages pages but stops at the last page. With 10 pages,
                ' PDFDispPages 3 and start page 9, page 9 waits, the page turns to 10, and after
                ' the next wait the loop ends because page has reached 10, after two pages instead
                ' of three.
                Do
                    CF.Wait(My.Settings.RefreshSecond * 1000)
                    If i >= My.Settings.PDFDispPages Then Exit Do
                    If Not PDFNextPage() Then Exit Do
                    If page >= _PDFPages Then Exit Do
                    i += 1
                    page += 1
                Loop
            End If


        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, "DispPDF Error:" & ex.Message))
            DispMsg("DispPDF Error:" & ex.Message)
        Finally
            ChangeTimer.Start()
        End Try
    End Sub

    ''' <summary>
    ''' The window position is saved on every close, so the next windowed start restores the last
    ''' size and place.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveWindowPos()
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CF.LogWrite(New CF.LogParam(MsgType.ANY, "開始します"))
        _cRandom = New Random()
        _IsChanging = False
        _IsAppSleeping = False

        ' A setting of 1 starts in full screen; any other value starts windowed, using the saved
        ' position.
        If My.Settings.StartupFullScreen = 1 Then
            'フルスクリーン
            FullScreen(True)
        Else
            FullScreen(False)
        End If

        ' The schedule runs only when both an off time and an on time are set; the off time is
        ' computed first, because the app starts awake.
        If My.Settings.AutoOffTime <> String.Empty And My.Settings.AutoOnTime <> String.Empty Then

            ' getNextTime returns a "yyyy/MM/dd HH:mm:ss" string, which is converted into the
            ' DateTime field here.
            _NextOffTime = getNextTime(My.Settings.AutoOffTime)
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _NextOffTime & "にOFFになります"))
            DispMsg(_NextOffTime & "にOFFになります")
            Me.AutoOnOffTimer.Enabled = True
        End If

        ' The folder scan runs on a background worker so the window shows at once; until it
        ' finishes, ChangeTimer_Tick finds no files and leaves.
        Me.BackgroundLoadFile.RunWorkerAsync()
        ' A random wait of up to five seconds before the slideshow starts.
        CF.Wait(_cRandom.Next(5000))
        Me.ChangeTimer.Interval = 300
        Me.ChangeTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds the file list from the comma-separated folder list in the Path setting. A folder
    ''' that throws while being scanned is logged and skipped, and the remaining folders are still
    ''' scanned. It is called from the background loader at startup and from AutoOnOffTimer_Tick on
    ''' wake-up, and it also creates a new Random.
    ''' </summary>
    Private Sub ReloadFile()

        _cRandom = New Random()
        Dim dirs() As String
        Dim d As String
        Dim s As String
        CF.LogWrite(New CF.LogParam(MsgType.ANY, "File Reload"))
        _Files = New ArrayList
        s = My.Settings.Path
        dirs = (s.Split(","))
        For Each d In dirs
            Try
                LoadFiles(d, "*.*", _Files)
            Catch Ex As Exception
                CF.LogWrite(New CF.LogParam(MsgType.ANY, "file Loading Error:" & Ex.Message))
            End Try
        Next
        CF.LogWrite(New CF.LogParam(MsgType.ANY, "files Count:" & _Files.Count))
    End Sub
    ''' <summary>
    ''' Walks folder and all of its subfolders depth first and appends each matching file to files.
    ''' Pictures are always taken, while movies and PDFs are taken only when their settings are 1.
    ''' An exception from any subfolder stops the walk and is passed to ReloadFile, so files found
    ''' before it stay in the list.
    ''' </summary>
    Private Sub LoadFiles(ByVal folder As String, ByVal searchPattern As String, ByRef files As ArrayList)

        Dim f As String
        Dim f1 As String
        Dim folders() As String
        'フォルダ内のすべてのファイル名を配列で取得する
        For Each f In System.IO.Directory.GetFiles(folder, searchPattern)
            '(必要であれば)ファイル名から処理を行う
            If IsPictureFile(f) Then files.Add(f)
            If My.Settings.PlayMovie = 1 And IsMovieFile(f) Then files.Add(f)
            If My.Settings.DispPDF = 1 And IsPDFFile(f) Then files.Add(f)
        Next
        'フォルダ内のすべてのフォルダ名を配列で取得する
        folders = System.IO.Directory.GetDirectories(folder)

        '(再帰処理)
        For Each f1 In folders
            '自身を呼び出して下層フォルダ内のファイル名を取得する
            LoadFiles(f1, searchPattern, files)
        Next

    End Sub

    ''' <summary>
    ''' Shows a picture and its EXIF text, then holds it for RefreshSecond seconds. The hold and the
    ''' timer restart are in Finally, so a file that fails to load still uses up one display period,
    ''' with the error shown in the label.
    ''' </summary>
    Private Sub DispPicture(ByVal f As String)
        Try
            '画面表示用のブロック
            ChangeTimer.Stop()
            FileName.Text = f

            With PictureFrame
                ' The old image is disposed before the new one is loaded, so each shown file does
                ' not keep its memory and file handle alive.
                If .Image IsNot Nothing Then
                    .Image.Dispose()
                    .Image = Nothing
                End If
                .Image = Image.FromFile(f)
                .Visible = True
            End With
            ' The label is set again once the image is loaded, to add its pixel size, e.g.
            ' "a.jpg(4000 x 3000)".
            FileName.Text = f & "(" & PictureFrame.Image.Width & " x " & PictureFrame.Image.Height & ")"

            ' The file is read a second time as bytes for the EXIF reader, separate from the Image
            ' loaded above.
            DispExif(f, IO.File.ReadAllBytes(f))

            ExifInfo.Visible = True

        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, "DispPicture Error:" & ex.Message))
            DispMsg("DispPicture Error:" & ex.Message)
        Finally
            AxWindowsMediaPlayer1.Visible = False
            AxAcroPDF.Visible = False
            WaitRefresh()
            ChangeTimer.Start()
        End Try


    End Sub

    ''' <summary>
    ''' Builds the multi-line overlay text from the EXIF tags of the picture. When ExifLoad returns
    ''' False or throws, the text stays empty, so the overlay is cleared and no old data is left.
    ''' Invalidate makes ExifInfo_Paint draw the new text.
    ''' </summary>
    Private Sub DispExif(ByVal f As String, ByVal imagebytes() As Byte)

        Dim exif As New clsExifReader
        ExifInfo.Text = ""
        Dim s As String = String.Empty

        Try

            If exif.ExifLoad(f, imagebytes) Then

                s &= exif(clsExifReader.ExifTagEnum.DateTimeOriginal) & vbCrLf
                s &= "EXIF Ver：" & exif(clsExifReader.ExifTagEnum.ExifVersion) & vbCrLf
                s &= "メーカー：" & exif(clsExifReader.ExifTagEnum.Make) & vbCrLf
                s &= "モデル：" & exif(clsExifReader.ExifTagEnum.Model) & vbCrLf
                ' Focal length, its 35 mm value and the F-number go through DivideTag, while the
                ' other tags are shown as the reader returns them.
                s &= "焦点距離：" & exif.DivideTag(exif(clsExifReader.ExifTagEnum.FocalLength)) & vbCrLf
                s &= "35mm換算：" & exif.DivideTag(exif(clsExifReader.ExifTagEnum.FocalLengthIn35mmFilm)) & vbCrLf
                s &= "F値：" & exif.DivideTag(exif(clsExifReader.ExifTagEnum.FNumber)) & vbCrLf
                s &= "ISO：" & exif(clsExifReader.ExifTagEnum.ISOSpeedRatings) & vbCrLf
                s &= "露出時間：" & exif(clsExifReader.ExifTagEnum.ExposureTime) & vbCrLf
                s &= "露光補正：" & exif(clsExifReader.ExifTagEnum.ExposureBiasValue) & vbCrLf
                s &= "Flash：" & exif.FlashMode(exif(clsExifReader.ExifTagEnum.Flash)) & vbCrLf

            End If

        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, "EXIF Read Error:" & ex.Message))
            DispMsg("EXIF Read Error:" & ex.Message)
        End Try
        _ExifText = s
        ExifInfo.Invalidate()
    End Sub

    ''' <summary>
    ''' Blocks for RefreshSecond seconds through CF.Wait; the display time of each picture comes
    ''' from this setting.
    ''' </summary>
    Private Sub WaitRefresh()

        CF.Wait(My.Settings.RefreshSecond * 1000)


    End Sub

    ''' <summary>
    ''' Plays _CurrentMovieFile, or the temp.vob copied from it, and returns only after the play
    ''' period ends. It waits up to 15 seconds for the player to report a duration, then plays
    ''' either to the end or a random part MoviePlayTime seconds long. Finally always restarts
    ''' ChangeTimer, stops the player and clears its URL, including after the early Return.
    ''' </summary>
    Private Sub PlayMovie(ByVal f As String)

        Try
            ChangeTimer.Stop()

            FileName.Text = f & "   " & _CurrentVobFile
            Dim ext As String = CF.GetExt(f)
            ' For an ISO, DVDVobRead has copied one VOB to temp.vob and set _CurrentVobFile; with
            ' no VOB set, the image file itself is handed to the player.
            If ext = "iso" Then
                'ISOの場合
                If _CurrentVobFile = "" Then
                    AxWindowsMediaPlayer1.URL = _CurrentMovieFile
                Else
                    AxWindowsMediaPlayer1.URL = CF.GetAppPath() & "temp.vob"
                End If

            Else
                'ISO以外の場合
                AxWindowsMediaPlayer1.URL = _CurrentMovieFile
            End If


            AxAcroPDF.Visible = False
            PictureFrame.Visible = False
            ExifInfo.Visible = False
            AxWindowsMediaPlayer1.Visible = True

            AxWindowsMediaPlayer1.stretchToFit = True
            AxWindowsMediaPlayer1.Ctlcontrols.play()
            Console.WriteLine("play:" & f)
            Dim limitTime As DateTime
            limitTime = DateAdd(DateInterval.Second, 15, Now)

            ' Polls every 200 ms until the player knows the length. If 15 seconds pass without
            ' one, cnt below is 0 and the timing code treats the length as unknown.
            Do
                CF.Wait(200)
                If Me.AxWindowsMediaPlayer1.currentMedia.duration <> 0 Then
                    Exit Do
                Else
                    If Now > limitTime Then
                        CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  タイムアウト:" & limitTime))
                        Exit Do
                    End If
                End If

            Loop

            ' The duration in seconds is converted to Integer, so a 90.6-second clip gives cnt =
            ' 91.
            Dim cnt As Integer = AxWindowsMediaPlayer1.currentMedia.duration
            CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  時間:" & cnt))
            Console.WriteLine("MovieTime:" & cnt)
            ' A MoviePlayTime of 0 means play the whole movie; when cnt is 0 in this mode nothing
            ' waits, so the Finally block stops playback at once.
            If My.Settings.MoviePlayTime = 0 Then

                If cnt <> 0 Then

                    ' 再生長さ+５秒待つ
                    Dim offset As Integer = 5

                    Dim limitPlayTime As DateTime
                    ' The allowed time is the length plus 5 seconds; a 120-second movie gets up to
                    ' 125 seconds, and the loop ends sooner if the player reports Stopped.
                    limitPlayTime = DateAdd(DateInterval.Second, cnt + offset, Now)

                    Do
                        CF.Wait(200)
                        If Now > limitPlayTime Then
                            CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  再生終了"))
                            Exit Do
                        End If
                        If AxWindowsMediaPlayer1.playState = WMPLib.WMPPlayState.wmppsStopped Then
                            ' 再生が停止していた場合
                            Exit Do
                        End If
                    Loop

                End If

            Else

                If cnt = 0 Then
                    ' 先頭から再生する場合
                    AxWindowsMediaPlayer1.Ctlcontrols.play()
                    CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  先頭から再生開始"))
                Else
                    ' 途中から再生する場合
                    With Me.AxWindowsMediaPlayer1
                        Dim startPosition As Integer = 0
                        ' A movie no longer than MoviePlayTime plays from its start; otherwise the
                        ' start is a random whole second from 0 to cnt - 1. With MoviePlayTime 30
                        ' and a 600-second movie, the start falls between 0 and 599.
                        If My.Settings.MoviePlayTime >= cnt Then
                            startPosition = 0
                        Else
                            startPosition = _cRandom.Next(cnt)
                            .Ctlcontrols.currentPosition = startPosition
                        End If
                        CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  再生位置:" & startPosition))
                    End With
                End If

                Dim svpos As Double = AxWindowsMediaPlayer1.Ctlcontrols.currentPosition
                Dim c As Integer = 0
                Dim limitPlayTime As DateTime
                ' The part runs for MoviePlayTime seconds from now, even if the random start
                ' leaves less movie than that; the Stopped check below ends it at the movie's end.
                limitPlayTime = DateAdd(DateInterval.Second, My.Settings.MoviePlayTime, Now)
                Do
                    CF.Wait(200)
                    If Now > limitPlayTime Then
                        CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  再生指定時間に到達。部分再生終了"))
                        Exit Do
                    End If

                    c += 1
                    ' About every 50 polls of 200 ms (roughly ten seconds plus Wait overhead), the
                    ' position is compared with the last sample; if it has not moved forward,
                    ' playback is treated as stuck and ended.
                    If c > 50 Then
                        ' 上記の待ち時間中に再生が進んでいるかも念のため確認
                        Console.WriteLine("check svpos:" & svpos & " currentPosition:" & AxWindowsMediaPlayer1.Ctlcontrols.currentPosition)
                        If svpos >= AxWindowsMediaPlayer1.Ctlcontrols.currentPosition Then
                            CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  再生が進まないので停止"))
                            Exit Do
                        End If
                        c = 0
                        svpos = AxWindowsMediaPlayer1.Ctlcontrols.currentPosition
                    End If
                    Console.WriteLine("Me.AxWindowsMediaPlayer1.playState:" & Me.AxWindowsMediaPlayer1.playState)
                    If AxWindowsMediaPlayer1.playState = WMPLib.WMPPlayState.wmppsStopped Then
                        ' 再生が停止していた場合
                        CF.LogWrite(New CF.LogParam(MsgType.ANY, f & "  部分再生終了"))
                        Exit Do
                    End If
                Loop

            End If

            Return

        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, "PlayMovie Error:" & ex.Message))
            DispMsg("PlayMovie Error:" & ex.Message)

        Finally
            ChangeTimer.Start()
            If AxWindowsMediaPlayer1.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                AxWindowsMediaPlayer1.Ctlcontrols.stop()
            End If
            AxWindowsMediaPlayer1.URL = ""
        End Try

    End Sub

    ''' <summary>
    ''' Switches between a borderless, topmost window covering the whole screen (taskbar included)
    ''' and a normal sizable window. Afterwards it stretches the picture, movie and PDF controls to
    ''' the new client area. TopMost is set only in full-screen mode, and the click handlers use it
    ''' to know the current mode.
    ''' </summary>
    Private Sub FullScreen(ByVal b As Boolean)
        Try
            If b = True Then
                Me.TopMost = True
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                Me.WindowState = FormWindowState.Maximized
                Dim r1 As Rectangle = My.Computer.Screen.Bounds
                Dim r2 As Rectangle = My.Computer.Screen.WorkingArea
                ' DesktopBounds is measured from the working area, so moving the origin back by
                ' the working area's offset makes the form cover the full screen bounds, not only
                ' the area beside the taskbar.
                Dim rect As Rectangle = New Rectangle(r1.X - r2.X, r1.Y - r2.Y, r1.Width, r1.Height)
                Me.DesktopBounds = rect
            Else
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                ' When the app is set to start full screen, leaving full screen goes to a
                ' maximized window; otherwise the saved position is restored, or the window is
                ' maximized if that fails.
                If My.Settings.StartupFullScreen = 1 Then
                    Me.WindowState = FormWindowState.Maximized
                Else
                    Try
                        RestoreWindowPos()
                    Catch ex As Exception
                        Me.WindowState = FormWindowState.Maximized
                    End Try
                End If
                Me.TopMost = False
            End If
            Dim r As Size = Me.ClientSize
            With PictureFrame
                .Left = 0
                .Top = 0
                .Width = r.Width
                .Height = r.Height
            End With

            With AxWindowsMediaPlayer1
                .Left = 0
                .Top = 0
                .Width = r.Width
                .Height = r.Height
            End With
            With AxAcroPDF
                .Left = 0
                .Top = 0
                .Width = r.Width
                .Height = r.Height
            End With

            With FileName
                .Left = 0
                .Top = 0
            End With

            With ExifInfo
                ' Parenting the EXIF panel to PictureFrame places it over the picture, under the
                ' file-name label at the top left.
                .Parent = PictureFrame
                .Left = 0
                .Top = FileName.Height
            End With

        Catch ex As Exception
            Me.DispMsg("Fullscreen " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs every 300 ms and shows at most one item per tick. A movie or PDF flagged as ready takes
    ''' priority; otherwise a random file is picked. Pictures are shown at once, while movies and
    ''' PDFs only start their background preparation, and a later tick shows them when the ready
    ''' flag is up. Because Exit Sub inside Try still runs Finally, _IsChanging is always cleared.
    ''' </summary>
    Private Sub ChangeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeTimer.Tick

        ' 更新中ならスキップ
        If _IsChanging = True OrElse _IsAppSleeping = True Then Exit Sub

        Try
            _IsChanging = True

            If IsNothing(_Files) OrElse _Files.Count = 0 Then Exit Sub

            If _IsMovieReady Then
                PlayMovie(_CurrentMovieFile)
                _IsMovieReady = False
            ElseIf _IsPdfReady Then
                'PDF処理を呼ぶ
                DispPDF()
                _IsPdfReady = False
            Else
                ' Each file has the same chance; with 200 files n is 0 to 199. A picked movie or
                ' PDF whose worker is still busy is skipped, and the tick shows nothing.
                Dim n As Integer = _cRandom.Next(_Files.Count)

                Select Case True
                    Case IsPictureFile(_Files.Item(n))
                        DispPicture(_Files.Item(n))
                    Case IsMovieFile(_Files.Item(n))
                        PrepareMovie(_Files.Item(n))
                    Case IsPDFFile(_Files.Item(n))
                        PreparePdf(_Files.Item(n))
                End Select
            End If

        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, "エラー:" & ex.Message))
        Finally
            _IsChanging = False
        End Try


    End Sub
    Private Function IsPictureFile(ByVal f As String) As Boolean

        ' The extension is lowercased and made half-width before matching, so ".JPG" and
        ' full-width forms count too; a name without an extension gives "" and matches nothing.
        Select Case StrConv(System.IO.Path.GetExtension(f), VbStrConv.Lowercase Or VbStrConv.Narrow)
            Case ".jpg", ".gif", ".png", ".jpeg", ".bmp", ".tiff", ".tif", ".ico", ".emf"
                Return True
            Case Else
                Return False
        End Select

    End Function


    Private Function IsPDFFile(ByVal f As String) As Boolean

        Select Case StrConv(System.IO.Path.GetExtension(f), VbStrConv.Lowercase Or VbStrConv.Narrow)
            Case ".pdf"
                Return True
            Case Else
                Return False
        End Select

    End Function


    Private Function IsMovieFile(ByVal f As String) As Boolean

        Select Case StrConv(System.IO.Path.GetExtension(f), VbStrConv.Lowercase Or VbStrConv.Narrow)
            Case ".mpg", ".mpeg", ".mp4", ".mov", ".avi", ".vob", ".mts", ".m2ts", ".iso", ".flv", ".wmv", ".m4v", ".divx", ".amv", ".mkv", ".mk3d", ".webm", ".mp4v", ".mpv4", ".hdmov", ".ogm", ".ogv", ".mp2v", ".mpv2", ".m1v", ".m2v", ".m2p", ".mpe", ".evo", ".ts", ".m2t", ".tp", ".tps", ".trp", ".rec", ".3gp", ".3gpp", ".3g2", ".3gp2", ".asf", ".dv", ".mxf", ".ifo", ".bdmv", ".mpls", ".rm", ".rmvb"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' All status and error text shares the file-name label, so a message stays only until the next
    ''' item is shown.
    ''' </summary>
    Private Sub DispMsg(ByVal m As String)
        FileName.Text = m
    End Sub

    ''' <summary>
    ''' A click on the picture toggles full screen: TopMost is true only in full-screen mode, so
    ''' this turns it off when it is on and on when it is off.
    ''' </summary>
    Private Sub PictureFrame_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureFrame.Click
        FullScreen(Not TopMost)
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AutoOnOffTimer.Interval = 5000
        AutoOnOffTimer.Enabled = True
        MonitorOff()

    End Sub

    ''' <summary>
    ''' Moves between two states. While awake, passing _NextOffTime stops the slideshow timer,
    ''' computes the next on time, starts the screen saver and marks the app as sleeping. While
    ''' sleeping, passing _NextOnTime computes the next off time, restarts the slideshow, wakes the
    ''' screen and reloads the file list. Each time is computed only at a state change, so the
    ''' schedule repeats each day.
    ''' </summary>
    Private Sub AutoOnOffTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoOnOffTimer.Tick

        If _IsAppSleeping Then
            ' "mmss" as a number is minute * 100 + second, so modulo 200 is below 15 only in the
            ' first 15 seconds of even minutes; at 04:07 the value 407 gives 7 and the status is
            ' logged.
            If (Int(Format(Now, "mmss")) Mod 200) < 15 Then
                CF.LogWrite(New CF.LogParam(MsgType.ANY, "OFF中です"))
            End If
            If Format(Now, "yyyy/MM/dd HH:mm:ss") > _NextOnTime Then
                ' 復帰時刻になった場合

                _NextOffTime = getNextTime(My.Settings.AutoOffTime)
                CF.LogWrite(New CF.LogParam(MsgType.ANY, _NextOffTime & "にOFFになります"))
                ChangeTimer.Enabled = True
                _IsAppSleeping = False

                ScreenSaverOff()

                ReloadFile()

            End If
        Else
            ' 稼働中

            If Format(Now, "yyyy/MM/dd HH:mm:ss") > _NextOffTime Then
                ChangeTimer.Enabled = False

                _NextOnTime = getNextTime(My.Settings.AutoOnTime)

                CF.LogWrite(New CF.LogParam(MsgType.ANY, _NextOnTime & "にONになります"))

                ScreenSaverOn()

                _IsAppSleeping = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Turns an "HH:mm" setting into the next time it occurs, as a "yyyy/MM/dd HH:mm:ss" string; an
    ''' empty setting gives an empty string.
    ''' </summary>
    Private Function getNextTime(ByVal hhmm As String) As String
        Dim r As String = String.Empty
        If hhmm = String.Empty Then Return r
        ' The two fixed-width strings compare in time order as text. At 22:30 with hhmm "07:00",
        ' today's 07:00:00 is already past, so the result is 07:00:00 tomorrow; at 06:00 it is
        ' 07:00:00 today.
        If Format(Now, "yyyy/MM/dd HH:mm:ss") > Format(Now, "yyyy/MM/dd ") & hhmm & ":00" Then
            ' 十分に時間が経過している場合は明日にする
            r = Format(DateAdd(DateInterval.Day, 1, Now), "yyyy/MM/dd ") & hhmm & ":00"
        Else
            r = Format(Now, "yyyy/MM/dd ") & hhmm & ":00"
        End If
        Return r
    End Function

    ''' <summary>
    ''' Clicking the movie toggles full screen in the same way as a click on the picture.
    ''' </summary>
    Private Sub AxWindowsMediaPlayer1_ClickEvent(ByVal sender As System.Object, ByVal e As AxWMPLib._WMPOCXEvents_ClickEvent) Handles AxWindowsMediaPlayer1.ClickEvent
        FullScreen(Not TopMost)
    End Sub

    Private Sub BackgroundLoadFile_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundLoadFile.DoWork
        ReloadFile()
    End Sub

    ''' <summary>
    ''' Draws the EXIF text in black at one pixel up, down, left and right of the point (5, 10),
    ''' then in orange on top, giving an outline that stays readable on light and dark pictures.
    ''' </summary>
    Private Sub ExifInfo_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ExifInfo.Paint
        Dim txt As String = _ExifText
        Using fnt As New Font("メイリオ", 9, FontStyle.Regular)
            e.Graphics.DrawString(txt, fnt, Brushes.Black, 5, 11)
            e.Graphics.DrawString(txt, fnt, Brushes.Black, 5, 9)
            e.Graphics.DrawString(txt, fnt, Brushes.Black, 6, 10)
            e.Graphics.DrawString(txt, fnt, Brushes.Black, 4, 10)
            e.Graphics.DrawString(txt, fnt, Brushes.Orange, 5, 10)
        End Using
    End Sub

    ''' <summary>
    ''' Prepares _CurrentMovieFile for PlayMovie on a worker thread. A plain movie is marked ready
    ''' at once, while an ISO first has one of its VOB files copied out by DVDVobRead.
    ''' _IsPreparingMovie is cleared in Finally so the next movie can be prepared even after an
    ''' error.
    ''' </summary>
    Private Sub BackgroundPrepareMovie_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundPrepareMovie.DoWork
        If _IsPreparingMovie Then
            Console.WriteLine("movie 準備中!")
            Exit Sub
        End If
        _IsPreparingMovie = True
        Try
            Dim ext As String
            Console.WriteLine("movie prepare start!")
            ext = CF.GetExt(_CurrentMovieFile)
            If ext = "iso" Then
                DVDVobRead()
            Else
                _IsMovieReady = True
            End If
        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentMovieFile & " 動画再生前処理エラー:" & ex.Message))
        Finally
            _IsPreparingMovie = False
            Console.WriteLine("movie prepare end!")
        End Try
    End Sub

    Private Sub StartHttpServer()
        _CurrentVobFile = ""

        Dim fs As New System.IO.FileStream(_CurrentMovieFile, IO.FileMode.Open, IO.FileAccess.Read)
        Dim cd As New DiscUtils.Iso9660.CDReader(fs, True)
        Dim vobFiles() As String = cd.GetFiles("", "*.vob*", IO.SearchOption.AllDirectories)
        Console.WriteLine("vobFiles:" & vobFiles.Count)
        If vobFiles.Length >= 1 Then

            Dim n As Integer = _cRandom.Next(vobFiles.Length)
            _CurrentVobFile = vobFiles(n)
            Console.WriteLine("vobFilename:" & _CurrentVobFile)

            CF.HTTPStreamer(cd.OpenFile(_CurrentVobFile, IO.FileMode.Open, IO.FileAccess.Read), _CurrentVobFile)
        Else
            CF.HTTPStreamer(fs, _CurrentMovieFile)
        End If

    End Sub

    ''' <summary>
    ''' Opens the ISO image, lists every file matching "*.vob*" in all its folders, picks one at
    ''' random and copies it to temp.vob in the application folder. It sets _IsMovieReady only after
    ''' the copy finishes, so an image without VOB files, or one that fails to read, is never
    ''' played. The ready flag and VOB name are cleared first, so a failure leaves nothing from the
    ''' previous movie.
    ''' </summary>
    Private Sub DVDVobRead()
        _IsMovieReady = False
        _CurrentVobFile = ""
        Try
            Using fs As New System.IO.FileStream(_CurrentMovieFile, IO.FileMode.Open, IO.FileAccess.Read)
                Using cd As New DiscUtils.Iso9660.CDReader(fs, True)
                    Dim vobFiles() As String = cd.GetFiles("", "*.vob*", IO.SearchOption.AllDirectories)
                    Console.WriteLine("vobFiles:" & vobFiles.Count)
                    If vobFiles.Length >= 1 Then

                        Dim alen As Integer
                        ' This runs on a worker while the UI thread uses _cRandom, and Random is not
                        ' thread-safe, so the worker takes its own.
                        Dim n As Integer = New Random().Next(vobFiles.Length)
                        _CurrentVobFile = vobFiles(n)
                        Console.WriteLine("vobFilename:" & _CurrentVobFile)
                        CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentMovieFile & " " & _CurrentVobFile & " Copy Start"))

                        ' The old temp.vob is deleted first, since OpenWrite does not shorten an
                        ' existing file and a longer old copy would leave its tail behind.
                        CF.FileDelete(CF.GetAppPath & "temp.vob")
                        ' tempファイルの作成
                        Using in_stream As IO.Stream = cd.OpenFile(_CurrentVobFile, IO.FileMode.Open, IO.FileAccess.Read)
                            Using out_stream As IO.Stream = System.IO.File.OpenWrite(CF.GetAppPath & "temp.vob")
                                ' The upper bound is inclusive, so the buffer holds &H2000000
                                ' bytes (32 MiB) and each Read copies up to that much; Read
                                ' returns 0 only at the end of the VOB, which ends the loop.
                                Dim bytes(&H1FFFFFF) As Byte

                                While True
                                    alen = in_stream.Read(bytes, 0, bytes.Length)
                                    If alen = 0 Then
                                        Exit While
                                    End If
                                    out_stream.Write(bytes, 0, alen)
                                End While
                            End Using
                        End Using
                        Console.WriteLine("copy end")
                        CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentMovieFile & " " & _CurrentVobFile & " Copy End"))
                        _IsMovieReady = True
                    End If
                End Using
            End Using
        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentMovieFile & " DVD ISO解析エラー:" & ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Starts background preparation of movie f, or does nothing when the previous movie is still
    ''' being prepared. The file name is stored before the worker starts because the worker reads it
    ''' from the field.
    ''' </summary>
    Private Sub PrepareMovie(ByVal f As String)
        If Me.BackgroundPrepareMovie.IsBusy Then
            Console.WriteLine("BackgroundPrepareMovie Busy!")
            Exit Sub
        End If
        _CurrentMovieFile = f
        _CurrentVobFile = ""
        Me.BackgroundPrepareMovie.Dispose()
        Me.BackgroundPrepareMovie.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Starts background preparation of PDF f, or does nothing when a PDF is still being prepared.
    ''' _CurrentPdfFile must be set before the worker starts, since the worker copies from it.
    ''' </summary>
    Private Sub PreparePdf(ByVal f As String)
        If Me.BackgroundPreparePdf.IsBusy Then
            Console.WriteLine("BackgroundPreparePdf Busy!")
            Exit Sub
        End If
        _CurrentPdfFile = f
        Me.BackgroundPreparePdf.Dispose()
        Me.BackgroundPreparePdf.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Copies _CurrentPdfFile to temp.pdf, which DispPDF loads, and counts its pages. A count of 0
    ''' is logged as a format error and leaves _IsPdfReady unset, so the file is never shown. The
    ''' Exit Sub inside Try still runs Finally, which clears _IsPreparingPdf.
    ''' </summary>
    Private Sub BackgroundPreparePdf_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundPreparePdf.DoWork
        If _IsPreparingPdf Then
            Console.WriteLine("pdf 準備中!")
            Exit Sub
        End If
        _IsPreparingPdf = True
        ' The page count is reset before the copy so that a failed copy cannot leave the previous
        ' PDF's count in place.
        _PDFPages = 0
        Try
            Dim fp As String = CF.GetAppPath & "temp.pdf"
            Console.WriteLine("Pdf prepare start!")
            CF.FileDelete(fp)
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " copy start"))
            CF.FileCopy(_CurrentPdfFile, fp)
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " copy end"))
            _PDFPages = CF.GetPDFPages(fp)
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " ページ数:" & _PDFPages))
            If _PDFPages = 0 Then
                CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " PDF Format Error!"))
                Exit Sub
            End If
            _IsPdfReady = True

            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " Ready!"))

        Catch ex As Exception
            CF.LogWrite(New CF.LogParam(MsgType.ANY, _CurrentPdfFile & " PDF表示準備処理エラー:" & ex.Message))
        Finally
            _IsPreparingPdf = False
            Console.WriteLine("Pdf prepare end!")
        End Try

    End Sub

End Class
