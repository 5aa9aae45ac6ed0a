Imports System.IO

''' <summary>
''' Owner mode. Runs with USER=alice and the FTP server of the README, whose folder FTP_ROOT names.
''' </summary>
<Trait("Category", "Owner")>
Public Class OwnerTests
    ''' <summary>
    ''' Remote is the server-side folder where uploads land. Path.Combine throws when FTP_ROOT is
    ''' unset, so every test in this class fails at construction without it.
    ''' </summary>
    ReadOnly Remote As String = Path.Combine(Environment.GetEnvironmentVariable("FTP_ROOT"), "web", "inmarsat")
    ReadOnly NL As String = Environment.NewLine

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty working folder
    ''' and its own copy of no_msgs.txt, taken from the test output folder.
    ''' </summary>
    Sub New()
        ' c:/WinSTD-C-demo/FTP/ is relative to the working folder here.
        Environment.CurrentDirectory = NewBase(withDay:=False)
        ' File.Copy needs the target folder to exist, and it throws if the target file already
        ' exists, which the fresh working folder rules out.
        Directory.CreateDirectory("c:/WinSTD-C-demo/FTP")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "no_msgs.txt"), "c:/WinSTD-C-demo/FTP/no_msgs.txt")
    End Sub

    ''' <summary>
    ''' Reads a local category file that the form writes; for example, Local("sar") reads
    ''' inmarsat_sar.txt.
    ''' </summary>
    Function Local(category As String) As String
        Return File.ReadAllText("c:/WinSTD-C-demo/FTP/inmarsat_" & category & ".txt")
    End Function

    <Fact>
    Sub EachCategoryFileHoldsTheAcceptedMessagesOfItsCategory()
        Dim base = NewBase()
        ' The ages of 10 down to 7 minutes fix the order of the four messages. Urgency is
        ' unchecked in the viewer, yet PAN PAN is still expected in the urgency file, so the
        ' category files do not follow the check boxes.
        Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY", 10)
        Msg(base, "261215120100_U_SAR_0002_01.txt", "SAR", 9)
        Msg(base, "261215120200_U_POR_0003_01.txt", "PAN PAN", 8)
        Msg(base, "261215120300_S_POR_0004_01.txt", "SECURITE", 7)
        Using f = Open(base, urgency:=False)
            Msg(base, "261215120400_D_POR_0005_01.txt", "MAYDAY RELAY")
            Tick(f)
        End Using
        ' Each entry is a newline, the text, a newline, the Plus line and a blank line. The
        ' message that arrived after load is appended after the first entry.
        Assert.Equal(NL & "MAYDAY" & NL & Plus & NL & NL & "MAYDAY RELAY" & NL & Plus & NL & NL, Local("distress"))
        Assert.Equal(NL & "SAR" & NL & Plus & NL & NL, Local("sar"))
        Assert.Equal(NL & "PAN PAN" & NL & Plus & NL & NL, Local("urgency"))
        Assert.Equal(NL & "SECURITE" & NL & Plus & NL & NL, Local("safety"))
    End Sub

    <Fact>
    Sub AGrownDistressCountIsUploadedWithTheUpdateLineFirst()
        Dim uploaded = Path.Combine(Remote, "inmarsat_distress.txt")
        ' Removing the old remote copy means the later read can only see this test's upload.
        File.Delete(uploaded)
        Dim base = NewBase()
        Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY")
        Using f = Open(base, ftp:=True)
            ' The upload finishes asynchronously, so WaitFor keeps pumping messages. The status
            ' text is the failure message, so a timeout shows the last status.
            Assert.True(WaitFor(Function() f.ToolStripStatusLabel1.Text.StartsWith(" Good Distress FTP at ")), f.ToolStripStatusLabel1.Text)
        End Using
        ' The uploaded copy starts with an update line and then holds the same entries as the
        ' local file.
        Assert.StartsWith("(Last updated at ", File.ReadAllText(uploaded))
        Assert.EndsWith(NL & "MAYDAY" & NL & Plus & NL & NL, File.ReadAllText(uploaded))
    End Sub

    <Fact>
    Sub AfterMidnightTheServerIsPingedAgain()
        Dim uploaded = Path.Combine(Remote, "inmarsat_distress.txt")
        File.Delete(uploaded)
        Dim base = NewBase()
        Using f = Open(base, ftp:=True)
            ' The last ping, late the day before, found no server.
            SetField(f, "sglLastPing", CSng(Date.Now.TimeOfDay.TotalMinutes + 5))
            Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY")
            Tick(f)
            Assert.True(WaitFor(Function() File.Exists(uploaded)), f.ToolStripStatusLabel1.Text)
        End Using
    End Sub

    <Fact>
    Sub ARefusedUploadIsReportedAsAnFTPError()
        Dim base = NewBase()
        Using f = Open(base, ftp:=True)
            ' The upload target is replaced with one that refuses the transfer, and the failure
            ' must reach the status bar.
            SetField(f, "strFTPurl", "ftp://alerts.example:1/")
            Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY")
            Tick(f)
            Assert.True(WaitFor(Function() f.ToolStripStatusLabel1.Text.StartsWith(" FTP error: ")), f.ToolStripStatusLabel1.Text)
        End Using
    End Sub

    <Fact>
    Sub WhileAWorkerIsBusyANewFolderIsScannedAndItsUploadWaitsForTheNextRebuild()
        Dim uploaded = Path.Combine(Remote, "inmarsat_distress.txt")
        Dim base = NewBase()
        Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY")
        Using f = Open(NewBase(), ftp:=True)
            Dim gate As New Threading.ManualResetEvent(False)
            ' This handler is added next to the form's own DoWork handler and keeps the worker
            ' busy until gate.Set.
            AddHandler f.BackgroundWorker1.DoWork, Sub() gate.WaitOne()
            ' The worker is started only to make IsBusy true. Browse then scans the new folder
            ' while the worker is busy.
            f.BackgroundWorker1.RunWorkerAsync("")
            Browse(f, base)
            Assert.Equal("Background worker busy", f.ToolStripStatusLabel1.Text)
            gate.Set()
            Assert.True(WaitFor(Function() Not f.BackgroundWorker1.IsBusy))
            ' The file is deleted only after the worker is free, so its reappearance proves a
            ' fresh upload.
            File.Delete(uploaded)
            ' log.dat changes the day folder's file count, so the next tick rebuilds and uploads.
            Msg(base, "log.dat", "")
            Tick(f)
            Assert.True(WaitFor(Function() File.Exists(uploaded) AndAlso File.ReadAllText(uploaded).Contains("MAYDAY")))
        End Using
    End Sub

    <Fact>
    Sub AMissingDayFolderStopsTheTimerUntilResumeAuto()
        ' During minute 0 of the hour the error is let pass.
        Do While Date.UtcNow.Minute = 0
            Threading.Thread.Sleep(1000)
        Loop
        Dim base = NewBase(withDay:=False)
        ' The error appears while the form loads, so the OK presser must be armed before Open.
        PressOk()
        Using f = Open(base)
            Assert.False(f.Timer1.Enabled)
            Assert.True(f.cmdResumeAuto.Visible)
            ' The folder and a message are created before Resume Auto, so the restarted timer's
            ' next tick finds them.
            Directory.CreateDirectory(DayDir(base))
            Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY")
            f.cmdResumeAuto.PerformClick()
            Assert.True(f.Timer1.Enabled)
            Tick(f)
            Assert.Contains("MAYDAY", f.txtAlerts.Text)
        End Using
    End Sub

    <Fact>
    Sub ANewBaseFolderPutsNoMessagesIntoTheFourRemoteFiles()
        ' Select is lazy, so the seeding loop and the All check each enumerate the same four paths
        ' afresh.
        Dim remoteFiles = {"distress", "sar", "urgency", "safety"}.Select(Function(category) Path.Combine(Remote, "inmarsat_" & category & ".txt"))
        For Each file In remoteFiles
            ' Writing "old" into each file lets the wait tell a new upload from leftover content.
            IO.File.WriteAllText(file, "old")
        Next
        ' The expected content is the no_msgs.txt copied in the constructor.
        Dim noMessages = File.ReadAllText("c:/WinSTD-C-demo/FTP/no_msgs.txt")
        Using f = Open(NewBase(), ftp:=True)
            Browse(f, NewBase())
            Assert.True(WaitFor(Function() remoteFiles.All(Function(file) IO.File.ReadAllText(file) = noMessages)))
        End Using
    End Sub
End Class
