Imports System.Reflection

' Form tests share one screen and one log: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives MainForm as the program does. No test closes a form: FormClosed runs End.
''' </summary>
Friend Module Helpers

    Friend ReadOnly Property Settings As PhotoFrame.My.MySettings
        Get
            Return PhotoFrame.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Settings for a quiet frame over the given folders; then the form is made and shown.
    ''' </summary>
    Friend Function ShowForm(ByVal path As String) As PhotoFrame.MainForm
        Settings("Path") = path
        Settings("AutoOffTime") = ""
        Settings("RefreshSecond") = 1
        ' An earlier test's frame would go on showing its files.
        For Each old As Form In Application.OpenForms.Cast(Of Form).ToList()
            old.Dispose()
        Next
        Dim f As New PhotoFrame.MainForm()
        f.Show()
        Pump(Function() Not f.BackgroundLoadFile.IsBusy, 10)
        Return f
    End Function

    ''' <summary>
    ''' Pumps the message loop until the condition holds or the seconds run out.
    ''' </summary>
    Friend Function Pump(ByVal done As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until done()
            If DateTime.Now > limit Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Friend Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Friend Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Friend Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    Friend Function NewFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "pf" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    Friend Function SavePicture(ByVal file As String, ByVal width As Integer, ByVal height As Integer) As String
        Using b As New Bitmap(width, height)
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Today's log file, beside the program.
    ''' </summary>
    Friend Function LogText() As String
        Dim f As String = PhotoFrame.CF.GetAppPath() & "LOG" & Format(Now, "yyyyMMdd") & ".txt"
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function
End Module
