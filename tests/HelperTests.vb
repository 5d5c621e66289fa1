Imports System.IO
Imports Xunit

Public Class HelperTests
    ' Starts the built helper as the README does; the stand-in window prints "<hWnd> <dwData> <text>" a message.
    Private Shared Function RunHelper(ByVal args As String) As String
        Dim info As New ProcessStartInfo("mono", "tbWCRHelper.exe " & args)
        info.WorkingDirectory = WCHelper.AppFolder
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using p As Process = Process.Start(info)
            Assert.True(p.WaitForExit(60000))
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    Private Shared Function TwoFiles() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "a.db"), "abc")
        File.WriteAllText(Path.Combine(folder, "b.db"), "hello")
        Return folder
    End Function

    <Fact>
    Public Sub FindsDataAndHandsItToTheParentWindow()
        Dim output As String = RunHelper("77 " & TwoFiles())
        Assert.Contains("77 1 a.db" & vbLf & "77 2 50" & vbLf & "77 1 b.db" & vbLf & "77 2 100", output)
        Assert.Contains("77 3 can't read the folder /no/such/folder", RunHelper("77 /no/such/folder"))
    End Sub

    <Fact>
    Public Sub RecoversTablesAndHandsTheResultsToTheParentWindow()
        Assert.Contains("78 1 a.db 3" & vbLf & "78 2 50" & vbLf & "78 1 b.db 5" & vbLf & "78 2 100", RunHelper("78 qq " & TwoFiles()))
    End Sub

    <Fact>
    Public Sub FailedStartIsLoggedAndTheHelperEnds()
        File.Delete(Path.Combine(WCHelper.ExceptionFolder, "Exception.log"))
        RunHelper("")
        Assert.Contains("WeChatHelperMain_Load", File.ReadAllText(Path.Combine(WCHelper.ExceptionFolder, "Exception.log")))
    End Sub

    <Fact>
    Public Sub LogsWriteTheirText()
        WCHelper.Log("a log line")
        WCHelper.LogException("an exception line", "LogsWriteTheirText")
        Assert.Contains("a log line", File.ReadAllText(Path.Combine(WCHelper.AppFolder, "Log.txt")))
        Assert.Contains("LogsWriteTheirText" & vbTab & "an exception line", File.ReadAllText(Path.Combine(WCHelper.ExceptionFolder, "Exception.log")))
    End Sub

    <Fact>
    Public Sub WaitSecondsWaitsAtLeastTheTimeAsked()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        WCHelper.WaitSeconds(0.5)
        Assert.True(watch.ElapsedMilliseconds >= 500)
    End Sub

    <Fact>
    Public Sub LstIllegalASCIIHoldsControlCharactersButTabAndLineBreaks()
        Assert.Contains(Chr(0), WCHelper.LstIllegalASCII)
        Assert.Contains(Chr(31), WCHelper.LstIllegalASCII)
        Assert.DoesNotContain(vbTab(0), WCHelper.LstIllegalASCII)
        Assert.DoesNotContain(vbLf(0), WCHelper.LstIllegalASCII)
        Assert.DoesNotContain(vbCr(0), WCHelper.LstIllegalASCII)
    End Sub
End Class
