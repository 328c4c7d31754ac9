Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Starts the gateway stand-in (stubs/gateway) once, on 127.0.0.1 at a free port, for all the
''' program's tests.
''' </summary>
<SetUpFixture>
Public Class StandIn
    Friend Shared Port As Integer
    Private Shared gateway As Process

    <OneTimeSetUp>
    Public Sub StartGateway()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        gateway = ProgramRun.Launch("Gateway.exe", Port.ToString(), TestContext.CurrentContext.TestDirectory)
        ' It writes one line once it listens, then one per request, which are drained.
        gateway.StandardOutput.ReadLine()
        Dim drain As New Thread(Sub()
                                    Try
                                        While gateway.StandardOutput.ReadLine() IsNot Nothing
                                        End While
                                    Catch stopped As Exception
                                        ' The stand-in was stopped at the end of the tests.
                                    End Try
                                End Sub)
        drain.IsBackground = True
        drain.Start()
    End Sub

    <OneTimeTearDown>
    Public Sub StopGateway()
        gateway.Kill()
        gateway.WaitForExit()
    End Sub
End Class

''' <summary>
''' One run of the real program: a fresh folder holding ICHARGE\IchargeConfig.xml and a parameter
''' file, the program started there under the X display, its form driven with xdotool (message
''' boxes are answered OK), and the result file and .LOG read back once it has closed.
''' </summary>
Friend Class ProgramRun
    Const FormTitle As String = "Credit Card Proccessing"
    Friend Folder As String
    Friend Result As String
    Friend Log As String
    Friend Errors As New StringBuilder()
    Friend ExitCode As Integer
    Private program As Process
    Private Shared started As New List(Of ProgramRun)

    ''' <summary>The config file's text; apiurl points at the stand-in.</summary>
    Friend Shared Function Config(Optional validateparam As String = "N", Optional processpreauth As String = "Y",
                                  Optional addressrequired As String = "Y", Optional ziprequired As String = "Y") As String
        Dim url As String = "http://127.0.0.1:" & StandIn.Port
        Return "<IchargeConfig><gateway>1</gateway><gatewayurl>" & url & "/gateway/transact.dll</gatewayurl>" &
               "<validateparam>" & validateparam & "</validateparam><addressrequired>" & addressrequired & "</addressrequired>" &
               "<ziprequired>" & ziprequired & "</ziprequired><processpreauth>" & processpreauth & "</processpreauth>" &
               "<apiurl>" & url & "/xml/v1/request.api</apiurl></IchargeConfig>"
    End Function

    ''' <summary>
    ''' A parameter file with all 29 tags for a pre-auth of 25.00 on a new customer. "Tag=value"
    ''' replaces a value; a bare "Tag" leaves the tag out.
    ''' </summary>
    Friend Shared Function Param(ParamArray changes() As String) As String
        Dim values As New List(Of KeyValuePair(Of String, String))
        For Each pair As String In ("TrxTyp=P|TrxAmt=25.00|TrxDesc=Order 7|TrxDocNo=7|CCNo=4111111111111111|CCExpMM=12|" &
                                    "CCExpYR=" & (Date.Today.Year + 3) Mod 100 & "|TrxID=|ApprvCod=|ResponseCod=|ResponseTxt=|" &
                                    "AvsResult=|CvvResult=|ApprvStat=0|CustFirstName=Ann|CustLastName=Lee|CustAdrs=12 Main St|" &
                                    "CustCity=Springfield|CustState=IL|CustZip=62701|CustPhone=555-0100|CustEmail=ann@example.com|" &
                                    "CustNo=C7|CCPmtLog=N|ResultFilName=R.TXT|CustProfileNo=0|PmtProfileNo=0|ProfileStatus=|" &
                                    "ValidateFlag=").Split("|"c)
            values.Add(New KeyValuePair(Of String, String)(pair.Split("="c)(0), pair.Substring(pair.IndexOf("="c) + 1)))
        Next
        For Each change As String In changes
            Dim tag As String = change.Split("="c)(0)
            Dim at As Integer = values.FindIndex(Function(v) v.Key = tag)
            values.RemoveAt(at)
            If change.Contains("=") Then values.Insert(at, New KeyValuePair(Of String, String)(tag, change.Substring(tag.Length + 1)))
        Next
        Return "<ICharge>" & String.Concat(values.Select(Function(v) "<" & v.Key & ">" & v.Value & "</" & v.Key & ">")) & "</ICharge>"
    End Function

    ''' <summary>Starts a program of the test folder under Mono, in folder.</summary>
    Friend Shared Function Launch(exe As String, args As String, folder As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(TestContext.CurrentContext.TestDirectory, exe) & """ " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.WorkingDirectory = folder
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Starts the program with this parameter file (Nothing: no argument) and config (Nothing:
    ''' the default one; "": no ICHARGE folder).
    ''' </summary>
    Friend Shared Function Start(param As String, Optional configText As String = Nothing) As ProgramRun
        Dim run As New ProgramRun()
        run.Folder = Path.Combine(Path.GetTempPath(), "icharge-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(run.Folder)
        If configText <> "" OrElse configText Is Nothing Then
            Directory.CreateDirectory(Path.Combine(run.Folder, "ICHARGE"))
            File.WriteAllText(Path.Combine(run.Folder, "ICHARGE", "IchargeConfig.xml"), If(configText, Config()))
        End If
        If param IsNot Nothing Then File.WriteAllText(Path.Combine(run.Folder, "param.xml"), param)
        run.program = Launch("ICharge.exe", If(param Is Nothing, "", "param.xml"), run.Folder)
        AddHandler run.program.ErrorDataReceived, Sub(s, e) run.Errors.AppendLine(e.Data)
        AddHandler run.program.OutputDataReceived, Sub(s, e) run.Errors.AppendLine(e.Data)
        run.program.BeginErrorReadLine()
        run.program.BeginOutputReadLine()
        started.Add(run)
        Return run
    End Function

    Friend Shared Function X(args As String) As String
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using tool As Process = Process.Start(info)
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>The first visible window with exactly this name, waiting up to 30 s for it.</summary>
    Private Function Window(name As String, Optional exact As Boolean = True) As String
        For i As Integer = 1 To 150
            Dim found As String = X("search --onlyvisible --name """ & If(exact, "^" & Regex.Escape(name) & "$", name) & """")
            If found <> "" Then Return found.Split(ControlChars.Lf)(0)
            If program.HasExited Then Exit For
            Thread.Sleep(200)
        Next
        Throw New AssertionException("No window " & name & If(program.HasExited, " (the program closed: " & Errors.ToString() & ")", ""))
    End Function

    ''' <summary>Clicks the button with this text (with its ampersand), then lets the form work.</summary>
    Friend Sub Click(buttonText As String)
        X("mousemove --window " & Window(buttonText) & " 5 5 click 1")
        Thread.Sleep(700)
    End Sub

    ''' <summary>X's ClientMessage event as a window manager sends it, with the WM_PROTOCOLS data.</summary>
    <StructLayout(LayoutKind.Sequential, Size:=192)>
    Private Structure XClientMessageEvent
        Dim type As Integer
        Dim serial As IntPtr
        Dim sendEvent As Integer
        Dim display As IntPtr
        Dim window As IntPtr
        Dim messageType As IntPtr
        Dim format As Integer
        Dim protocol As IntPtr
    End Structure

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Declare Ansi Function XInternAtom Lib "libX11.so.6" (display As IntPtr, name As String, onlyIfExists As Integer) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (display As IntPtr, window As IntPtr, propagate As Integer, mask As IntPtr, ByRef message As XClientMessageEvent) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer

    ''' <summary>Closes the form as the close button of a window manager's title bar does.</summary>
    Friend Sub CloseWindow()
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim message As New XClientMessageEvent()
        message.type = 33 ' ClientMessage
        message.window = New IntPtr(Long.Parse(Window(FormTitle, exact:=False)))
        message.messageType = XInternAtom(display, "WM_PROTOCOLS", 0)
        message.format = 32
        message.protocol = XInternAtom(display, "WM_DELETE_WINDOW", 0)
        XSendEvent(display, message.window, 0, IntPtr.Zero, message)
        XCloseDisplay(display)
        Thread.Sleep(700)
    End Sub

    ''' <summary>Types into the box that has the focus.</summary>
    Friend Sub Type(text As String)
        X("type --delay 30 """ & text & """")
        Thread.Sleep(300)
    End Sub

    ''' <summary>Types the card code: three tabs from the card number, where the form starts.</summary>
    Friend Sub TypeCvv(cvv As String)
        X("windowfocus " & Window(FormTitle, exact:=False))
        Thread.Sleep(300)
        X("key Tab Tab Tab")
        Type(cvv)
    End Sub

    ''' <summary>Answers the message box now showing with OK (waiting up to 10 s for it).</summary>
    Friend Sub AnswerOk()
        For i As Integer = 1 To 50
            Dim ok As String = X("search --onlyvisible --name ""^OK$""")
            If ok <> "" Then
                X("mousemove --window " & ok.Split(ControlChars.Lf)(0) & " 5 5 click 1")
                Exit For
            End If
            Thread.Sleep(200)
        Next
        Thread.Sleep(700)
    End Sub

    ''' <summary>Waits up to 60 s for the program to close, answering message boxes, and reads its files.</summary>
    Friend Sub Finish()
        Dim until As Date = Date.Now.AddSeconds(60)
        While Not program.WaitForExit(300)
            If Date.Now > until Then
                program.Kill()
                Throw New AssertionException("The program did not close")
            End If
            For Each ok As String In X("search --onlyvisible --name ""^OK$""").Split(ControlChars.Lf)
                If ok <> "" Then X("mousemove --window " & ok & " 5 5 click 1")
            Next
        End While
        program.WaitForExit()
        ExitCode = program.ExitCode
        Dim resultFile As String = Path.Combine(Folder, "R.TXT")
        If File.Exists(resultFile) Then Result = File.ReadAllText(resultFile)
        If File.Exists(resultFile & ".LOG") Then Log = File.ReadAllText(resultFile & ".LOG")
    End Sub

    ''' <summary>Ends the programs a test left open and removes their folders.</summary>
    Friend Shared Sub CleanUp()
        For Each run As ProgramRun In started
            If Not run.program.HasExited Then
                run.program.Kill()
                run.program.WaitForExit()
            End If
            Directory.Delete(run.Folder, True)
        Next
        started.Clear()
    End Sub

    ''' <summary>The value of KEY=value in the result file.</summary>
    Friend Function Value(key As String) As String
        Dim found As Match = Regex.Match(Result, "^" & Regex.Escape(key) & "=(.*?)\r?$", RegexOptions.Multiline)
        Assert.IsTrue(found.Success, "No " & key & " in the result: " & Result)
        Return found.Groups(1).Value
    End Function
End Class
