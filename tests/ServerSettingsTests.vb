Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit creates a new instance for each test, so each test gets its own temp folder, and Dispose
''' cleans it up. Parallel runs are turned off because tests share MySettings.Default,
''' Application.OpenForms and the cursor.
''' </summary>
Public Class ServerSettingsTests
    Implements IDisposable

    ''' <summary>
    ''' A random name under the system temp folder, so each instance's files stay apart.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly server As String = Path.Combine(temp, "server")

    Private Shared Sub Raise(form As Form, handler As String)
        ' Form's protected handler is found by name and invoked on the given form, so an override
        ' in ServerSettings runs as if a left click at (0, 0) had occurred.
        GetType(Form).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    ''' <summary>
    ''' Serves a resources and a server archive on 127.0.0.1, each held back for two seconds after
    ''' its first half, and points the settings at them.
    ''' </summary>
    Private Function Serve() As HttpListener
        ' Each archive gets a folder holding a .cfg file whose text is the archive's name. The zip
        ' leaves out the "-files" folder itself, so its top entry is, for example,
        ' resources/resources.cfg.
        For Each name In {"resources", "server"}
            Directory.CreateDirectory(Path.Combine(temp, name & "-files", name))
            File.WriteAllText(Path.Combine(temp, name & "-files", name, name & ".cfg"), name)
            ZipFile.CreateFromDirectory(Path.Combine(temp, name & "-files"), Path.Combine(temp, name & "-archive.zip"))
        Next
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim prefix As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Threading.Tasks.Task.Run(
            Sub()
                Do
                    Dim context As HttpListenerContext = listener.GetContext()
                    ' The last URL segment, such as "resources-archive.zip", names the file in
                    ' temp to send.
                    Dim bytes As Byte() = File.ReadAllBytes(Path.Combine(temp, context.Request.Url.Segments.Last()))
                    ' The full length is declared first and the body is sent in two halves with a
                    ' pause between them, so a 1001-byte file goes out as 500 bytes, then 501
                    ' bytes two seconds later. A reader that acts before the download ends sees a
                    ' partial file.
                    context.Response.ContentLength64 = bytes.Length
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length \ 2)
                    Threading.Thread.Sleep(2000)
                    context.Response.OutputStream.Write(bytes, bytes.Length \ 2, bytes.Length - bytes.Length \ 2)
                    context.Response.Close()
                Loop
            End Sub)
        Dim settings = LandaTix.My.MySettings.Default
        settings("ServerPath") = server
        settings("ResourcesUrl") = prefix & "resources-archive.zip"
        settings("ServerUrl") = prefix & "server-archive.zip"
        Return listener
    End Function

    ''' <summary>Shows the form with 500 ms timers until Form1 shows or 30 seconds pass.</summary>
    Private Shared Sub RunSetup(form As ServerSettings)
        ' Shorter intervals make the timer-driven setup finish quickly.
        For Each timer In {form.Timer1, form.Timer2, form.Timer3, form.Timer4}
            timer.Interval = 500
        Next
        form.Show()
        Dim deadline As Date = Date.Now.AddSeconds(30)
        ' Pumping messages lets the form's timers tick on this thread, and the deadline stops a
        ' stalled setup from hanging the test.
        Do Until Application.OpenForms.OfType(Of Form1).Any(Function(f) f.Visible) OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The forms are copied to an array first because closing a form removes it from OpenForms
        ' during the loop.
        For Each form In Application.OpenForms.OfType(Of Form).ToArray()
            form.Close()
        Next
        If Directory.Exists(temp) Then Directory.Delete(temp, True)
    End Sub

    <Fact>
    Public Sub DraggingFollowsTheCursorUntilMouseUp()
        ' Never shown, so Load does not start the setup timers.
        Using form As New ServerSettings With {.Location = New Point(400, 250)}
            Cursor.Position = New Point(500, 300)
            Raise(form, "OnMouseDown")
            Cursor.Position = New Point(650, 420)
            Raise(form, "OnMouseMove")
            ' The cursor moved by (150, 120), so the form moves from (400, 250) to (550, 370).
            Assert.Equal(New Point(550, 370), form.Location)
            Raise(form, "OnMouseUp")
            Cursor.Position = New Point(700, 500)
            ' After mouse up, further moves must leave the form where it is.
            Raise(form, "OnMouseMove")
            Assert.Equal(New Point(550, 370), form.Location)
        End Using
    End Sub

    <Fact>
    Public Sub SetupWaitsForEachDownloadUnpacksBothArchivesDeletesThemAndShowsForm1()
        Using Serve()
            Dim form As New ServerSettings
            RunSetup(form)
            Assert.True(form.IsDisposed)
            Assert.Equal("resources", File.ReadAllText(Path.Combine(server, "resources", "resources.cfg")))
            Assert.Equal("server", File.ReadAllText(Path.Combine(server, "server", "server.cfg")))
            ' The downloaded zips saved under the server path must be gone once setup ends.
            Assert.False(File.Exists(Path.Combine(server, "resources.zip")))
            Assert.False(File.Exists(Path.Combine(server, "server.zip")))
            Assert.True(Application.OpenForms.OfType(Of Form1).Single().Visible)
        End Using
    End Sub

    <Theory>
    <InlineData("resources")>
    <InlineData("server")>
    Public Sub SetupStopsItsTimersWhenAnArchivesFileIsAlreadyThere(name As String)
        Using Serve()
            ' With a file already at an extraction target, ZipFile.ExtractToDirectory raises
            ' IOException, and the test expects it to come out of RunSetup.
            Directory.CreateDirectory(Path.Combine(server, name))
            File.WriteAllText(Path.Combine(server, name, name & ".cfg"), "old")
            Dim form As New ServerSettings
            Assert.Throws(Of IOException)(Sub() RunSetup(form))
            Assert.DoesNotContain({form.Timer1, form.Timer2, form.Timer3, form.Timer4}, Function(t) t.Enabled)
        End Using
    End Sub
End Class
