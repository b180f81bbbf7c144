''' <summary>
''' Drives the FormStart window through xUnit facts and supplies everything it reads: a serial-port
''' list in WMI_SERIAL_PORTS, a card file named in MASTERRD_CARD that a test fills with a badge UID,
''' saved login values under a current-user registry key, and, when needed, the cloud server as a
''' child mono process whose output lines are collected in Records. Windows run inside the test
''' process, and Pump keeps their timers and events going for a set time. Each fact gets a new
''' instance, so the constructor resets the environment and the card file, and Dispose releases the
''' windows, the server and the file.
''' </summary>
Public Class FormStartTests
    Implements IDisposable

    Const Key = "Software\LORVETRO Software\ReaderToCloud"
    ''' <summary>
    ''' The program finds this path through MASTERRD_CARD, and writing a UID into it puts a card on
    ''' the reader.
    ''' </summary>
    ReadOnly Card As String = Path.GetTempFileName()
    ReadOnly Forms As New List(Of FormStart)
    Dim Cloud As Process
    ''' <summary>
    ''' Holds one line for each badge the server accepted. The server's output thread fills it,
    ''' which is why Add runs under SyncLock.
    ''' </summary>
    ReadOnly Records As New List(Of String)

    Public Sub New()
        ' The start test expects the title to name COM12 from this list, not COM1.
        Environment.SetEnvironmentVariable("WMI_SERIAL_PORTS", "COM1=Communications Port;COM12=Silicon Labs CP210x USB to UART Bridge")
        Environment.SetEnvironmentVariable("MASTERRD_CARD", Card)
        File.WriteAllText(Card, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In Forms
            form.Dispose()
        Next
        If Cloud IsNot Nothing Then Cloud.Kill()
        File.Delete(Card)
    End Sub

    ''' <summary>
    ''' Tests that don't need the cloud keep the default server, a loopback address on port 1.
    ''' </summary>
    Private Shared Sub Save(login As String, password As String, Optional server As String = "http://127.0.0.1:1/vps.php")
        Using key = Registry.CurrentUser.CreateSubKey(FormStartTests.Key)
            key.SetValue("Nome Utente", login)
            key.SetValue("Password", password)
            key.SetValue("Server", server)
        End Using
    End Sub

    ''' <summary>
    ''' Runs the message loop on the test thread until the time is up, so timers and handlers fire.
    ''' It runs at least once even for zero seconds.
    ''' </summary>
    Private Shared Sub Pump(seconds As Double)
        Dim stopAt = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            Thread.Sleep(20)
        Loop Until Now >= stopAt
    End Sub

    ' Creates and shows the window as the program does, and lets it load and show itself.
    Private Function Start() As FormStart
        Dim form As New FormStart
        Forms.Add(form)
        form.Show()
        Pump(0.5)
        Return form
    End Function

    ' Starts the cloud stand-in with one account, and saves a login that points the program at it.
    Private Sub StartCloud(password As String)
        ' Binding port 0 lets the system pick a free port. Stopping the listener frees that port
        ' for the server.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim info As New ProcessStartInfo("mono", "CloudServer.exe " & port & " Mario segreto") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Cloud = Process.Start(info)
        ' The handler is attached before BeginOutputReadLine, so no line the server prints is
        ' lost.
        AddHandler Cloud.OutputDataReceived, Sub(sender, e)
                                                 If e.Data IsNot Nothing Then SyncLock Records : Records.Add(e.Data) : End SyncLock
                                             End Sub
        Cloud.BeginOutputReadLine()
        ' The server accepts only the password segreto, so the password given here decides whether
        ' badges are accepted.
        Save("Mario", password, "http://127.0.0.1:" & port & "/vps.php")
        ' Waits up to about ten seconds (100 tries, 100 ms apart) until the server accepts
        ' connections, so the first badge isn't sent to a closed port.
        For attempt = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    ' Puts a card on the reader while the window's timer polls it, and tells what the window showed.
    Private Function ReadCard(form As FormStart, uid As String, seconds As Double) As List(Of String)
        Dim shown As New List(Of String)
        ' Records entries such as "LimeGreen A1B2C3D4". The label shows the UID in upper case even
        ' though it was written in lower case.
        AddHandler form.BackColorChanged, Sub() shown.Add(form.BackColor.Name & " " & form.Label1.Text)
        File.WriteAllText(Card, uid)
        Pump(seconds)
        Return shown
    End Function

    <Fact>
    Public Sub StartShowsSavedLoginAndReaderPortThenHides()
        Save("Mario", "segreto")
        Dim form = Start()
        Assert.Equal("Mario", form.TextLogin.Text)
        Assert.Equal("segreto", form.TextPsw.Text)
        Assert.EndsWith("(COM:12)", form.Text)
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub StartWithoutReaderShowsMessageAndEnds()
        Dim info As New ProcessStartInfo("mono", "ReaderToCloud.exe") With {.UseShellExecute = False}
        info.EnvironmentVariables.Remove("WMI_SERIAL_PORTS")
        Using program = Process.Start(info)
            ' Waits for the error dialog and presses Return on it, since the program only ends
            ' after the dialog is dismissed.
            Using xdotool = Process.Start("xdotool", "search --sync --name ""Errore inizializzazione!"" key --window %1 Return")
                Assert.True(xdotool.WaitForExit(20000))
            End Using
            Assert.True(program.WaitForExit(10000))
        End Using
    End Sub

    <Fact>
    Public Sub SalvaSavesLoginForNextStartAndSendsWithIt()
        ' The wrong saved password means the green result depends on what Salva stores.
        StartCloud("sbagliata")
        Dim form = Start()
        form.Mostra.PerformClick()
        ' The registry is expected to hold "Mario", so the surrounding spaces must be dropped.
        form.TextLogin.Text = " Mario "
        form.TextPsw.Text = "segreto"
        form.ButtonSalva.PerformClick()
        Using key = Registry.CurrentUser.OpenSubKey(FormStartTests.Key)
            Assert.Equal("Mario", key.GetValue("Nome Utente"))
            Assert.Equal("segreto", key.GetValue("Password"))
        End Using
        Assert.Contains("LimeGreen A1B2C3D4", ReadCard(form, "a1b2c3d4", 2))
        Dim nextStart = Start()
        Assert.Equal("Mario", nextStart.TextLogin.Text)
        Assert.Equal("segreto", nextStart.TextPsw.Text)
    End Sub

    <Fact>
    Public Sub MostraShowsWindowAndClosingHidesIt()
        Save("Mario", "segreto")
        Dim form = Start()
        form.Mostra.PerformClick()
        Assert.True(form.Visible)
        form.Close()
        Pump(0.2)
        Assert.False(form.Visible)
        ' Closing only hides the window, and the same object stays usable.
        Assert.False(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CardWithSavedAccountIsRecordedAndShownGreen()
        StartCloud("segreto")
        Dim shown = ReadCard(Start(), "a1b2c3d4", 2)
        Assert.Contains("LimeGreen A1B2C3D4", shown)
        Assert.Single(Records)
        Assert.EndsWith(" Mario A1B2C3D4", Records(0))
    End Sub

    <Fact>
    Public Sub CardWithWrongPasswordIsShownRedAndNotRecorded()
        StartCloud("sbagliata")
        Dim shown = ReadCard(Start(), "a1b2c3d4", 2)
        Assert.Contains("Red A1B2C3D4", shown)
        Assert.Empty(Records)
    End Sub

    <Fact>
    Public Sub CardHeldOnReaderIsSentOnce()
        StartCloud("segreto")
        ' Five seconds allows many timer polls of the same UID, yet only one record may result.
        ReadCard(Start(), "0A0B0C0D", 5)
        Assert.Single(Records)
    End Sub
End Class
