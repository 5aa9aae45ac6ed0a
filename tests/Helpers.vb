Imports System.IO
Imports System.Reflection

' Forms share one settings object and one display, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    Public Const Plus As String = "+++++++++++++++++++++++++++++++++"

    ''' <summary>
    ''' A new base folder in the temp folder, with today's UTC day folder in it unless withDay is False.
    ''' </summary>
    Function NewBase(Optional withDay As Boolean = True) As String
        Dim base = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(If(withDay, DayDir(base), base))
        Return base
    End Function

    Function DayDir(base As String) As String
        Return Path.Combine(base, Date.UtcNow.ToString("yyyyMMdd"))
    End Function

    ''' <summary>
    ''' Writes a message file into today's folder, last written minutesOld minutes ago.
    ''' </summary>
    Sub Msg(base As String, name As String, text As String, Optional minutesOld As Integer = 0)
        Dim file = Path.Combine(DayDir(base), name)
        IO.File.WriteAllText(file, text)
        IO.File.SetLastWriteTime(file, Date.Now.AddMinutes(-minutesOld))
    End Sub

    ''' <summary>
    ''' Stores the settings that Form1_Load reads, then shows a new Form1 so that the load runs.
    ''' </summary>
    Function Open(base As String, Optional thresh As Integer = 0, Optional distress As Boolean = True, Optional sar As Boolean = True,
                  Optional urgency As Boolean = True, Optional safety As Boolean = True, Optional ftp As Boolean = False) As Form1
        Dim settings = InmarsatAlert.My.MySettings.Default
        settings.BaseDir = base
        settings.MissThresh = thresh
        settings.chkDistress = distress
        settings.chkSAR = sar
        settings.chkUrgency = urgency
        settings.chkSafety = safety
        settings.chkFTP = ftp
        Dim f As New Form1()
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Calls a component's protected On... method, so that its event reaches the form's handler.
    ''' </summary>
    Sub Raise(target As Object, onMethod As String, e As EventArgs)
        target.GetType().GetMethod(onMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {e})
    End Sub

    Sub Tick(f As Form1)
        Raise(f.Timer1, "OnTick", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Chooses folder in the Browse dialog.
    ''' </summary>
    Sub Browse(f As Form1, folder As String)
        PressOk()
        f.FolderBrowserDialog1.SelectedPath = folder
        f.cmdBrowse.PerformClick()
    End Sub

    ''' <summary>
    ''' A timer presses OK once the next dialog or message box is open.
    ''' </summary>
    Sub PressOk()
        Dim answer As New Timer() With {.Interval = 300}
        AddHandler answer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.AcceptButton IsNot Nothing)
                                    If dialog IsNot Nothing Then
                                        answer.Stop()
                                        dialog.AcceptButton.PerformClick()
                                    End If
                                End Sub
        answer.Start()
    End Sub

    Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Keeps the form's messages flowing until done() is true or 20 s have passed.
    ''' </summary>
    Function WaitFor(done As Func(Of Boolean)) As Boolean
        Dim limit = Date.Now.AddSeconds(20)
        Do Until done() OrElse Date.Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Return done()
    End Function
End Module
