' Runs the program in a fresh folder, with and without the modem stand-in.
Public Class ProgramTests

    Private Function Run(folder As String) As String
        IO.File.Copy(AppContext.BaseDirectory & "72x28.bmp", folder & "/c:\72x28.bmp")
        Dim out As New IO.StringWriter
        Console.SetOut(out)
        IO.Directory.SetCurrentDirectory(folder)
        Reflection.Assembly.Load("ConsoleAppGSM").EntryPoint.Invoke(Nothing, Nothing)
        Return out.ToString()
    End Function

    <Fact>
    Public Sub SendsThePictureThroughTheModem()
        Dim folder = IO.Directory.CreateTempSubdirectory().FullName
        Dim modem = Process.Start(New ProcessStartInfo("python3", AppContext.BaseDirectory & "modem.py") With {.WorkingDirectory = folder})
        Try
            Do Until IO.File.Exists(folder & "/COM1")
                Threading.Thread.Sleep(50)
            Loop
            Assert.Contains("Your message was delivered successfully", Run(folder))
        Finally
            modem.Kill()
        End Try
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(folder & "/C:\SMSLog.txt"), "AT\+CMGS=\d+\s+>\s+0041000B911316325476F80004..0B0504158A").Count)
    End Sub

    <Fact>
    Public Sub ReportsTheErrorWithoutAModem()
        Assert.Contains("Sending message failed, Error code = 1 ( Device can't be opened )", Run(IO.Directory.CreateTempSubdirectory().FullName))
    End Sub

End Class
