Imports System.IO
Imports System.Diagnostics

''' <summary>
''' Drives Form1 as the program joins it, against the FEC stand-in (stubs/fec) behind the
''' kernel32 stand-in (stubs/kernel32). Form1_Load runs with the test host's command line, so
''' each test points the form at its FEC through openServicePipe.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' The process id in the name keeps separate test runs apart, and being Shared, one directory
    ''' serves every test in this run.
    ''' </summary>
    Private Shared ReadOnly pipeDir As String = Path.Combine(Path.GetTempPath(), "fectest" & Process.GetCurrentProcess().Id)
    Private fec As Process
    Private form As AttachFec.Form1

    Public Sub New()
        Directory.CreateDirectory(pipeDir)
        ' Set before the FEC process starts, so the child inherits it through Process.Start's
        ' copied environment.
        Environment.SetEnvironmentVariable("PIPE_DIR", pipeDir)
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "stubs"))
            ' The trailing slash is trimmed first, because GetDirectoryName("/a/b/") gives "/a/b"
            ' and would never climb a level.
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        fecScript = Path.Combine(root, "stubs/fec/fec.py")
        ' The FEC is started before the form is built and shown, so its pipe file exists by the
        ' time Show raises Form1_Load.
        StartFec()
        form = New AttachFec.Form1()
        form.Show()
    End Sub

    Private ReadOnly fecScript As String

    Private Sub StartFec()
        ' The old marker file is removed first, so the wait below sees only the file the new
        ' process writes.
        File.Delete(Path.Combine(pipeDir, "TESTFEC.ipc"))
        fec = Process.Start(New ProcessStartInfo("python3", fecScript & " TESTFEC") With {.UseShellExecute = False})
        Dim sw = Stopwatch.StartNew()
        ' Gives up silently after 5 seconds; a test then fails later at its own waits.
        While Not File.Exists(Path.Combine(pipeDir, "TESTFEC.ipc")) And sw.ElapsedMilliseconds < 5000
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed before the FEC dies, so its handle is closed while the other end
        ' still exists.
        form.Close()
        fec.Kill()
        fec.WaitForExit()
    End Sub

    Private Function Ctl(Of T As Control)(ByVal name As String) As T
        ' Find searches nested containers too; a missing name throws at (0) instead of returning
        ' Nothing.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Function Pane() As String
        ' Carriage returns are removed so that expected text can use vbLf alone.
        Return Ctl(Of RichTextBox)("outputText").Text.Replace(vbCr, "")
    End Function

    ''' <summary>Lets the 50 ms timer drain the pipe until the pane holds text.</summary>
    Private Function WaitForPane(ByVal text As String) As Boolean
        Dim sw = Stopwatch.StartNew()
        While Not Pane().Contains(text) And sw.ElapsedMilliseconds < 5000
            ' DoEvents lets the form's timer ticks run on this thread while the test waits; after
            ' 5 seconds the function answers False.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return Pane().Contains(text)
    End Function

    Private Sub Attach()
        ' The name is set by hand because Form1_Load took its pipe from the host's command line.
        form.openServicePipe("TESTFEC")
        ' dbg1Button is checked first so that clicking dbgButton changes the selection; the first
        ' test shows this sends set debug=0.
        Ctl(Of RadioButton)("dbg1Button").Checked = True
        Ctl(Of RadioButton)("dbgButton").PerformClick()
    End Sub

    Private Sub Send(ByVal cmd As String)
        Ctl(Of TextBox)("cmdText").Text = cmd
        Ctl(Of Button)("sendCmd").PerformClick()
    End Sub

    <Fact>
    Public Sub AttachingOpensThePipeAndSetsDebugOff()
        Attach()
        ' The echo is the command line followed by a fresh ">" prompt.
        Assert.True(WaitForPane(">set debug=0" & vbLf & ">"))
        Assert.True(WaitForPane("debug level set to 0"))
    End Sub

    <Fact>
    Public Sub SentCommandIsEchoedAndAnswered()
        Attach()
        Send("get version")
        Assert.True(WaitForPane(">get version"))
        Assert.True(WaitForPane("fec stand-in"))
        ' The status label is read without waiting, since the test expects it set as soon as the
        ' click returns.
        Assert.StartsWith("request = get version sent", Ctl(Of Label)("statusLabel").Text)

        ' Enter in the command box sends too, as the box's KeyDown event calls it.
        Ctl(Of TextBox)("cmdText").Text = "get modules"
        ' cmdText_KeyDown is private, so it is reached by reflection with the form as sender and
        ' an Enter key.
        GetType(AttachFec.Form1).GetMethod("cmdText_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {form, New KeyEventArgs(Keys.Enter)})
        Assert.True(WaitForPane(">get modules"))
        Assert.True(WaitForPane("modules: TESTFEC"))
    End Sub

    <Fact>
    Public Sub AFailedWriteReopensThePipeForTheNextCommand()
        Attach()
        Assert.True(WaitForPane("debug level set to 0"))
        ' After the restart the form still holds its handle to the killed FEC's pipe, so the first
        ' send fails and the second must succeed on a reopened pipe.
        fec.Kill()
        fec.WaitForExit()
        StartFec()
        Send("get time")
        Assert.StartsWith("error sending request", Ctl(Of Label)("statusLabel").Text)
        Send("get version")
        Assert.StartsWith("request = get version sent", Ctl(Of Label)("statusLabel").Text)
        Assert.True(WaitForPane("fec stand-in"))
    End Sub

    <Fact>
    Public Sub QuickButtonsSendTheirCommands()
        Attach()
        ' The two arrays pair by index; cmdSecurity, for one, sends get settings.
        Dim buttons() As String = {"cmdHelp", "cmdClients", "cmdContracts", "cmdConnections", "cmdStats", "cmdModules", "cmdTime", "cmdVersion", "cmdSecurity"}
        Dim commands() As String = {"help", "get clients", "get contracts", "get connections", "get stats", "get modules", "get time", "get version", "get settings"}
        For i As Integer = 0 To buttons.Length - 1
            Ctl(Of Button)(buttons(i)).PerformClick()
            ' The trailing vbLf matches the whole echo line, not a longer command that begins with
            ' the same text.
            Assert.True(WaitForPane(">" & commands(i) & vbLf))
        Next
        Assert.True(WaitForPane("name=TESTFEC"))
        Assert.DoesNotContain("unknown command", Pane())
    End Sub

    <Fact>
    Public Sub DebugButtonsSendOnlyTheNewLevelAndDebugOutputIsDrained()
        Attach()
        ' Setting Checked in code raises the same change as a user's click, once for level 2 and
        ' once for level 3.
        Ctl(Of RadioButton)("dbg2Button").Checked = True
        Ctl(Of RadioButton)("dbg3Button").Checked = True
        Assert.True(WaitForPane("debug level set to 3"))
        ' Lines the FEC writes between commands arrive through the timer.
        Assert.True(WaitForPane("[debug 3]"))
        ' Splitting on the echo and subtracting one counts its occurrences, so level 2 must have
        ' been sent exactly once.
        Assert.Equal(1, Split(Pane(), ">set debug=2").Length - 1)
    End Sub

    <Fact>
    Public Sub HistoryStepsBackAndForthWithoutRepeats()
        ' With no server behind NOSUCHFEC every send fails, yet each command still enters the
        ' history.
        form.openServicePipe("NOSUCHFEC")
        ' The second "b" follows an identical command, so the history keeps it once: a, b, c.
        For Each cmd As String In {"a", "b", "b", "c"}
            Send(cmd)
        Next
        Dim back = Ctl(Of Button)("cmdBack")
        Dim text = Ctl(Of TextBox)("cmdText")
        Dim fwd = Ctl(Of Button)("cmdFwd")
        ' The box still shows the last command sent, so Back starts one before it.
        For Each expected As String In {"b", "a", "a"}
            back.PerformClick()
            Assert.Equal(expected, text.Text)
        Next
        ' Forward stops at the newest entry, so the last press still shows "c".
        For Each expected As String In {"b", "c", "c"}
            fwd.PerformClick()
            Assert.Equal(expected, text.Text)
        Next
    End Sub

    <Fact>
    Public Sub HistoryKeepsTheLastHundredCommands()
        form.openServicePipe("NOSUCHFEC")
        ' 0 To 100 sends 101 commands, one more than the history holds.
        For i As Integer = 0 To 100
            Send("cmd" & i)
        Next
        ' cmd100 took the oldest slot, so 99 steps back reach cmd1 and one more wraps to cmd100.
        For i As Integer = 1 To 99
            Ctl(Of Button)("cmdBack").PerformClick()
        Next
        Assert.Equal("cmd1", Ctl(Of TextBox)("cmdText").Text)
        Ctl(Of Button)("cmdBack").PerformClick()
        Assert.Equal("cmd100", Ctl(Of TextBox)("cmdText").Text)
    End Sub

    <Fact>
    Public Sub PaneIsTrimmedFromTheFront()
        Attach()
        Assert.True(WaitForPane("debug level set to 0"))
        ' 40100 characters puts the pane past its 40000 limit before the next message arrives.
        Ctl(Of RichTextBox)("outputText").Text = New String("x"c, 40100)
        Send("get time")
        ' Past 40000 characters twice each message's length is cut from the front: at least 2 * 13
        ' for the echo, more when the answer is read at once.
        Assert.InRange(Pane().IndexOf(vbLf & ">get time" & vbLf & ">"), 40000, 40100 - 26)
    End Sub

    <Fact>
    Public Sub FecWithoutServerReportsThePipe()
        form.openServicePipe("NOSUCHFEC")
        ' The status text is matched exactly, including its two spaces before "available".
        Assert.Equal("pipe: \\.\pipe\NOSUCHFEC.ipc is not  available", Ctl(Of Label)("statusLabel").Text)
        form.SendCmdToFec("get time")
        ' Sending with the handle left invalid by the failed open reports that before any write.
        Assert.StartsWith("invalid pipeHandle", Ctl(Of Label)("statusLabel").Text)
    End Sub
End Class
