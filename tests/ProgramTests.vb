''' <summary>The program's jobs, run as a user runs them; each test reads what the real program wrote.</summary>
Public Class ProgramTests

    ''' <summary>
    ''' Deletes the .OK and .ERR results left by any earlier run, so each test reads only what its
    ''' own run wrote; File.Delete does nothing when a file is absent.
    ''' </summary>
    Private Shared Function Request(name As String) As String
        Dim path As String = RequestFile.TempPath(name & ".txt")
        File.Delete(IO.Path.ChangeExtension(path, ".OK"))
        File.Delete(IO.Path.ChangeExtension(path, ".ERR"))
        Return path
    End Function

    Private Shared Function Result(request As String, extension As String) As String()
        ' Results are read as ISO-8859-1 (code page 28591), one byte per character, so the
        ' expected texts with Á or Ç only match if the program writes them in that encoding.
        Return File.ReadAllLines(Path.ChangeExtension(request, extension), Text.Encoding.GetEncoding(28591))
    End Function

    ''' <summary>Runs an Insert, optionally sends the act for analysis, closes the window, and returns the .OK lines.</summary>
    Private Shared Function Insert(idPedido As String, ncm As String, send As Boolean) As String()
        Dim file As String = RequestFile.Insert(Request(idPedido), idPedido, ncm)
        ' The program takes one argument: the request path and the key joined by a comma.
        Using run As New ProgramRun(file & "," & ProgramRun.Key)
            ' The first Return answers the dialog that follows the job; with send set, the send
            ' button is clicked and its own dialog answered before the window is closed.
            run.PressReturn()
            If send Then
                run.ClickSend()
                run.PressReturn()
            End If
            run.Close()
        End Using
        ' Read only after Close has waited for the process to exit, so the file is complete.
        Return Result(file, ".OK")
    End Function

    <Fact>
    Public Sub StartRefusesWrongArgumentsAndKeys()
        Dim file As String = RequestFile.Insert(Request("PEDJ1"), "PEDJ1")
        ' Three refused arguments: no comma at all, a five-character key, and a key of the right
        ' length that validation rejects; each run must show one dialog and end with exit code 0.
        For Each argument As String In {"semvirgula", file & ",12345", file & ",00000-00000-00000-00000"}
            Using run As New ProgramRun(argument)
                run.PressReturn()
                Assert.True(run.Exited())
            End Using
        Next
        ' None of the three runs may leave either result file behind.
        Assert.False(IO.File.Exists(Path.ChangeExtension(file, ".OK")) OrElse IO.File.Exists(Path.ChangeExtension(file, ".ERR")))
    End Sub

    <Fact>
    Public Sub InsertWritesAPrediagnosticBlock()
        Dim lines As String() = Insert("PEDJ2", "84713012", send:=False)
        ' Line one is "PRE", the order id padded so the act starts at column 16, the eleven-digit
        ' act, then 66 spaces; "PREPEDJ2" is 8 characters, followed by 8 spaces.
        Assert.Matches("^PREPEDJ2        " & Today.Year & "\d{7} {66}$", lines(0))
        ' Substring(16, 11) cuts the act number out of that first line.
        Assert.Contains("Ato Concessório " & lines(0).Substring(16, 11) & " registrado em", lines(1))
        ' After the two text lines come one empty line and the end marker, and nothing else.
        Assert.Equal({"", "####eof#####"}, lines.Skip(2))
    End Sub

    <Fact>
    Public Sub InsertWithAMistakeWritesTheWarning()
        ' The warning is expected on the third line of the .OK file rather than in a .ERR file.
        Assert.Equal("NCM 8471301 inválida: a NCM deve ter 8 dígitos.", Insert("PEDJ2W", "8471301", send:=False)(2))
    End Sub

    <Fact>
    Public Sub SendForAnalysisWritesACompleteBlock()
        Dim lines As String() = Insert("PEDJ3", "84713012", send:=True)
        ' A send writes a "CPL" block instead of "PRE", keeping the same 16-character prefix.
        Assert.Equal("CPLPEDJ3        ", lines(0).Substring(0, 16))
        ' From column 27, just after the act: the registration date and the validity date as
        ' yyyyMMdd, then the status EM ANÁLISE, all run together.
        Assert.Equal(Today.ToString("yyyyMMdd") & Today.AddYears(1).ToString("yyyyMMdd") & "EM ANÁLISE", lines(0).Substring(27).TrimEnd())
    End Sub

    <Fact>
    Public Sub PostponeMovesTheValidityOneYear()
        Dim numero As String = Register(New WebBrowser(), "PEDJ4").NumeroAto
        Dim file As String = RequestFile.Write(Request("PEDJ4P"), RequestFile.Ped("PEDJ4", numero, "P"))
        Using run As New ProgramRun(file & "," & ProgramRun.Key)
            run.PressReturn()
            run.Close()
        End Using
        ' The first 43 characters are 16 of prefix, 11 of act and 8 for each date; 16 + 11 + 8 + 8
        ' = 43.
        Assert.Equal("PSTPEDJ4        " & numero & Today.ToString("yyyyMMdd") & Today.AddYears(2).ToString("yyyyMMdd"), Result(file, ".OK")(0).Substring(0, 43))
    End Sub

    <Fact>
    Public Sub ConsultWritesTheStatusAtOnce()
        Dim numero As String = Register(New WebBrowser(), "PEDJ5").NumeroAto
        Dim status As String = "STSPEDJ5        " & numero & Today.ToString("yyyyMMdd") & Today.AddYears(1).ToString("yyyyMMdd") & "EM ELABORAÇÃO"
        ' TrimEnd drops the padding that follows the status.
        Assert.Equal(status, Consult(numero)(0).TrimEnd())
        Assert.Equal("Ato Concessório 20009999999 não encontrado.", Consult("20009999999")(2))

        ' The script read from a PathScript setting in the form of a network path: "\\" and its full path with backslashes.
        Dim config As String = ProgramRun.Exe & ".config"
        ' The config text is kept so the Finally block can restore it whatever the assertion does.
        Dim original As String = IO.File.ReadAllText(config)
        ' Inserted straight after the opening tag, because a .NET config file needs configSections
        ' as the first child of configuration.
        IO.File.WriteAllText(config, original.Replace("<configuration>", "<configuration>" &
            <configSections><sectionGroup name="applicationSettings" type="System.Configuration.ApplicationSettingsGroup, System">
                <section name="Average.EasyWebWriter.My.MySettings" type="System.Configuration.ClientSettingsSection, System"/>
            </sectionGroup></configSections>.ToString() &
            <applicationSettings><Average.EasyWebWriter.My.MySettings><setting name="PathScript" serializeAs="String">
                <value><%= "\" & Path.Combine(Path.GetDirectoryName(ProgramRun.Exe), "XML_Navigation.xml").Replace("/", "\") %></value>
            </setting></Average.EasyWebWriter.My.MySettings></applicationSettings>.ToString()))
        Try
            ' The same expected line as with the default script location shows that the
            ' network-style PathScript is read.
            Assert.Equal(status, Consult(numero)(0).TrimEnd())
        Finally
            IO.File.WriteAllText(config, original)
        End Try
    End Sub

    ''' <summary>Runs a status query of this act and returns the .OK lines, written before the window closes.</summary>
    Private Shared Function Consult(numero As String) As String()
        ' Every consult reuses the request file PEDJ5C, and Request clears its old results each
        ' time.
        Dim file As String = RequestFile.Write(Request("PEDJ5C"), RequestFile.Ped("PEDJ5", numero, "C"))
        Using run As New ProgramRun(file & "," & ProgramRun.Key)
            run.PressReturn()
            ' Polls for up to ten seconds, every 100 ms; if the end marker never appears, the
            ' lines read are whatever is there and the assertions fail.
            Dim limit As Date = Now.AddSeconds(10)
            ' The file exists from its opening on: wait for the end of its block.
            While Not (IO.File.Exists(Path.ChangeExtension(file, ".OK")) AndAlso IO.File.ReadAllText(Path.ChangeExtension(file, ".OK")).Contains("####eof#####")) AndAlso Now < limit
                Threading.Thread.Sleep(100)
            End While
            ' Read before Close, since this test checks that the status is written while the
            ' window is still open.
            Dim lines As String() = Result(file, ".OK")
            run.Close()
            Return lines
        End Using
    End Function

    <Fact>
    Public Sub FailureWritesAnEmptyErrAndShowsTheError()
        ' The third argument adds one more record to the request; with it, the test expects the
        ' job to fail and open a window named Erro.
        Dim file As String = RequestFile.Write(Request("PEDJ6"), RequestFile.Ped("PEDJ6", "", "I"), "CAP12345678000195SNXX")
        Using run As New ProgramRun(file & "," & ProgramRun.Key)
            run.WaitFor("^Erro$")
            ' Checked while the error window is still open: the .ERR file must already exist and
            ' be empty, since ReadAllLines throws when the file is missing.
            Assert.Empty(Result(file, ".ERR"))
            run.PressReturn()
            run.Close()
        End Using
        ' A failed job writes no .OK file at all.
        Assert.False(IO.File.Exists(Path.ChangeExtension(file, ".OK")))
    End Sub

    <Fact>
    Public Sub TitleShowsTheVersionAndThePageAddress()
        Dim file As String = RequestFile.Write(Request("PEDJ7"), RequestFile.Ped("PEDJ7", "20260000001", "S"))
        Using run As New ProgramRun(file & "," & ProgramRun.Key)
            ' Titles only fills inside WaitFor, so this wait also gathers the titles the main
            ' window shows before the dialog appears.
            run.WaitFor("^OK$")
            Assert.Contains(run.Titles, Function(title) title.StartsWith("Easy WebWriter Drawback - Ver: 1.00 - http://localhost:8088/"))
        End Using
    End Sub

End Class
