' Shared helpers for a desktop app: daily log files in the executable's folder, list box trimming,
' file and folder utilities, a wait that keeps the UI pumping, a cursor nudge, a rough PDF page
' count, and a one-shot HTTP-style file send over loopback. Logging goes through LogWrite, which
' first calls LogDelete to prune old LOG files and then appends under a lock on the shared LogList
' buffer. GetPDFPages counts regex hits line by line through GetPDFMatchesCount and falls back to
' a second pattern when the first finds nothing. MouseMove relies on the SendInput module to
' inject input.
Imports System.Net.Sockets
Imports System.IO

Public Class CF
   ''' <summary>
   ''' Buffer of formatted lines shared by all callers. LogWrite locks it, adds one line, writes
   ''' every buffered line and then clears it, so it is normally empty between calls.
   ''' </summary>
   Private Shared LogList As New List(Of String)
#Region "LOGクラス"

   ''' <summary>
   ''' Bundles a message with its type so LogWrite can take a single argument.
   ''' </summary>
   Public Class LogParam
       Public Property type As PhotoFrame.MsgType
       Public Property msg As String

       Public Sub New(type As PhotoFrame.MsgType, msg As String)
           Me.type = type
           Me.msg = msg
       End Sub
   End Class

   ''' <summary>
   ''' Returns the folder of the running assembly with a trailing backslash so callers can append a
   ''' file name directly, e.g. C:\App becomes C:\App\.
   ''' </summary>
   Public Shared Function GetAppPath() As String
       Dim p As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
       If p.EndsWith("\") = False Then
           p &= "\"
       End If
       Return p
   End Function

   ''' <summary>
   ''' Lowercases the extension, converts full-width characters to half-width and strips the dot, so
   ''' "photo.JPG" gives "jpg".
   ''' </summary>
   Public Shared Function GetExt(p As String) As String
       Return Replace(StrConv(IO.Path.GetExtension(p), VbStrConv.Lowercase Or VbStrConv.Narrow), ".", "")
   End Function
   Public Shared Function GetFileName(p As String) As String
       Return IO.Path.GetFileName(p)
   End Function


   ''' <summary>
   ''' Old logs are pruned before each write. Any exception, including a failure to open the file,
   ''' is swallowed, so logging never throws to the caller.
   ''' </summary>
   Public Shared Sub LogWrite(param As LogParam)
       Try
           'ログ整理
           LogDelete()
           Dim fileno As Integer

           Dim newline As String
           Dim strLine As String
           Dim type As PhotoFrame.MsgType = param.type
           Dim msg As String = param.msg
           ' There is one file per day, named LOG followed by the yyyyMMdd date and .txt.
           Dim nowday As String = Format(Now, "yyyyMMdd")
           Dim p = GetAppPath()
           If My.Computer.FileSystem.DirectoryExists(p) = False Then
               Return
           End If
           SyncLock LogList
               newline = Format(Now, "yyyy/MM/dd HH:mm:ss.ff")
               newline &= vbTab & My.Application.Info.AssemblyName & vbTab

               ' Tabs and line breaks are replaced by visible markers so each entry stays on one
               ' line with tab-separated fields. CrLf is replaced before lone Cr and Lf so that a
               ' Windows line break becomes one marker, not two.
               strLine = Replace(msg, vbTab, "(\tab)")
               strLine = Replace(strLine, vbCrLf, "(\CrLf)")
               strLine = Replace(strLine, vbCr, "(\Cr)")
               strLine = Replace(strLine, vbLf, "(\Lf)")
               newline &= strLine

               LogList.Add(newline)

               ' FreeFile picks an unused VB file number. The inner Finally closes the file even
               ' if printing fails. The list is cleared only after a successful write, so on
               ' failure the lines stay buffered and are written by the next call.
               fileno = FreeFile()
               FileOpen(fileno, p & "LOG" & nowday & ".txt", OpenMode.Append)
               Try
                   For Each l In LogList
                       PrintLine(fileno, l)
                   Next
               Finally
                   FileClose(fileno)
               End Try
               LogList.Clear()
           End SyncLock
       Catch

       End Try

   End Sub

   ''' <summary>
   ''' Deletes LOG files whose names sort at or below the cutoff name; the zero-padded yyyyMMdd form
   ''' makes text order match date order. For example, with LogSaveDays = 7 the cutoff is seven days
   ''' ago, and that day's file is removed as well as older ones. A setting of 0 keeps all logs.
   ''' Errors end the sweep silently.
   ''' </summary>
   Public Shared Sub LogDelete()

       Dim deleteday As DateTime
       Dim deletestr As String
       Dim logsavedays As Long
       Try
           logsavedays = My.Settings.LogSaveDays
           If logsavedays = 0 Then
               Exit Sub
           End If
           deleteday = DateAdd("d", -1 * logsavedays, Now)
           deletestr = Format(deleteday, "yyyyMMdd")
           Dim di As New System.IO.DirectoryInfo(GetAppPath())
           If di.Exists = False Then
               Return
           End If
           Dim files = di.GetFiles()
           For Each f In files
               If Left(f.Name, 3) = "LOG" Then
                   If f.Name <= "LOG" & deletestr & ".txt" Then
                       f.Delete()
                   End If
               End If
           Next
       Catch ex As Exception
       End Try
   End Sub
#End Region

   ''' <summary>
   ''' Appends a line and, when MaxLine is non-zero, drops the oldest item once the count exceeds
   ''' it. Selecting the last item scrolls it into view.
   ''' </summary>
   Public Shared Sub ListBoxAdd(ByVal ListBox As ListBox, ByVal MsgType As PhotoFrame.MsgType, ByVal Text As String, ByVal MaxLine As Long)

       With ListBox
           .Items.Add(Text)
           If MaxLine <> 0 Then
               If .Items.Count > MaxLine Then
                   .Items.RemoveAt(0)
               End If
           End If
           .SetSelected(.Items.Count - 1, True)
           .Refresh()
       End With

   End Sub

   ''' <summary>
   ''' Accepts only ASCII digits, at least one, with no sign, decimal point or spaces, so "12"
   ''' passes and "-3" fails.
   ''' </summary>
   Public Shared Function IsNumber(ByVal CheckValue As String) As Boolean
       Return System.Text.RegularExpressions.Regex.IsMatch(CheckValue, "^[0-9]+$")
   End Function

   Public Shared Function IsFolderExist(ByVal FolderString As String) As Boolean
       Return System.IO.Directory.Exists(FolderString)
   End Function

   ''' <summary>
   ''' Sorts the files by creation time, oldest first, by sorting a parallel array of dates as keys
   ''' with the FileInfo array as items.
   ''' </summary>
   Public Shared Function GetFilesOrderByDate(ByVal Path As String) As System.IO.FileInfo()
       Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Path)
       Dim fiArr() As System.IO.FileInfo = di.GetFiles
       Dim dates(fiArr.Length - 1) As DateTime

       For i = 0 To fiArr.Length - 1
           dates(i) = fiArr(i).CreationTime
       Next

       Array.Sort(dates, fiArr)
       Return fiArr
   End Function

   ''' <summary>
   ''' Spins for msec milliseconds while pumping window messages. The UI stays responsive, but other
   ''' event handlers can run during the wait, and the CPU stays busy for the whole period.
   ''' </summary>
   Public Shared Sub Wait(ByVal msec As Long)
       Dim t As DateTime
       t = DateTime.Now.AddMilliseconds(msec)

       Do
           Application.DoEvents()
       Loop Until DateTime.Now > t
   End Sub

   ''' <summary>
   ''' Deletes only the files directly in the folder, not those in subfolders. FileDelete writes
   ''' each failure to the console and the loop continues. A missing folder does nothing.
   ''' </summary>
   Public Shared Sub DeleteFolderFiles(ByVal FolderName As String)
       Dim di = New IO.DirectoryInfo(FolderName)
       If di.Exists Then
           Dim fiArr = di.GetFiles
           For Each fi In fiArr
               FileDelete(fi.FullName)
           Next
       End If
   End Sub

   Public Shared Sub FileDelete(ByVal Filename As String)
       Try
           IO.File.Delete(Filename)
       Catch ex As Exception
           Console.WriteLine("file delete error:" & ex.Message)
       End Try
   End Sub

   ''' <summary>
   ''' File.Copy is called without overwrite, so it throws if the target already exists.
   ''' </summary>
   Public Shared Sub FileCopy(ByVal FilenameIn As String, ByVal FileNameOt As String)
       IO.File.Copy(FilenameIn, FileNameOt)
   End Sub

   ''' <summary>
   ''' Parses with the current culture's rules, so what counts as valid depends on the machine's
   ''' settings.
   ''' </summary>
   Public Shared Function isValidDate(ByVal datestr As String) As Boolean
       Dim dt As Date
       Return Date.TryParse(datestr, dt)
   End Function

   ''' <summary>
   ''' Jumps the cursor to the screen origin and then to five pixels below and right of where it
   ''' was, e.g. (100,200) ends at (105,205).
   ''' </summary>
   Public Shared Sub MouseMove()
       Dim pos As Point
       Dim x As Integer
       Dim y As Integer
       x = System.Windows.Forms.Cursor.Position.X
       y = System.Windows.Forms.Cursor.Position.Y
       pos = New Point(0, 0)
       System.Windows.Forms.Cursor.Position = pos
       pos = New Point(x + 5, y + 5)
       System.Windows.Forms.Cursor.Position = pos
       ' A zero-distance move event is injected as user input.
       SendInput.SendMouseInput(0, 0, 0, SendInput.dwFlags.MOUSEEVENTF_MOVED)
   End Sub


   ''' <summary>
   ''' Reads the file as text one line at a time and adds up the regex matches on each line, so a
   ''' match that spans a line break is not counted. Any error returns -1.
   ''' </summary>
   Private Shared Function GetPDFMatchesCount(ByVal regex As String, ByVal FileName As String) As Integer
       Try

           Dim c As Integer = 0
           Dim r As New System.Text.RegularExpressions.Regex(regex)
           Using st As New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
               Dim retl As String

               Dim sr As New IO.StreamReader(st)

               While sr.Peek() >= 0

                   retl = sr.ReadLine()
                   c = c + r.Matches(retl).Count


               End While
           End Using


           Return c
       Catch ex As Exception
           Console.WriteLine("pdf page解析エラー" & ex.Message)
           Return -1
       End Try

   End Function

   ''' <summary>
   ''' First counts page objects, where [^s] excludes /Pages tree entries, and counts a second
   ''' pattern only if that finds none. A read error gives -1 from the first call, which is returned
   ''' as is because only 0 triggers the fallback.
   ''' </summary>
   Public Shared Function GetPDFPages(ByVal FileName As String) As Integer
       Dim pages As Integer

       pages = GetPDFMatchesCount("/Type\s*/Page[^s]", FileName)

       If pages = 0 Then
           pages = GetPDFMatchesCount("/Height\s\d+/", FileName)
       End If

       Return pages
   End Function


   ''' <summary>
   ''' Serves one stream to one client: it blocks until a single connection arrives on a fixed
   ''' loopback port, sends fixed headers whose Content-Length is the stream length, then reads the
   ''' client's request up to a line end. After that it copies the stream to the socket in chunks
   ''' and closes everything. The stream must support Length and Position.
   ''' </summary>
   Public Shared Sub HTTPStreamer(ByVal obj As Object, ByVal filename As String)
       Dim strm As Stream = obj
       Dim lis As New TcpListener(System.Net.IPAddress.Loopback, 12)

       '待ち受け開始
       lis.Start()
       'クライアントからの接続を受け入れる

       Dim res As String
       Dim soc As TcpClient = lis.AcceptTcpClient()
       Console.WriteLine("クライアント({0}:{1})と接続しました。" _
                         , CType(soc.Client.RemoteEndPoint, System.Net.IPEndPoint).Address _
                         , CType(soc.Client.RemoteEndPoint, System.Net.IPEndPoint).Port)

       res = "HTTP/1.1 200 OK" & vbCrLf &
       "Date: Tue, 02 Aug 2011 22:24:05 GMT" & vbCrLf &
       "Server: Apache/2.2.25" & vbCrLf &
       "Last-Modified: Tue, 02 Aug 2011 22:21:13 GMT" & vbCrLf &
       "ETag: ""1000000009896-1743f-4a98d2a63ee22""" & vbCrLf &
       "Accept-Ranges: bytes" & vbCrLf &
       "Content-Length: " & strm.Length & vbCrLf &
       "Keep-Alive: timeout=5, max=100" & vbCrLf &
       "Connection: Keep-Alive" & vbCrLf &
       "Content-Disposition: attachment; filename=" & GetFileName(filename) & vbCrLf &
       "Content-Type: text/plain" & vbCrLf & vbCrLf

       soc.Client.Send(System.Text.Encoding.Default.GetBytes(res))
       Console.WriteLine(res)
       '1行読み込む
       Dim ns As NetworkStream = soc.GetStream()
       Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
       Dim disconnected As Boolean = False
       Dim ms As New System.IO.MemoryStream()
       Dim resBytes As Byte() = New Byte(255) {}
       Dim resSize As Integer = 0
       Dim Res1 As String
       ' Keeps reading while more bytes are already waiting or the last byte read is not a line
       ' feed (10). The loop therefore ends at the end of a request line when nothing more is
       ' pending.
       Do
           '1バイトを少なくとも1つ受信するまで、ブロックされる
           resSize = ns.Read(resBytes, 0, resBytes.Length)
           If resSize = 0 Then
               'クライアントが切断した
               disconnected = True
               Console.WriteLine("クライアントが切断しました。")
               Exit Do
           End If
           ms.Write(resBytes, 0, resSize)
           '受信データがある場合は続行
       Loop While ns.DataAvailable OrElse Not resBytes(resSize - 1) = 10

       ' GetBuffer can be larger than the data written, so only ms.Length bytes are decoded.
       Res1 = enc.GetString(ms.GetBuffer(), 0, CType(ms.Length, Integer))
       ms.Close()
       '文字列から改行を取り除く
       Res1 = Res1.TrimEnd(ControlChars.Lf)
       Console.WriteLine("受信:" & Res1)

       Console.WriteLine("Length:" & strm.Length & " sendtimeout: " & soc.SendTimeout & " receivetimeout: " & soc.ReceiveTimeout)

       ' Each read takes up to ten million bytes, so a smaller stream goes out in one write.
       Dim BufferL As Integer = 10000000
       Dim ret As Integer = 0
       Dim Buffer(BufferL - 1) As Byte

       ' Each pass sends one chunk, and the loop ends when Position reaches Length. A failed read
       ' or write is logged and the loop continues from the current position.
       Do While strm.CanRead
           Try
               Console.WriteLine(" s data Pos:" & CStr(strm.Position) & " connected:" & soc.Connected)
               If strm.Position >= strm.Length Then
                   Exit Do
               End If

               ret = strm.Read(Buffer, 0, BufferL)
               ns.Write(Buffer, 0, ret)
               Console.WriteLine(" e data Pos:" & CStr(strm.Position) & " connected:" & soc.Connected)
           Catch ex As Exception
               Console.WriteLine("error Pos:" & CStr(strm.Position) & " " & ex.Message)
           End Try
       Loop

       ns.Close()
       '閉じる
       soc.Close()
       lis.Stop()
   End Sub
End Class
