''' <summary>
''' The screen, the sleep timer and the log are driven the way events would drive them, by calling
''' the form's private handlers with made-up arguments, because closing a form would end the
''' program. Settings written here persist into later tests, so a test that moves StartupFullScreen
''' or LogSaveDays away from its usual value sets it back.
''' </summary>
Public Class ScreenAndLogTests

    <Fact>
    Public Sub ClickTogglesFullScreen()
        Settings("StartupFullScreen") = 0
        Dim f As PhotoFrame.MainForm = ShowForm(NewFolder())
        Assert.False(f.TopMost)

        ' OnClick is protected on Control, which the non-public lookup still finds, and it runs
        ' the click handler just as a real click would.
        CallPrivate(f.PictureFrame, "OnClick", EventArgs.Empty)
        Assert.True(f.TopMost)
        Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
        Assert.Equal(Screen.PrimaryScreen.Bounds.Size, f.Size)

        ' The stub player raises ClickEvent from OnMouseClick, so a click on the player switches
        ' full screen off again.
        CallPrivate(f.AxWindowsMediaPlayer1, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.False(f.TopMost)
        Assert.Equal(FormBorderStyle.Sizable, f.FormBorderStyle)
    End Sub

    <Fact>
    Public Sub WindowPositionIsKeptAcrossStarts()
        Dim dir As String = NewFolder()
        Settings("StartupFullScreen") = 0
        Dim first As PhotoFrame.MainForm = ShowForm(dir)
        first.WindowState = FormWindowState.Normal
        first.Bounds = New Rectangle(30, 40, 500, 300)
        Dim saved As Rectangle = first.Bounds

        ' Calling the closing handler saves the bounds without closing the form, which would run
        ' End. The next form then starts at the saved rectangle.
        CallPrivate(first, "MainForm_FormClosing", first, New FormClosingEventArgs(CloseReason.UserClosing, False))
        Assert.Equal(saved, ShowForm(dir).Bounds)

        Settings("StartupFullScreen") = 1
        Dim full As PhotoFrame.MainForm = ShowForm(dir)
        ' The value is read while the form is made, so it is reset at once rather than left to
        ' carry into later tests.
        Settings("StartupFullScreen") = 0
        Assert.True(full.TopMost)
        Assert.Equal(FormBorderStyle.None, full.FormBorderStyle)
    End Sub

    <Fact>
    Public Sub FrameSleepsAndWakesWithFilesReloaded()
        Dim dir As String = NewFolder()
        Dim f As PhotoFrame.MainForm = ShowForm(dir)
        Settings("AutoOffTime") = "23:59"
        Settings("AutoOnTime") = "00:00"

        ' A past off time makes the next tick put the frame to sleep. That stops ChangeTimer and
        ' sets the next wake to tomorrow's 00:00, since today's has already passed.
        SetField(f, "_NextOffTime", Now.AddMinutes(-1))
        CallPrivate(f, "AutoOnOffTimer_Tick", f, EventArgs.Empty)
        Assert.True(CBool(Field(f, "_IsAppSleeping")))
        Assert.False(f.ChangeTimer.Enabled)
        Assert.Equal(Today.AddDays(1), CDate(Field(f, "_NextOnTime")))

        ' A picture added while the frame sleeps must be found after waking, which shows that
        ' waking reloads the folder.
        SavePicture(Path.Combine(dir, "new.png"), 4, 4)
        SetField(f, "_NextOnTime", Now.AddMinutes(-1))
        CallPrivate(f, "AutoOnOffTimer_Tick", f, EventArgs.Empty)
        Assert.False(CBool(Field(f, "_IsAppSleeping")))
        Assert.True(f.ChangeTimer.Enabled)
        Assert.Equal(1, DirectCast(Field(f, "_Files"), ArrayList).Count)

        ' Waking sends its mouse and key input in the INPUT layout of this process.
        Dim mouse As Type = GetType(PhotoFrame.SendInput).GetNestedType("INPUT", Reflection.BindingFlags.NonPublic)
        Dim keys As Type = GetType(PhotoFrame.MainForm).GetNestedType("INPUT", Reflection.BindingFlags.NonPublic)
        ' The union holding mi starts after the 4-byte type field padded to pointer alignment:
        ' offset 8 on 64-bit and 4 on 32-bit. The whole structure measures 40 or 28 bytes.
        Assert.Equal(IntPtr.Size, Runtime.InteropServices.Marshal.OffsetOf(mouse, "mi").ToInt32())
        Assert.Equal(If(IntPtr.Size = 8, 40, 28), Runtime.InteropServices.Marshal.SizeOf(mouse))
        Assert.Equal(If(IntPtr.Size = 8, 40, 28), Runtime.InteropServices.Marshal.SizeOf(keys))
    End Sub

    <Fact>
    Public Sub LogLineIsEscaped()
        PhotoFrame.CF.LogWrite(New PhotoFrame.CF.LogParam(PhotoFrame.MsgType.ANY, "a" & vbTab & "b" & vbCrLf & "c"))

        ' The escaped message keeps the entry on one line, so the file's last line splits on tabs
        ' into exactly 3 fields, with the message last.
        Dim fields() As String = LogText().TrimEnd().Split({vbLf}, StringSplitOptions.None).Last().Split(vbTab)
        Assert.Equal(3, fields.Length)
        Assert.Equal("a(\tab)b(\CrLf)c", fields(2))
    End Sub

    <Fact>
    Public Sub TimeAndLogRules()
        Dim f As New PhotoFrame.MainForm()
        Assert.Equal(Format(Now, "yyyy/MM/dd ") & "23:59:00", CallPrivate(f, "getNextTime", "23:59"))
        ' 00:00 has already passed today, so the next one falls tomorrow.
        Assert.Equal(Format(Now.AddDays(1), "yyyy/MM/dd ") & "00:00:00", CallPrivate(f, "getNextTime", "00:00"))

        ' Logs of LogSaveDays days ago and older go, newer ones stay; 0 keeps all.
        Dim logOf = Function(days As Integer) PhotoFrame.CF.GetAppPath() & "LOG" & Format(Now.AddDays(-days), "yyyyMMdd") & ".txt"
        File.WriteAllText(logOf(3), "")
        File.WriteAllText(logOf(2), "")
        Settings("LogSaveDays") = 3
        PhotoFrame.CF.LogDelete()
        Assert.False(File.Exists(logOf(3)))
        Assert.True(File.Exists(logOf(2)))
        File.WriteAllText(logOf(30), "")
        Settings("LogSaveDays") = 0
        PhotoFrame.CF.LogDelete()
        Assert.True(File.Exists(logOf(30)))
        Settings("LogSaveDays") = 3
        PhotoFrame.CF.LogDelete()

        ' An empty window position maximizes (on a form not yet shown: without a window
        ' manager a shown form stays Normal).
        Settings("StartupFullScreen") = 0
        Settings("WindowPosition") = ""
        CallPrivate(f, "FullScreen", False)
        Assert.Equal(FormWindowState.Maximized, f.WindowState)
    End Sub
End Class
