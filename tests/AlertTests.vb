Imports System.IO

<Trait("Category", "Viewer")>
Public Class AlertTests

    <Fact>
    Sub NewDistressMessagesAreSpokenOnceAndAtMostOnceIn120Seconds()
        Dim base = NewBase()
        Msg(base, "261215120000_D_POR_0001_01.txt", "MAYDAY")
        Dim said As New StringWriter()
        Dim console = System.Console.Out
        System.Console.SetOut(said)
        Try
            Using f = Open(base)
                Assert.Equal("Distress message received." & Environment.NewLine, said.ToString)
                Msg(base, "261215120500_D_POR_0002_01.txt", "MAYDAY RELAY")
                ' The last alert's time is kept in whole seconds; a rescan within the same rounded
                ' second reads as a new day.
                Threading.Thread.Sleep(1000)
                Tick(f)
                Assert.Contains("MAYDAY RELAY", f.txtAlerts.Text)
                ' 121 s on, a file of another kind brings no distress message that was not seen.
                SetField(f, "lngLastAnnc", CLng(Date.Now.TimeOfDay.TotalSeconds) - 121)
                Msg(base, "261215121000_S_POR_0003_01.txt", "SECURITE")
                Tick(f)
                Assert.Contains("SECURITE", f.txtAlerts.Text)
            End Using
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.Equal("Distress message received." & Environment.NewLine, said.ToString)
    End Sub
End Class
