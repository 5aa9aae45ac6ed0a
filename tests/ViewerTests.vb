Imports System.IO

''' <summary>
''' The viewer's features, driven through Form1's own controls and handlers.
''' </summary>
<Trait("Category", "Viewer")>
Public Class ViewerTests
    ''' <summary>
    ''' The letter after the first underscore, D or U, is the category the filter reads.
    ''' </summary>
    Const Distress As String = "261215120000_D_POR_0001_01.txt"
    Const Urgency As String = "261215120500_U_POR_0002_01.txt"

    <Fact>
    Sub StartRestoresTheSettingsAndScansNothingWithoutAFolder()
        ' The empty base means no folder is scanned. lblDir keeps its designer text, and the
        ' stored threshold 2 comes back as the selected list item "2".
        Using f = Open("", thresh:=2, distress:=False, safety:=False, ftp:=True)
            Assert.Equal("INMARSAT Alert and Message Filter ver 1.0", f.Text)
            Assert.Equal({False, True, True, False, True}, {f.chkDistress.Checked, f.chkSar.Checked, f.chkUrgency.Checked, f.chkSafety.Checked, f.chkFTP.Checked})
            Assert.Equal("2", f.ListBox1.SelectedItem)
            Assert.Equal("", f.txtSelectedFolder.Text)
            Assert.Equal("Label1", f.lblDir.Text)
        End Using
    End Sub

    <Fact>
    Sub BrowsePutsTheChosenFolderInTheBoxAndScansIt()
        Dim base = NewBase()
        Msg(base, Distress, "MAYDAY")
        Using f = Open("")
            Browse(f, base)
            Assert.Equal(base, f.txtSelectedFolder.Text)
            Assert.Equal(Distress, f.DataGridView1.Rows(0).Cells(1).Value)
            Assert.Contains("MAYDAY", f.txtAlerts.Text)
        End Using
    End Sub

    <Fact>
    Sub ScanListsTodaysMessagesOldestFirstAndRebuildsWhenTheCountChanges()
        Dim base = NewBase()
        Msg(base, Urgency, "PAN PAN [Missing Part  1] [Missing Part  2]", 5)
        Msg(base, Distress, "MAYDAY", 10)
        ' old.txt sits in the base folder rather than in the day folder, so it must not be listed.
        File.WriteAllText(Path.Combine(base, "old.txt"), "not today's")
        Using f = Open(base)
            ' lblDir joins the base and the UTC day folder with forward slashes.
            Assert.Equal(base & "/" & Date.UtcNow.ToString("yyyyMMdd") & "/", f.lblDir.Text)
            Dim info = New FileInfo(Path.Combine(DayDir(base), Urgency))
            ' Row 1 is the urgency file because it is newer, 5 minutes old against 10. Its cells
            ' hold the position counted from 0, the name, the marker count 2, the size in bytes
            ' and the creation time as text.
            Dim row = f.DataGridView1.Rows(1).Cells
            Assert.Equal({"1", Urgency, "2", info.Length.ToString, info.CreationTime.ToString},
                         {row(0).Value, row(1).Value, row(2).Value.ToString, row(3).Value, row(4).Value})
            Assert.Equal(Distress, f.DataGridView1.Rows(0).Cells(1).Value)

            Msg(base, "261215121000_S_POR_0003_01.txt", "SECURITE")
            ' The third file raises the count, so the tick rebuilds and the newest file lands
            ' last.
            Tick(f)
            Assert.Equal("261215121000_S_POR_0003_01.txt", f.DataGridView1.Rows(2).Cells(1).Value)
        End Using
    End Sub

    <Fact>
    Sub FilterShowsTheCheckedCategoriesWithinTheThresholdOnce()
        Dim base = NewBase()
        Msg(base, Distress, "MAYDAY", 10)
        Msg(base, "261215120100_D_POR_0001_02.txt", "MAYDAY COPY", 9)
        Msg(base, "261215120200_D_POR_0004_01.txt", "MAYDAY [Missing Part  1] [Missing Part  2]", 8)
        Msg(base, "261215120300_S_SAR_0005_01.txt", "SAR", 7)
        Msg(base, "261215120400_S_POR_0006_01.txt", "SECURITE", 6)
        ' MAYDAY COPY has the same key as MAYDAY and is dropped, and 0004 has two markers, over
        ' the threshold of 1. The S_SAR file shows as SAR although safety is unchecked, while
        ' plain SECURITE stays hidden.
        Using f = Open(base, thresh:=1, safety:=False)
            Assert.Equal("MAYDAY" & vbCrLf & Plus & vbCrLf & "SAR" & vbCrLf & Plus & vbCrLf, f.txtAlerts.Text)
        End Using
    End Sub

    <Fact>
    Sub ACheckBoxChangeMakesTheNextScanRefilter()
        Dim base = NewBase()
        Msg(base, Urgency, "PAN PAN")
        Using f = Open(base, urgency:=False)
            Assert.Equal("", f.txtAlerts.Text)
            ' Checking the box alone shows nothing new; the refilter waits for the next scan.
            f.chkUrgency.Checked = True
            Tick(f)
            Assert.Contains("PAN PAN", f.txtAlerts.Text)
        End Using
    End Sub

    <Fact>
    Sub AClickedRowShowsOneMessageUntilResumeAuto()
        Dim base = NewBase()
        ' The clicked view drops the blank line and ends with CRLF, while the rebuilt list after
        ' Resume Auto keeps the blank line.
        Msg(base, Distress, "MAYDAY" & vbCrLf & vbCrLf & "POSITION")
        Using f = Open(base)
            f.DataGridView1.CurrentCell = f.DataGridView1.Rows(0).Cells(1)
            Raise(f.DataGridView1, "OnCellClick", New DataGridViewCellEventArgs(1, 0))
            Assert.Equal("MAYDAY" & vbCrLf & "POSITION" & vbCrLf, f.txtAlerts.Text)
            Assert.False(f.Timer1.Enabled)
            Assert.True(f.cmdResumeAuto.Visible)

            ' Resume Auto clears the text and restarts the timer; the messages return only at the
            ' next tick.
            f.cmdResumeAuto.PerformClick()
            Assert.Equal("", f.txtAlerts.Text)
            Assert.False(f.cmdResumeAuto.Visible)
            Assert.True(f.Timer1.Enabled)
            Tick(f)
            Assert.StartsWith("MAYDAY" & vbCrLf & vbCrLf & "POSITION", f.txtAlerts.Text)

            ' A row whose file is gone shows the error.
            File.Delete(Path.Combine(DayDir(base), Distress))
            f.DataGridView1.CurrentCell = f.DataGridView1.Rows(0).Cells(1)
            Raise(f.DataGridView1, "OnCellClick", New DataGridViewCellEventArgs(1, 0))
            Assert.Contains(Distress, f.ToolStripStatusLabel1.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The status bar names the missing day folder in full.
    ''' </summary>
    <Fact>
    Sub AMissingDayFolderShowsTheErrorInTheStatusBar()
        Dim base = NewBase(withDay:=False)
        Using f = Open(base)
            Assert.Contains(DayDir(base), f.ToolStripStatusLabel1.Text)
        End Using
    End Sub

    <Fact>
    Sub ClosingTheWindowKeepsTheSettingsForTheNextStart()
        Dim base = NewBase()
        ' Opening with defaults first stores distress checked, threshold 0 and no folder, so the
        ' values asserted later can only come from closing the window.
        Open("", thresh:=0).Dispose()
        Dim change As New Timer() With {.Interval = 300}
        ' The timer fires once Application.Run has shown the main form, changes three controls and
        ' closes the form, which ends Run.
        AddHandler change.Tick, Sub()
                                    change.Stop()
                                    Dim main = InmarsatAlert.My.MyProject.Forms.Form1
                                    main.chkDistress.Checked = False
                                    main.ListBox1.SelectedIndex = 3
                                    main.txtSelectedFolder.Text = base
                                    main.Close()
                                End Sub
        change.Start()
        InmarsatAlert.My.MyProject.Application.Run(New String() {})

        ' Reload replaces the in-memory settings with the stored ones, so the new form shows only
        ' what closing saved.
        InmarsatAlert.My.MySettings.Default.Reload()
        Using f As New Form1()
            f.Show()
            Assert.False(f.chkDistress.Checked)
            Assert.Equal(3, f.ListBox1.SelectedIndex)
            Assert.Equal(base, f.txtSelectedFolder.Text)
        End Using
    End Sub
End Class
