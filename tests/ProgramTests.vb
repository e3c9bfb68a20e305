''' <summary>
''' Runs the ConsoleAppGSM entry point inside a fresh temporary folder made the current directory,
''' capturing its console output; with a modem, python3 runs modem.py in that folder first, and the
''' test waits for a COM1 file there before running.
''' </summary>
Public Class ProgramTests

    Private Function Run(folder As String, Optional picture As String = "72x28.bmp") As String
        ' Where colon and backslash are ordinary filename characters, this makes a file literally
        ' named c:\72x28.bmp inside the folder.
        IO.File.Copy(AppContext.BaseDirectory & picture, folder & "/c:\72x28.bmp")
        Dim out As New IO.StringWriter
        Console.SetOut(out)
        IO.Directory.SetCurrentDirectory(folder)
        Reflection.Assembly.Load("ConsoleAppGSM").EntryPoint.Invoke(Nothing, Nothing)
        Return out.ToString()
    End Function

    <Theory>
    <InlineData("", "Your message was delivered successfully", 3)>
    <InlineData("2", "Error code = 3", 2)>
    Public Sub SendsThePictureThroughTheModem(refused As String, printed As String, parts As Integer)
        Dim folder = IO.Directory.CreateTempSubdirectory().FullName
        Dim modem = Process.Start(New ProcessStartInfo("python3", AppContext.BaseDirectory & "modem.py " & refused) With {.WorkingDirectory = folder})
        Try
            Do Until IO.File.Exists(folder & "/COM1")
                Threading.Thread.Sleep(50)
            Loop
            Assert.Contains(printed, Run(folder))
        Finally
            modem.Kill()
        End Try
        ' Counts CMGS exchanges whose PDU carries 0B (11 digits), the pair-swapped F-padded number
        ' and the 0B0504158A header.
        Assert.Equal(parts, Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(folder & "/C:\SMSLog.txt"), "AT\+CMGS=\d+\s+>\s+0041000B911316325476F80004..0B0504158A").Count)
    End Sub

    <Fact>
    Public Sub ReportsTheErrorWithoutAModem()
        Assert.Contains("Sending message failed, Error code = 1 ( Device can't be opened )", Run(IO.Directory.CreateTempSubdirectory().FullName))
        Assert.Contains("Sending message failed", Run(IO.Directory.CreateTempSubdirectory().FullName, "modem.py"))
    End Sub

End Class
