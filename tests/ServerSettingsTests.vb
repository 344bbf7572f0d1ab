Imports System.IO
Imports System.IO.Compression
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ServerSettingsTests
    Private Shared Sub Raise(form As Form, handler As String)
        GetType(Form).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    <Fact>
    Public Sub DraggingFollowsTheCursorUntilMouseUp()
        ' Never shown, so Load does not start the setup timers.
        Using form As New ServerSettings With {.Location = New Point(400, 250)}
            Cursor.Position = New Point(500, 300)
            Raise(form, "OnMouseDown")
            Cursor.Position = New Point(650, 420)
            Raise(form, "OnMouseMove")
            Assert.Equal(New Point(550, 370), form.Location)
            Raise(form, "OnMouseUp")
            Cursor.Position = New Point(700, 500)
            Raise(form, "OnMouseMove")
            Assert.Equal(New Point(550, 370), form.Location)
        End Using
    End Sub

    <Fact>
    Public Sub SetupUnpacksBothArchivesDeletesThemAndShowsForm1()
        Dim temp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim server As String = Path.Combine(temp, "server")
        For Each name In {"resources", "server"}
            Directory.CreateDirectory(Path.Combine(temp, name & "-files", name))
            File.WriteAllText(Path.Combine(temp, name & "-files", name, name & ".cfg"), name)
            ZipFile.CreateFromDirectory(Path.Combine(temp, name & "-files"), Path.Combine(temp, name & "-archive.zip"))
        Next
        Dim settings = LandaTix.My.MySettings.Default
        settings("ServerPath") = server
        settings("ResourcesUrl") = New Uri(Path.Combine(temp, "resources-archive.zip")).AbsoluteUri
        settings("ServerUrl") = New Uri(Path.Combine(temp, "server-archive.zip")).AbsoluteUri
        Try
            Dim form As New ServerSettings
            For Each timer In {form.Timer1, form.Timer2, form.Timer3, form.Timer4}
                timer.Interval = 500
            Next
            form.Show()
            Dim deadline As Date = Date.Now.AddSeconds(30)
            Do Until Application.OpenForms.OfType(Of Form1).Any(Function(f) f.Visible) OrElse Date.Now > deadline
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.True(form.IsDisposed)
            Assert.Equal("resources", File.ReadAllText(Path.Combine(server, "resources", "resources.cfg")))
            Assert.Equal("server", File.ReadAllText(Path.Combine(server, "server", "server.cfg")))
            Assert.False(File.Exists(Path.Combine(server, "resources.zip")))
            Assert.False(File.Exists(Path.Combine(server, "server.zip")))
            Assert.True(Application.OpenForms.OfType(Of Form1).Single().Visible)
        Finally
            For Each form In Application.OpenForms.OfType(Of Form).ToArray()
                form.Close()
            Next
            Directory.Delete(temp, True)
        End Try
    End Sub
End Class
