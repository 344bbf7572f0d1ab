' Downloads two zip archives into the configured server folder, unpacks them, then shows Form1 and
' closes itself. Four timers run the steps in order and share one WebClient. Timer1 starts the
' resources download. Timer2 waits until the client is idle, then unpacks through the Windows
' shell. Timer3 deletes that zip and starts the server download. Timer4 waits again, then extracts
' with ZipFile. The mouse handlers let the form be dragged.
Imports System.Net
Imports System.IO.Compression

Public Class ServerSettings
    Dim draggable As Boolean
    Dim mouseX As Integer
    Dim mouseY As Integer
    Dim wClient As New System.Net.WebClient
    Dim serverpath As String = My.Settings.ServerPath
    Dim resourcesZip As String = IO.Path.Combine(serverpath, "resources.zip")

    Private Sub ServerSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The folder must exist before any download writes into it.
        My.Computer.FileSystem.CreateDirectory(serverpath)
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.wClient.DownloadFileAsync(New System.Uri(My.Settings.ResourcesUrl), resourcesZip)
        ' Stopping here makes the first download start only once.
        Timer1.Stop()
        Timer2.Start()
    End Sub

    ''' <summary>
    ''' Runs every 15 seconds after the download starts, and unpacks resources.zip at the first tick
    ''' that finds the download finished.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        If Me.wClient.IsBusy Then Exit Sub
        Timer2.Stop()
        Dim shell As New Shell32.Shell
        Dim des As Shell32.Folder = shell.NameSpace(serverpath)
        Dim src As Shell32.Folder = shell.NameSpace(resourcesZip)
        des.CopyHere(src.Items, 4)
        Timer3.Start()
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        My.Computer.FileSystem.DeleteFile(resourcesZip)
        ' The same client can be reused because Timer2 only moved on after IsBusy turned false.
        Me.wClient.DownloadFileAsync(New System.Uri(My.Settings.ServerUrl), IO.Path.Combine(serverpath, "server.zip"))
        Timer4.Start()
        Timer3.Stop()
    End Sub

    Private Sub Timer4_Tick(sender As Object, e As EventArgs) Handles Timer4.Tick
        If Me.wClient.IsBusy Then Exit Sub
        Timer4.Stop()
        Dim serverZip As String = IO.Path.Combine(serverpath, "server.zip")
        ' ExtractToDirectory throws if a file it extracts already exists in the folder.
        ZipFile.ExtractToDirectory(serverZip, serverpath)
        My.Application.DoEvents()
        My.Computer.FileSystem.DeleteFile(serverZip)
        Form1.Show()
        Me.Close()
    End Sub

    Private Sub ServerSettings_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        draggable = True
        ' Stores the cursor's offset from the form's corner. For example, a cursor at 300 over a
        ' form at Left 250 gives 50, so moving the cursor to 320 sets Left to 270.
        mouseX = Windows.Forms.Cursor.Position.X - Me.Left
        mouseY = Windows.Forms.Cursor.Position.Y - Me.Top
    End Sub

    Private Sub ServerSettings_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        If draggable Then
            Me.Top = Windows.Forms.Cursor.Position.Y - mouseY
            Me.Left = Windows.Forms.Cursor.Position.X - mouseX
        End If
    End Sub

    Private Sub ServerSettings_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        draggable = False
    End Sub
End Class
