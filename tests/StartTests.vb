''' <summary>
''' Exercises the program's own start path: MyApplication's OnCreateMainForm builds the form, which
''' is then shown and must load the folder and display one of its two pictures.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartListsPathAndShowsAPicture()
        Dim dir As String = NewFolder()
        Dim a As String = SavePicture(Path.Combine(dir, "a.png"), 40, 30)
        Dim b As String = SavePicture(Path.Combine(dir, "b.png"), 50, 20)
        Settings("Path") = dir
        Settings("AutoOffTime") = ""
        Settings("RefreshSecond") = 1

        ' The form is made as the program's start makes it.
        Dim app As New PhotoFrame.My.MyApplication()
        CallPrivate(app, "OnCreateMainForm")
        Dim f As PhotoFrame.MainForm = DirectCast(app.GetType().GetProperty("MainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(app), PhotoFrame.MainForm)
        f.Show()

        ' The label ends with ")" once DispPicture has written the "(width x height)" size. Which
        ' of the two pictures comes first is not fixed.
        Assert.True(Pump(Function() f.FileName.Text.EndsWith(")"), 20))
        Assert.Contains(f.FileName.Text, {a & "(40 x 30)", b & "(50 x 20)"})
        Assert.Equal(2, DirectCast(Field(f, "_Files"), ArrayList).Count)
    End Sub
End Class
