Imports System.IO

''' <summary>
''' The rules that the scan and the filter rest on.
''' </summary>
<Trait("Category", "Viewer")>
Public Class RuleTests

    <Fact>
    Sub TheThresholdIsInclusiveCountsOnlyTheExactMarkerAndARejectedCopyLeavesItsKeyFree()
        Dim base = NewBase()
        ' The counted marker has two spaces before the digit.
        Msg(base, "261215120000_D_POR_0001_01.txt", "ONE [Missing Part  1]", 10)
        Msg(base, "261215120100_D_POR_0002_01.txt", "TWO [Missing Part  1][Missing Part  2]", 9)
        Msg(base, "261215120200_D_POR_0003_01.txt", "LOOSE [Missing Part 1] [Missing data]", 8)
        Msg(base, "261215120300_D_POR_0002_02.txt", "TWO AGAIN", 7)
        ' Column 2 shows ONE with 1 marker, which passes the inclusive threshold of 1, TWO with 2,
        ' which is left out, and LOOSE with 0, since its single-space marker and "[Missing data]"
        ' are not counted. TWO AGAIN has the same key as the rejected TWO and is still shown.
        Using f = Open(base, thresh:=1)
            Assert.Equal({"1", "2", "0"}, {0, 1, 2}.Select(Function(row) f.DataGridView1.Rows(row).Cells(2).Value.ToString))
            Assert.Equal("ONE [Missing Part  1]" & vbCrLf & Plus & vbCrLf & "LOOSE [Missing Part 1] [Missing data]" & vbCrLf & Plus & vbCrLf &
                         "TWO AGAIN" & vbCrLf & Plus & vbCrLf, f.txtAlerts.Text)
        End Using
    End Sub

    <Fact>
    Sub TheCategoryComesFromTheFileName()
        Dim base = NewBase()
        Msg(base, "261215120000_U_SAR_0001_01.txt", "U-SAR", 10)
        Msg(base, "261215120100_S_SAR_0002_01.txt", "S-SAR", 9)
        Msg(base, "261215120200_D_S_SAR_03_01.txt", "D-SAR", 8)
        Msg(base, "X_D_1.txt", "SHORT NAME", 7)
        Using f = Open(base, distress:=False, urgency:=False, safety:=False)
            Assert.Equal("U-SAR" & vbCrLf & Plus & vbCrLf & "S-SAR" & vbCrLf & Plus & vbCrLf & "D-SAR" & vbCrLf & Plus & vbCrLf, f.txtAlerts.Text)
        End Using
        ' Nothing shows with only urgency and safety checked, so the U_SAR and S_SAR names count
        ' as SAR alone.
        Using f = Open(base, distress:=False, sar:=False)
            Assert.Equal("", f.txtAlerts.Text)
        End Using
        ' With distress alone, D-SAR shows, so that name counts as both distress and SAR.
        ' X_D_1.txt is listed in the grid but passes no filter.
        Using f = Open(base, sar:=False, urgency:=False, safety:=False)
            Assert.Equal("D-SAR" & vbCrLf & Plus & vbCrLf, f.txtAlerts.Text)
            Assert.Equal("X_D_1.txt", f.DataGridView1.Rows(3).Cells(1).Value)
        End Using
    End Sub

    <Fact>
    Sub ARescanRebuildsOnlyWhenTheFolderFileCountChanges()
        Dim base = NewBase()
        Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY")
        Using f = Open(base)
            ' Rewriting the same file keeps the file count unchanged, so this tick keeps the old
            ' text.
            Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY CHANGED")
            Tick(f)
            Assert.DoesNotContain("CHANGED", f.txtAlerts.Text)
            ' A second file raises the count, and the next tick rebuilds from the files' current
            ' content.
            File.WriteAllText(Path.Combine(DayDir(base), "log.dat"), "")
            Tick(f)
            Assert.Contains("MAYDAY CHANGED", f.txtAlerts.Text)
        End Using
    End Sub
End Class
