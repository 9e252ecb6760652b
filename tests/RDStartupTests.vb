' Each test starts the built starter under mono, as a user does, and reads what it logs.
Public Class RDStartupTests
    ' Folder of the last start, which holds its trace
    Private mFolder As String

    ''' <summary>
    ''' Starts the built starter in a temp folder of its own, with the appSettings iSettings (the
    ''' shipped ones where Nothing) and the logon system iSystem of server version iVersion. Reads
    ''' its output until a line holds iUntil, or until it ends where iUntil is Nothing, then ends it.
    ''' Without iDisplay it starts with no DISPLAY, so that no window can be made.
    ''' </summary>
    Private Function Start(ByVal iSettings As String, ByVal iSystem As String, ByVal iVersion As String, ByVal iUntil As String, Optional ByVal iDisplay As Boolean = True) As String
        Dim mBuild As String = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "src", "bin", "Debug", "net48")
        mFolder = Directory.CreateTempSubdirectory().FullName
        For Each mFile In Directory.GetFiles(mBuild)
            File.Copy(mFile, Path.Combine(mFolder, Path.GetFileName(mFile)))
        Next
        Dim mExe As String = Path.Combine(mFolder, "com.sap.bi.et.ReportDesigner.RDStarter.exe")
        If iSettings IsNot Nothing Then File.WriteAllText(mExe & ".config", "<configuration><appSettings>" & iSettings & "</appSettings></configuration>")

        Dim mInfo As New ProcessStartInfo("mono", mExe) With {.RedirectStandardOutput = True, .WorkingDirectory = mFolder}
        mInfo.Environment("TMPDIR") = mFolder
        mInfo.Environment("LOGON_SYSTEM") = iSystem
        mInfo.Environment("LOGON_SERVER_VERSION") = iVersion
        If Not iDisplay Then mInfo.Environment.Remove("DISPLAY")
        Dim mOutput As New Text.StringBuilder
        Using mProcess As Process = Process.Start(mInfo)
            Dim mReader As Task = Task.Run(Sub()
                                               Dim mLine As String = mProcess.StandardOutput.ReadLine
                                               Do Until mLine Is Nothing
                                                   mOutput.AppendLine(mLine)
                                                   If iUntil IsNot Nothing AndAlso mLine.Contains(iUntil) Then Return
                                                   mLine = mProcess.StandardOutput.ReadLine
                                               Loop
                                           End Sub)
            Dim mDone As Boolean = mReader.Wait(60000)
            If Not mProcess.HasExited Then mProcess.Kill()
            Assert.True(mDone, "Waited in vain for " & If(iUntil, "the end") & " after:" & Environment.NewLine & mOutput.ToString)
        End Using
        Return mOutput.ToString
    End Function

    <Fact>
    Public Sub OnlineStartHidesTheSplashOnceTheDesignerOpened()
        Dim mOutput As String = Start(Nothing, "Q71", "7010", "Splash screen hidden")
        Assert.Contains("Report Designer Start. Revision:", mOutput)
        Assert.Contains("Connected. System: Q71", mOutput)
        Assert.InRange(mOutput.IndexOf("Splash screen shown"), 0, mOutput.IndexOf("Report Designer opened"))
        Assert.True(mOutput.IndexOf("Report Designer opened") < mOutput.IndexOf("Splash screen hidden"))
        Assert.Contains("Connected. System: Q71", File.ReadAllText(Path.Combine(mFolder, "RD.trc")))
    End Sub

    <Fact>
    Public Sub ServerBelow7000IsRefused()
        Dim mOutput As String = Start(Nothing, "Q71", "350", "7.x or higher")
        Assert.Contains("BW Server version: 350", mOutput)
        Assert.DoesNotContain("Report Designer opened", mOutput)
    End Sub

    <Fact>
    Public Sub FailedLogonEndsWithoutDesigner()
        Assert.DoesNotContain("Report Designer opened", Start(Nothing, "", "", Nothing))
    End Sub

    <Fact>
    Public Sub OfflineOpensTheDesignerWithoutLogon()
        Dim mOutput As String = Start("<add key=""Offline"" value=""true"" />", "", "", "Report Designer opened")
        Assert.Contains("(offline)", mOutput)
        Assert.DoesNotContain("Connected.", mOutput)
    End Sub

    <Fact>
    Public Sub AnalyzerOpensReportKM_TWOCHARTS()
        Assert.Contains("KM_TWOCHARTS", Start("<add key=""Analyzer"" value=""true"" />", "Q71", "7010", "Report Designer opened"))
    End Sub

    <Fact>
    Public Sub SplashscreenFalseShowsNoSplash()
        Assert.DoesNotContain("Splash screen shown", Start("<add key=""Splashscreen"" value=""false"" />", "Q71", "7010", "Report Designer opened"))
    End Sub

    <Fact>
    Public Sub UnhandledErrorIsPushedToTheTrace()
        ' Without a display the splash window throws, and only the registered handlers catch it.
        Start(Nothing, "Q71", "7010", Nothing, False)
        Assert.Contains(File.ReadAllLines(Path.Combine(mFolder, "RD.trc")), Function(iLine) iLine.StartsWith("Error:"))
    End Sub
End Class
