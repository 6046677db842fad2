Imports System.Runtime.InteropServices

''' <summary>
''' Runs the built AverageEasyWebWriter.exe with mono as the README's start command does (the tests'
''' environment and Xvfb display), with the Siscomex Web stand-in running, and works its windows as a
''' user would: Return on dialogs, a click on the send button, and closing the main window.
''' </summary>
Public Class ProgramRun
    Implements IDisposable

    Public Const Key As String = "TEST_KEY_PLACEHOLDER"
    Public Shared ReadOnly Exe As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
        "..", "..", "..", "..", "001_AverageEasyWebWriter", "src", "bin", "Debug", "net48", "AverageEasyWebWriter.exe"))
    Private ReadOnly _process As Process
    Public ReadOnly Titles As New HashSet(Of String)

    Public Sub New(argument As String)
        SiscomexWeb.Server.Start(SiscomexWeb.Server.DefaultPort)
        _process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}""", Exe, argument)) With {
            .UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(Exe)})
    End Sub

    Private Shared Function Xdotool(arguments As String) As String()
        Dim tool As Process = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = tool.StandardOutput.ReadToEnd()
        tool.WaitForExit()
        Return output.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function Windows(name As String) As String()
        Return Xdotool(String.Format("search --onlyvisible --name ""{0}""", name))
    End Function

    ''' <summary>Waits for a visible window whose name matches, noting the main window's titles meanwhile.</summary>
    Public Function WaitFor(name As String) As String
        Dim limit As Date = Now.AddSeconds(90)
        Do
            For Each id As String In Windows("^Easy WebWriter")
                Titles.UnionWith(Xdotool("getwindowname " & id))
            Next
            Dim found As String() = Windows(name)
            If found.Length > 0 Then Return found(0)
            If _process.HasExited OrElse Now > limit Then Throw New TimeoutException("No window " & name)
            Threading.Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Answers the message box or dialog that is open with Return, and waits until it is gone.</summary>
    Public Sub PressReturn()
        WaitFor("^OK$")
        Xdotool("key Return")
        While Windows("^OK$").Length > 0 AndAlso Not _process.HasExited
            Threading.Thread.Sleep(200)
        End While
    End Sub

    Public Sub ClickSend()
        Xdotool(String.Format("mousemove --window {0} 20 10 click 1", WaitFor("^Enviar para Analise$")))
    End Sub

    ''' <summary>Waits for the program to end, and checks that it ended without a fault (exit code 0).</summary>
    Public Function Exited() As Boolean
        If Not _process.WaitForExit(30000) Then Return False
        Assert.Equal(0, _process.ExitCode)
        Return True
    End Function

    ''' <summary>Closes the main window as a window manager does, with a WM_DELETE_WINDOW message.</summary>
    Public Sub Close()
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        For Each id As String In Windows("^Easy WebWriter")
            Dim message(23) As Long
            message(0) = 33
            message(4) = CLng(id)
            message(5) = XInternAtom(display, "WM_PROTOCOLS", False).ToInt64()
            message(6) = 32
            message(7) = XInternAtom(display, "WM_DELETE_WINDOW", False).ToInt64()
            XSendEvent(display, New IntPtr(CLng(id)), False, IntPtr.Zero, message)
        Next
        XCloseDisplay(display)
        Assert.True(Exited())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _process.HasExited Then _process.Kill()
    End Sub

    <DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XSendEvent(display As IntPtr, window As IntPtr, propagate As Boolean, mask As IntPtr, message As Long()) As Integer
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function

End Class
