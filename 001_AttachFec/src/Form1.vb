' Attaches a window to a named server process so a user can send text commands to it over a local
' named pipe and watch its replies. Form1_Load takes the name from the command line or a prompt,
' and openServicePipe builds the pipe path and starts Timer1. It then clicks dbgButton, whose
' handler makes the first SendCmdToFec call, and that call opens the pipe handle on demand.
' Replies are drained both right after each write and by Timer1_Tick, which share pipeHandle,
' pipeReadBuffer and rOverlapped. Typed commands go into a 100-slot ring that the back and forward
' buttons walk.
Option Explicit On

Imports Microsoft.Win32
Imports Microsoft.Win32.SafeHandles
Imports System.IO
Imports System.Text
Imports System.IO.Pipes
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Security.AccessControl

Public Class Form1
    ''' <summary>
    ''' The pipe path is this prefix, the server name and ".ipc", so the prompt's example SINEFEC.1
    ''' gives \\.\pipe\SINEFEC.1.ipc.
    ''' </summary>
    Const PipePath As String = "\\.\pipe\"
    Public Const NMPWAIT_NOWAIT = &H1
    Public Const NMPWAIT_USE_DEFAULT_WAIT = &H0
    Public Const NMPWAIT_WAIT_FOREVER = &HFFFFFFFF
    Public Const FILE_FLAG_WRITE_THROUGH = &H80000000
    Public Const FILE_FLAG_OVERLAPPED = &H40000000
    Public Const FILE_FLAG_NO_BUFFERING = &H20000000
    Public Const FILE_FLAG_RANDOM_ACCESS = &H10000000
    Public Const FILE_FLAG_SEQUENTIAL_SCAN = &H8000000
    Public Const FILE_FLAG_DELETE_ON_CLOSE = &H4000000
    Public Const FILE_FLAG_BACKUP_SEMANTICS = &H2000000
    Public Const FILE_FLAG_POSIX_SEMANTICS = &H1000000

    ''' <summary>
    ''' Writes use rwOverlapped and reads use rOverlapped, and SendCmdToFec sets each one's
    ''' EventHandle before the calls.
    ''' </summary>
    Private rwOverlapped As NativeOverlapped
    Private rOverlapped As NativeOverlapped
    ''' <summary>
    ''' Starts as a zero handle, which SafeFileHandle reports as invalid, so SendCmdToFec opens the
    ''' pipe on its first call and again after a failed write.
    ''' </summary>
    Private pipeHandle As Microsoft.Win32.SafeHandles.SafeFileHandle
    Private hWriteEvent As Integer
    Private hReadEvent As Integer
    Private sa As SECURITY_ATTRIBUTES
    Private PipeName As String
    Private pipePort As Integer
    Private pipePortName As String

    Public Const FILE_SHARE_READ = 1
    Public Const FILE_SHARE_WRITE = 2
    Public Const OPEN_EXISTING = 3
    Public Const FILE_ATTRIBUTE_NORMAL = 128
    Public Const GENERIC_READ = &H80000000
    Public Const GENERIC_WRITE = &H40000000
    Public Const GENERIC_EXECUTE = &H20000000
    Public Const GENERIC_ALL = &H10000000

    ''' <summary>
    ''' Ring of the last 100 distinct typed commands; cmdBufferPtr is the next slot to write and
    ''' cmdScanPtr is where the back and forward buttons are.
    ''' </summary>
    Private cmdBuffer(99) As String
    Private cmdBufferPtr As Integer
    Private cmdScanPtr As Integer
    Private fp As FileStream
    ''' <summary>
    ''' Holds one chunk of pipe data; reads are capped at 4095 characters so a chunk fits the 4096
    ''' capacity.
    ''' </summary>
    Private pipeReadBuffer As StringBuilder
    Private nullBuffer As StringBuilder
    Private pipeHasBeenRead As Boolean

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim PName, Pmssg, FecName As String

        ' Command() returns the raw command-line text, so an argument such as SINEFEC.1 skips the
        ' prompt.
        FecName = Command()
        If Len(FecName) = 0 Then
            Pmssg = "Enter the FEC Name (via local pipe - normal usage)" & vbCrLf
            Pmssg = Pmssg & "    e.g. SINEFEC.1 :" & vbCrLf
            Pmssg = Pmssg & "Or fully specified server name (via remote stream)" & vbCrLf
            Pmssg = Pmssg & "    e.g. /TEST/SineServer :"
            FecName = InputBox(Pmssg, "Attach to FEC")
            ' An empty prompt reply, which includes Cancel, shows the usage text and End stops the
            ' program before any pipe work.
            If Len(FecName) = 0 Then
                PName = "Usage: attachfec <fecname>                  (via local pipe - normal usage)" & vbCrLf
                PName = PName & "       or: attachfec /<context>/<server>  (via remote stream)"
                MsgBox(PName, MsgBoxStyle.OkOnly, "Input Error")
                End


            End If
        End If
        Me.Text = FecName & " Activity"

        pipeReadBuffer = New StringBuilder(4096) ' must be allocated before we can access the store with buffer

        ' A zero handle is invalid, so no pipe is opened here; the first command does that.
        pipeHandle = New SafeFileHandle(IntPtr.Zero, True)
        openServicePipe(FecName)
        ' Clicking dbgButton lets its CheckedChanged handler send "set debug=0", which is the
        ' first write and opens the pipe.
        dbgButton.PerformClick()
    End Sub

    Public Sub openServicePipe(ByVal FecName As String)
        Dim portStr() As Char
        Dim bytesRead, I As Integer
        Dim iBuffer() As Byte

        Dim timeOut As Long

        ' open the named pipe to a service FEC
        PipeName = PipePath + FecName + ".ipc"

        ' WaitNamedPipe returns nonzero when an instance of the pipe is available within the
        ' default wait. Timer1 is enabled before that result is checked, so polling starts on both
        ' paths.
        timeOut = WaitNamedPipe(PipeName, NMPWAIT_USE_DEFAULT_WAIT)
        Timer1.Enabled = True
        If timeOut <> False Then
            Exit Sub
        End If
        ' Reached only when the wait result is zero; the port number is then read from a text file
        ' named after the server in a fixed cache folder.
        pipePortName = "C:\tine\cache\" & FecName & ".ipc"

        ' From here on, a failure to open or read the file jumps to openFailure, which reports the
        ' pipe as not available.
        On Error GoTo openFailure
        fp = File.Open(pipePortName, FileMode.Open, FileAccess.Read)

        ' read the integer port number from the service file identifying the pipe name
        ReDim iBuffer(64)

        bytesRead = fp.Read(iBuffer, 0, 64)
        ' Each byte becomes one character, and Val parses the leading digits, so file bytes "5110"
        ' plus a line end give 5110. A zero-byte read gives an empty array, and Val then returns
        ' 0.
        ReDim portStr(bytesRead - 1)
        For I = 0 To bytesRead - 1
            portStr(I) = ChrW(iBuffer(I))
        Next

        pipePort = Val(New String(portStr))
        fp.Close()

        Return
openFailure:

        statusLabel.Text = "pipe: " + PipeName + " is not  available"
    End Sub

    Public Sub SendCmdToFec(ByVal cmdString As String)
        Dim bytesWritten, bytesRead As Integer
        Dim textWriteBuffer As New StringBuilder(cmdString)
        Dim bytesToRead, totalAvailableBytes, BytesWrittenOrRead As Integer
        Dim retVal As SafeFileHandle
        Dim pipeString As String

        If pipeHandle.IsInvalid Then
            sa.bInheritHandle = 0
            sa.lpSecurityDescriptor = Nothing
            ' Len of the structure gives its size in bytes, which the nLength field must hold.
            sa.nLength = Len(sa)
            ' Opened for synchronous I/O, so each read and write has completed, with its byte count, when
            ' the call returns.
            pipeHandle = CreateFile(PipeName, GENERIC_READ Or GENERIC_WRITE, EFileShare.FILE_SHARE_NONE, Nothing, ECreationDisposition.OPEN_EXISTING, EFileAttributes.FILE_ATTRIBUTE_NORMAL, Nothing)
            If pipeHandle.IsInvalid Then
                statusLabel.Text = "invalid pipeHandle " + Str(Marshal.GetLastWin32Error())
                Exit Sub
            End If

            statusLabel.Text = "pipeHandle = " + pipeHandle.ToString
            ' Both events are manual-reset and start unsignaled; they are created once, together
            ' with the handle.
            hWriteEvent = CreateEvent(sa, True, False, Nothing)
            hReadEvent = CreateEvent(sa, True, False, Nothing)
        End If

        rwOverlapped.EventHandle = hWriteEvent

        ' Here bytesToRead is the write length, one per character, so "get time" writes 8.
        bytesToRead = Len(cmdString)
        retVal = WriteFile(pipeHandle, textWriteBuffer, bytesToRead, BytesWrittenOrRead, rwOverlapped)
        ' A return that is not invalid counts as success, and BytesWrittenOrRead holds the count
        ' written.
        If Not retVal.IsInvalid Then
            statusLabel.Text = "request = " + cmdString + " sent. Length of message = " + Str(BytesWrittenOrRead)
        Else
            statusLabel.Text = "error sending request ! " + Str(Marshal.GetLastWin32Error())
            CloseHandle(pipeHandle)
            ' The closed handle is dropped, so the next command opens the pipe again.
            pipeHandle.SetHandleAsInvalid()
            pipeHandle = New SafeFileHandle(IntPtr.Zero, True)
            Exit Sub
        End If

        ' Echoes the command between ">" markers so the replies that follow line up under it in
        ' the output.
        appendOutput(vbCrLf & ">" & cmdString & vbCrLf & ">")

        pipeHasBeenRead = True
        rOverlapped.EventHandle = hReadEvent

        ' Drains only what is already queued, peeking for a count and stopping at zero. A reply
        ' that arrives later is picked up by Timer1_Tick.
        Do
            bytesToRead = 0
            'is pipe empty ?
            PeekNamedPipe(pipeHandle, nullBuffer, 0, 0, totalAvailableBytes, 0)
            If totalAvailableBytes = 0 Then Exit Do

            If totalAvailableBytes > 4095 Then totalAvailableBytes = 4095
            ' Clearing the length drops the previous chunk, and ToString(0, bytesRead) then takes
            ' only the characters just read.
            pipeReadBuffer.Length = 0

            retVal = ReadFile(pipeHandle, pipeReadBuffer, totalAvailableBytes, bytesRead, rOverlapped)
            pipeString = pipeReadBuffer.ToString(0, bytesRead)
            If Not retVal.IsInvalid Then
                appendOutput(pipeString)

            Else
                Exit Do
            End If

        Loop While totalAvailableBytes > 0
    End Sub

    ''' <summary>
    ''' Keeps the output box bounded. The limit works out to 1000 × 40 = 40000 characters, and the
    ''' clamps leave 1000 unchanged. Once the text is longer than the limit plus the new message,
    ''' twice the message length is cut from the front. Example: text 40050 and msg 20 gives 40050
    ''' &gt; 40020, so 40 characters go, leaving 40010, and the append makes 40030.
    ''' </summary>
    Private Sub appendOutput(ByVal msg As String)
        Dim limit As Integer
        Dim newTotal As Long

        On Error GoTo ErrOut

        limit = 1000
        If limit < 1000 Then limit = 1000
        If limit > 8000 Then limit = 8000
        limit = limit * 40
        newTotal = Len(outputText.Text)
        If newTotal > limit + Len(msg) Then
            outputText.Text = outputText.Text.Substring(2 * Len(msg))
        End If
        msg.Trim()
        outputText.AppendText(msg)
        outputText.ScrollToCaret()
        Exit Sub

' Any error sets limit to 100, and Resume Next continues with the statement after the one that
' failed.
ErrOut:
        limit = 100
        Resume Next
    End Sub

    Private Sub sendCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sendCmd.Click
        ' Each handler has its own Static lastEnteredCmd, so a command typed with Enter and then
        ' sent by button is stored twice.
        Static lastEnteredCmd As String
        SendCmdToFec(cmdText.Text)
        ' Resetting the scan to the write slot before storing makes the scan point at the newest
        ' entry, or at the next free slot when the command repeats.
        cmdScanPtr = cmdBufferPtr
        If (cmdText.Text = lastEnteredCmd) Then Exit Sub
        lastEnteredCmd = cmdText.Text
        cmdBuffer(cmdBufferPtr) = cmdText.Text
        ' Wraps from 99 to 0, so the 101st stored command overwrites the oldest.
        cmdBufferPtr = (cmdBufferPtr + 1) Mod 100

    End Sub

    ''' <summary>
    ''' Polls the pipe for output that arrives after SendCmdToFec has returned, using the same peek,
    ''' cap, clear and read steps, and stops as soon as the pipe reports nothing queued.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim bytesRead As Integer
        Dim pipeString As String
        Dim totalAvailableBytes, BytesReadOrPeeked As Integer

        Do
            bytesRead = 0
            'is the pipe empty ?
            PeekNamedPipe(pipeHandle, nullBuffer, 0, 0, totalAvailableBytes, 0)
            If totalAvailableBytes = 0 Then Exit Do

            Debug.Print("timer sees " & Str(totalAvailableBytes) & " bytes")

            If totalAvailableBytes > 4095 Then totalAvailableBytes = 4095
            pipeReadBuffer.Length = 0

            Dim retVal As SafeFileHandle
            retVal = ReadFile(pipeHandle, pipeReadBuffer, totalAvailableBytes, BytesReadOrPeeked, rOverlapped)
            pipeString = pipeReadBuffer.ToString(0, BytesReadOrPeeked)
            If Not retVal.IsInvalid Then
                appendOutput(pipeString)

            Else
                Exit Do
            End If

        Loop While totalAvailableBytes > 0

    End Sub

    ''' <summary>
    ''' These option handlers send only when their button becomes checked, so the button being
    ''' unchecked at the same moment sends nothing.
    ''' </summary>
    Private Sub dbgButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbgButton.CheckedChanged
        If Not dbgButton.Checked Then Exit Sub
        SendCmdToFec("set debug=0")
    End Sub

    Private Sub dbg1Button_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbg1Button.CheckedChanged
        If Not dbg1Button.Checked Then Exit Sub
        SendCmdToFec("set debug=1")

    End Sub

    Private Sub dbg2Button_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbg2Button.CheckedChanged
        If Not dbg2Button.Checked Then Exit Sub
        SendCmdToFec("set debug=2")

    End Sub

    Private Sub dbg3Button_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbg3Button.CheckedChanged
        If Not dbg3Button.Checked Then Exit Sub
        SendCmdToFec("set debug=3")

    End Sub

    Private Sub dbg4Button_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbg4Button.CheckedChanged
        If Not dbg4Button.Checked Then Exit Sub
        SendCmdToFec("set debug=4")
    End Sub

    ''' <summary>
    ''' Each of these buttons sends one fixed command through the same SendCmdToFec path as typed
    ''' text.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        SendCmdToFec("help")
    End Sub

    Private Sub cmdClients_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClients.Click
        SendCmdToFec("get clients")
    End Sub

    Private Sub cmdContracts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContracts.Click
        SendCmdToFec("get contracts")
    End Sub

    Private Sub cmdConnections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnections.Click
        SendCmdToFec("get connections")
    End Sub

    Private Sub cmdStats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStats.Click
        SendCmdToFec("get stats")
    End Sub

    Private Sub cmdModules_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModules.Click
        SendCmdToFec("get modules")
    End Sub

    Private Sub cmdTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTime.Click
        SendCmdToFec("get time")
    End Sub

    Private Sub cmdVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVersion.Click
        SendCmdToFec("get version")
    End Sub

    Private Sub cmdSecurity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSecurity.Click
        SendCmdToFec("get settings")
    End Sub

    Private Sub cmdText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdText.KeyDown
        ' Only Enter sends; every other key passes through to the text box unchanged.
        Static lastEnteredCmd As String
        If e.KeyCode <> Keys.Enter Then Exit Sub

        SendCmdToFec(cmdText.Text)
        cmdScanPtr = cmdBufferPtr
        If (cmdText.Text = lastEnteredCmd) Then Exit Sub
        lastEnteredCmd = cmdText.Text
        cmdBuffer(cmdBufferPtr) = cmdText.Text
        cmdBufferPtr = (cmdBufferPtr + 1) Mod 100
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Dim ptr As Integer
        ' Adding 99 before Mod steps back one slot with wraparound, so 0 goes to 99. The scan
        ' moves only onto a slot that holds text, so at the oldest entry the current one is shown
        ' again.
        ptr = (cmdScanPtr + 99) Mod 100
        If (Len(cmdBuffer(ptr)) > 0) Then cmdScanPtr = ptr
        cmdText.Text = cmdBuffer(cmdScanPtr)
    End Sub

    Private Sub cmdFwd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFwd.Click
        Dim ptr As Integer
        ' Steps forward one slot, wrapping from 99 to 0, and stops on the last filled slot because
        ' an empty next slot leaves cmdScanPtr unchanged.
        ptr = (cmdScanPtr + 1) Mod 100
        If (Len(cmdBuffer(ptr)) > 0) Then cmdScanPtr = ptr
        cmdText.Text = cmdBuffer(cmdScanPtr)
    End Sub


End Class
