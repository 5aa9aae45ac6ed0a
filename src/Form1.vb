' Watches a base folder for message text files in a subfolder named for today's UTC date. On each
' 10 s Timer1 tick, checkFiles rebuilds a grid and an alert text view, but only when that folder's
' file count has changed. Each file is classed as distress, SAR, urgency or safety by markers in
' its name. Files with too many missing-part markers, or whose key was already kept, are dropped,
' and new distress messages are spoken aloud. For the owner user, four local category files are
' rebuilt, and a category whose count grew gets a header from addUpdateTime and goes to doFTP,
' which starts that category's BackgroundWorker to upload it. Clicking a grid row pauses the timer
' until Resume Auto clears state, and the filter choices round-trip through My.Settings on load
' and close.
Imports System.Reflection
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.ComponentModel
Imports System.Net.Sockets

Public Class Form1
    ''' <summary>
    ''' Current day folder, built by checkFiles as base path, "/", date, "/"; the trailing slash
    ''' lets a bare file name be appended to it here and in DataGridView1_CellClick.
    ''' </summary>
    Dim strDir As String
    Dim strDTG As String
    Dim intFiles As Integer
    ''' <summary>
    ''' File count of the day folder at the last full rebuild. Setting it to 0 forces the next
    ''' checkFiles call to rebuild, which the checkbox handlers and Resume Auto rely on.
    ''' </summary>
    Dim intOldFileCount As Integer
    ''' <summary>
    ''' Seconds since local midnight at which the last distress alert was spoken; 0 until the first
    ''' one.
    ''' </summary>
    Dim lngLastAnnc As Long
    Dim arFileNames As New List(Of String)()
    Dim arFileDistress As New List(Of String)()
    ''' <summary>
    ''' Keys of messages already kept during the current rebuild, so each key is shown, counted and
    ''' written once.
    ''' </summary>
    Dim arFileDisplay As New List(Of String)()
    ''' <summary>
    ''' Missing-part count per grid row, indexed by the same i as the row.
    ''' </summary>
    Dim intMissingCount(400) As Integer
    ''' <summary>
    ''' Day folder of the previous checkFiles call; when strDir differs, a new day has begun and
    ''' per-day state is reset.
    ''' </summary>
    Dim strOldDir As String
    ''' <summary>
    ''' Distress count seen at the last spoken-alert check; reset each new day so the first distress
    ''' message of the day can be announced.
    ''' </summary>
    Dim intMaxDistress As Integer
    Dim intMaxDisplay As Integer
    ''' <summary>
    ''' Per-category counts at the last started upload, reset each new day, so a category is
    ''' uploaded again only when its count grows past these.
    ''' </summary>
    Dim intOldDistCnt, intOldSarCnt, intOldUrgCnt, intOldSafeCnt As Integer
    Public strPingTarget As String
    ''' <summary>
    ''' Minutes since local midnight of the last real ping, used by fnPingPoll to ping at most once
    ''' a minute.
    ''' </summary>
    Dim sglLastPing As Single
    ''' <summary>
    ''' bServerAlive holds the last reachability result shared by doFTP and fnPingPoll, and
    ''' bServerAliveOld is reused between pings. bFinishStart stays False until Form1_Load has run
    ''' its first scan, which keeps initWebPage from uploading during start-up.
    ''' </summary>
    Dim bServerAlive, bServerAliveOld, bFinishStart As Boolean
    Dim strFTPurl As String
    Dim strVer As String
    ''' <summary>
    ''' True only for the user names tested in Form1_Load; it gates writing the local category
    ''' files, pinging and every upload.
    ''' </summary>
    Dim bOwner As Boolean
    ''' <summary>
    ''' Base folder that checkFiles reads; an empty value makes every scan return at once.
    ''' </summary>
    Dim strPath As String

    ''' <summary>
    ''' Restores settings, prepares the grid and runs the first scan. An exception anywhere in the
    ''' outer Try, such as a saved MissThresh outside 0 to 3 being set as SelectedIndex, skips every
    ''' later step, so no scan runs and bFinishStart stays False.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strVer = "1.0"
        ' Only these two user names get owner mode and the FTP checkbox.
        If Environment.UserName = "alice" Or Environment.UserName = "alice_pc" Then
            bOwner = True
            chkFTP.Visible = True
        Else
            bOwner = False
        End If

        Try
            Me.Text = "INMARSAT Alert and Message Filter ver " & strVer
            Timer1.Interval = 10000    'Set for 10 seconds
            Timer1.Enabled = True    'timer enabled
            cmdResumeAuto.Visible = False
            strPingTarget = "alerts.example"
            strFTPurl = "ftp://alerts.example/"
            ' Items "0" to "3" are the largest number of missing parts a message may have and
            ' still be kept; checkFiles compares each count with SelectedItem.
            ListBox1.Items.Add("0")
            ListBox1.Items.Add("1")
            ListBox1.Items.Add("2")
            ListBox1.Items.Add("3")
            'defaults--
            chkDistress.Checked = My.Settings.chkDistress
            chkSar.Checked = My.Settings.chkSAR
            chkUrgency.Checked = My.Settings.chkUrgency
            chkSafety.Checked = My.Settings.chkSafety
            chkFTP.Checked = My.Settings.chkFTP
            ListBox1.SelectedIndex = My.Settings.MissThresh
            txtSelectedFolder.Text = My.Settings.BaseDir
            ' checkFiles reads strPath, not the text box, so this copy is what sets the folder to
            ' watch at start.
            strPath = txtSelectedFolder.Text
            '---------------------------------
            ToolStripStatusLabel1.Text = ""
            ToolStripStatusLabel2.Text = ""
            ToolStripStatusLabel3.Text = ""
            ToolStripStatusLabel4.Text = ""

            Try
                ' The owner's four local category files are truncated to one blank line so each
                ' run starts them empty; any failure, such as their folder not existing, is
                ' ignored.
                If bOwner Then
                    Using outfile1 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_distress.txt")
                        outfile1.WriteLine()
                        outfile1.Close()
                    End Using
                    Using outfile2 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_urgency.txt")
                        outfile2.WriteLine()
                        outfile2.Close()
                    End Using
                    Using outfile3 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_sar.txt")
                        outfile3.WriteLine()
                        outfile3.Close()
                    End Using
                    Using outfile4 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_safety.txt")
                        outfile4.WriteLine()
                        outfile4.Close()
                    End Using
                End If
            Catch ex As Exception
            End Try
            ' During this first scan strOldDir is still empty, so the day-change branch calls
            ' initWebPage, which does nothing yet because bFinishStart is still False.
            initDataGrid()
            Me.Refresh()
            checkFiles()
            bFinishStart = True


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the category checkboxes, missing-part threshold and base folder to My.Settings;
    ''' Form1_Load reads the same keys back.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.chkDistress = chkDistress.Checked
        My.Settings.chkSAR = chkSar.Checked
        My.Settings.chkUrgency = chkUrgency.Checked
        My.Settings.chkSafety = chkSafety.Checked
        My.Settings.chkFTP = chkFTP.Checked
        My.Settings.MissThresh = ListBox1.SelectedIndex
        My.Settings.BaseDir = txtSelectedFolder.Text
    End Sub

    ''' <summary>
    ''' At a day change after start-up, sends one local file to all four remote category names, so
    ''' the remote files stop showing the previous day's messages until new ones arrive. Each
    ''' argument is "local path,URL", which the DoWork handlers split at the first comma.
    ''' </summary>
    Private Sub initWebPage()
        Dim strStart As String
        If bOwner Then
            strStart = "c:/WinSTD-C-demo/FTP/no_msgs.txt," & strFTPurl

            If bFinishStart Then
                Try
                    BackgroundWorker1.RunWorkerAsync(strStart & "web/inmarsat/inmarsat_distress.txt")
                    BackgroundWorker2.RunWorkerAsync(strStart & "web/inmarsat/inmarsat_sar.txt")
                    BackgroundWorker3.RunWorkerAsync(strStart & "web/inmarsat/inmarsat_urgency.txt")
                    BackgroundWorker4.RunWorkerAsync(strStart & "web/inmarsat/inmarsat_safety.txt")
                    ' Blocks the UI thread for 4 s to give these uploads time to end before
                    ' doFTP, later in the same checkFiles call, reuses the same workers.
                    ' RunWorkerAsync on a busy worker raises InvalidOperationException, which skips
                    ' the rest here.
                    Threading.Thread.Sleep(4000)
                Catch ex As Exception
                    ToolStripStatusLabel1.Text = "Background worker busy"
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up five grid columns, row number, file name, missing-part count, size and creation
    ''' time, at the cell indexes checkFiles fills.
    ''' </summary>
    Private Sub initDataGrid()
        Dim i As Integer

        DataGridView1.RowHeadersVisible = False
        DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        DataGridView1.ColumnCount = 5
        DataGridView1.RowCount = 1
        Try
            For i = 0 To DataGridView1.ColumnCount
                Select Case i
                    Case 0
                        DataGridView1.Columns(i).Name = "#"
                        DataGridView1.Columns(i).Width = 30
                    Case 1
                        DataGridView1.Columns(i).Name = "File Name"
                        DataGridView1.Columns(i).Width = 350
                    Case 2
                        DataGridView1.Columns(i).Name = "Missing"
                        DataGridView1.Columns(i).Width = 50
                    Case 3
                        DataGridView1.Columns(i).Name = "Size"
                        DataGridView1.Columns(i).Width = 40
                    Case 4
                        DataGridView1.Columns(i).Name = "TOR"
                        DataGridView1.Columns(i).Width = 100
                End Select
            Next
        Catch ex As Exception
        End Try
        Try
            'Fill up some rows with placeholder values.
            For i = 0 To 2
                DataGridView1.Rows(i).Cells(0).Value = ""
                DataGridView1.Rows(i).Cells(1).Value = "(filename will go here)"
                DataGridView1.Rows(i).Cells(2).Value = "0"
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Collects every file path under targetDirectory, recursing into subfolders, into arFileNames.
    ''' When the day folder does not exist, this is where it is reported: the owner gets a modal box
    ''' and the timer stops, while others see the message in the status bar and scanning carries on
    ''' each tick.
    ''' </summary>
    Private Sub ProcessDirectory(ByVal targetDirectory As String)
        Dim fileEntries As String()
        intFiles = 0
        Try
            fileEntries = Directory.GetFiles(targetDirectory)
            For Each fileName In fileEntries
                arFileNames.Add(fileName)
                intFiles = intFiles + 1
            Next
            Dim subdirectoryEntries As String()
            subdirectoryEntries = Directory.GetDirectories(targetDirectory)
            For Each subdirectory In subdirectoryEntries
                ProcessDirectory(subdirectory)
            Next subdirectory
        Catch ex As Exception
            If bOwner Then
                If Date.UtcNow.Minute > 0 Then
                    ' The timer goes off before the modal box because Windows Forms timer ticks
                    ' keep arriving while a message box is open and would stack further boxes. It
                    ' stays off until the Resume Auto button, shown here, is clicked.
                    Timer1.Enabled = False
                    cmdResumeAuto.Visible = True
                    MessageBox.Show(ex.Message & Environment.NewLine & "Select correct directory.")       'disable timer losing access to web
                End If
            Else
                ToolStripStatusLabel1.Text = ex.Message
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs every 10 s while Timer1 is enabled; a grid click and the owner's folder error box both
    ''' stop it until Resume Auto is clicked.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        checkFiles()
    End Sub

    ''' <summary>
    ''' Main scan, run at start, on each tick and after Browse. It rereads everything only when the
    ''' day folder's file count differs from intOldFileCount, so a file changed in place, with the
    ''' count unchanged, is not reread until something resets that count.
    ''' </summary>
    Private Sub checkFiles()
        If strPath = "" Then   ' when the timer fires let's find all the things
            Exit Sub
        End If
        strDir = strPath
        Dim strYear As String
        Dim intMon As Integer
        Dim intDay As Integer
        Dim bFoundDistress, bFoundUrgency, bFoundSar, bFoundSafety As Boolean
        Dim strFileKey As String
        Dim intDistCnt, intSarCnt, intUrgCnt, intSafeCnt As Integer
        Dim intFoundDistress, intFoundUrgency, intFoundSar, intFoundSafety, intFoundUSar, intLen As Integer

        Dim intNewFileCount, i As Integer
        strYear = Date.UtcNow.Year
        intMon = Date.UtcNow.Month
        intDay = Date.UtcNow.Day
        bFoundDistress = False
        bFoundSar = False
        bFoundUrgency = False
        bFoundSafety = False
        ' Folder name from the UTC date, with month and day zero-padded, so month 3 and day 5 give
        ' the year followed by 0305; the day therefore rolls over at UTC midnight, not local
        ' midnight.
        strDTG = strYear & Format(intMon, "00") & Format(intDay, "00")
        strDir = strDir & "/" & strDTG & "/"
        lblDir.Text = strDir
        lblDir.Refresh()
        ' A new day folder resets the kept keys, the spoken-alert count and the per-category
        ' upload counts, then initWebPage clears the remote files.
        If strDir <> strOldDir Then
            intMaxDistress = 0
            arFileDistress.Clear()
            arFileDisplay.Clear()
            arFileNames.Clear()
            strOldDir = strDir
            intOldFileCount = 0
            intOldDistCnt = 0
            intOldSarCnt = 0
            intOldUrgCnt = 0
            intOldSafeCnt = 0
            initWebPage()
        End If
        ' intMaxDisplay and the row index i start from 0 on every call.
        intMaxDisplay = 0
        i = 0
        Try
            ' GetFileCount counts all files directly in the folder, not only .txt and not
            ' subfolders, and returns 1 when the folder cannot be read; against a reset count of 0
            ' that forces a rebuild, whose ProcessDirectory call reports the missing folder.
            intNewFileCount = GetFileCount(strDir)
            If intNewFileCount <> intOldFileCount Then  ' It reads all these files every time.  Make that once unless one changes
                DataGridView1.Rows.Clear()
                arFileDistress.Clear()
                arFileDisplay.Clear()
                arFileNames.Clear()
                strOldDir = strDir
                ProcessDirectory(strDir)
                txtAlerts.Clear()

                Try
                    If bOwner Then
                        ' The owner's category files are emptied before the loop appends this
                        ' rebuild's kept messages, so they hold only what the current rebuild
                        ' keeps.
                        Using outfile1 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_distress.txt")
                            outfile1.WriteLine()
                            outfile1.Close()
                        End Using
                        Using outfile2 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_urgency.txt")
                            outfile2.WriteLine()
                            outfile2.Close()
                        End Using
                        Using outfile3 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_sar.txt")
                            outfile3.WriteLine()
                            outfile3.Close()
                        End Using
                        Using outfile4 As New StreamWriter("c:/WinSTD-C-demo/FTP/inmarsat_safety.txt")
                            outfile4.WriteLine()
                            outfile4.Close()
                        End Using
                    End If
                Catch ex As Exception
                End Try
                ' If the day folder is missing this throws, the outer Catch ends the call before
                ' intOldFileCount is stored, and the next tick tries again.
                Dim directoryInfo As New System.IO.DirectoryInfo(strDir)
                ' Only .txt files directly in the day folder become rows, in the order
                ' clsCompareFileInfo gives.
                Dim ardirectoryEntries As System.IO.FileInfo() = directoryInfo.GetFiles("*.txt")
                Array.Sort(ardirectoryEntries, New clsCompareFileInfo())
                For Each fileEntry As System.IO.FileInfo In ardirectoryEntries
                    Try
                        ' The first cell holds i, and cells 3 and 4 are then set through Rows(i).
                        ' i must therefore equal the number of rows added so far, and it advances
                        ' once per file, also when reading the file fails.
                        DataGridView1.Rows.Add(New String() {i, fileEntry.Name})
                        DataGridView1.Rows(i).Cells(3).Value = fileEntry.Length.ToString
                        DataGridView1.Rows(i).Cells(4).Value = fileEntry.CreationTime.ToString
                        Dim strContents As String = ""
                        Dim myfile As StreamReader = File.OpenText(strDir & fileEntry.Name)
                        strContents = myfile.ReadToEnd()
                        myfile.Close()
                        ' The Contains test skips the split when no marker text is present; a file
                        ' with "[Missing" text but none of the exact marker still gets 0 here.
                        If strContents.Contains("[Missing") Then
                            intMissingCount(i) = fnCountString(strContents, "[Missing Part  ")  'last two spaces needed to ID exact match         
                            DataGridView1.Rows(i).Cells(2).Value = intMissingCount(i)
                        Else
                            DataGridView1.Rows(i).Cells(2).Value = 0
                        End If
                    Catch ex As Exception
                    End Try
                    i = i + 1

                    Try
                        ' InStr returns a 1-based position or 0, so any value above 0 means the
                        ' marker is in the name. A name may match several categories and is then
                        ' counted and written under each, for example one containing both "_U_"
                        ' and "_D_".
                        intFoundUrgency = InStr(fileEntry.Name, "_U_")
                        intFoundDistress = InStr(fileEntry.Name, "_D_")
                        intFoundSar = InStr(fileEntry.Name, "S_SAR")
                        intFoundSafety = InStr(fileEntry.Name, "_S_")
                        'U_SAR
                        intFoundUSar = InStr(fileEntry.Name, "U_SAR")
                        ' A name such as "..._U_SAR_..." matches both "_U_" and "U_SAR" and ends
                        ' up as SAR only.
                        If intFoundUSar > 0 Then
                            intFoundSar = intFoundUSar
                            intFoundUrgency = 0
                        End If
                        ' Likewise "_S_SAR" contains both "_S_" and "S_SAR" and is kept as SAR
                        ' only.
                        If intFoundSar > 0 Then  'now make sure a SAR is not a safety
                            intFoundSafety = 0
                        End If
                    Catch ex As Exception
                    End Try

                    Dim bNew As Boolean = True
                    Try
                        bNew = True
                        If intFoundUrgency > 0 Or intFoundDistress > 0 Or intFoundSar > 0 Or intFoundSafety > 0 Then
                            ' The key drops the first 12 and the last 7 characters of the name:
                            ' for a 40-character name intLen is 27, and Mid takes 21 characters
                            ' from position 13 through 33. A name shorter than 19 characters makes
                            ' the Mid length negative, which throws; the Catch then skips the
                            ' file's classification, but its grid row stays.
                            intLen = Len(fileEntry.Name) - 13
                            strFileKey = Mid(fileEntry.Name, 13, intLen - 6)
                            ' Duplicate keys are kept once, the first in sorted order; later files
                            ' with that key still get a grid row but add nothing to the counts,
                            ' the alert text or the category files.
                            For Each strShownKey As String In arFileDisplay
                                If strShownKey = strFileKey Then
                                    bNew = False
                                End If
                            Next
                            If bNew Then
                                Try
                                    If intLen > 0 Then
                                        Dim strFilePath As String = strDir & fileEntry.Name
                                        Dim reader As New StreamReader(strFilePath)
                                        Dim strMessage As String = reader.ReadToEnd
                                        reader.Close()
                                        ' The file is read a second time here for the text to
                                        ' append, and its markers are counted again.
                                        Dim intCount As Integer = fnCountString(strMessage, "[Missing Part  ")

                                        ' SelectedItem is a string "0" to "3", compared late-bound
                                        ' with the count. With "1" chosen, a message with 2
                                        ' markers is left out and its key is not recorded, so a
                                        ' later file with the same key can still be kept.
                                        If intCount <= ListBox1.SelectedItem Then

                                            intMaxDisplay = intMaxDisplay + 1
                                            arFileDisplay.Add(strFileKey)
                                            ' Counts rise whether or not the category checkbox is
                                            ' ticked; the checkbox only decides what txtAlerts
                                            ' shows, while the owner's file and upload use every
                                            ' kept message.
                                            If intFoundUrgency > 0 Then
                                                bFoundUrgency = True
                                                intUrgCnt = intUrgCnt + 1
                                                If chkUrgency.Checked Then
                                                    txtAlerts.AppendText(strMessage)
                                                    txtAlerts.AppendText(vbCrLf & "+++++++++++++++++++++++++++++++++" & vbCrLf)
                                                End If
                                                If bOwner Then
                                                    Using outfile As StreamWriter = File.AppendText("c:/WinSTD-C-demo/FTP/inmarsat_urgency.txt")
                                                        outfile.WriteLine(strMessage)
                                                        outfile.WriteLine("+++++++++++++++++++++++++++++++++")
                                                        outfile.WriteLine()
                                                        outfile.Close()
                                                    End Using
                                                End If
                                            End If
                                            If intFoundDistress > 0 Then
                                                bFoundDistress = True
                                                intDistCnt = intDistCnt + 1
                                                If chkDistress.Checked Then
                                                    txtAlerts.AppendText(strMessage)
                                                    txtAlerts.AppendText(vbCrLf & "+++++++++++++++++++++++++++++++++" & vbCrLf)
                                                End If
                                                If bOwner Then
                                                    Using outfile As StreamWriter = File.AppendText("c:/WinSTD-C-demo/FTP/inmarsat_distress.txt")
                                                        outfile.WriteLine(strMessage)
                                                        outfile.WriteLine("+++++++++++++++++++++++++++++++++")
                                                        outfile.WriteLine()
                                                        outfile.Close()
                                                    End Using
                                                End If
                                            End If
                                            If intFoundSar > 0 Then
                                                bFoundSar = True
                                                intSarCnt = intSarCnt + 1
                                                If chkSar.Checked Then
                                                    txtAlerts.AppendText(strMessage)
                                                    txtAlerts.AppendText(vbCrLf & "+++++++++++++++++++++++++++++++++" & vbCrLf)
                                                End If
                                                If bOwner Then
                                                    Using outfile As StreamWriter = File.AppendText("c:/WinSTD-C-demo/FTP/inmarsat_sar.txt")
                                                        outfile.WriteLine(strMessage)
                                                        outfile.WriteLine("+++++++++++++++++++++++++++++++++")
                                                        outfile.WriteLine()
                                                        outfile.Close()
                                                    End Using
                                                End If
                                            End If
                                            If intFoundSafety > 0 Then
                                                bFoundSafety = True
                                                intSafeCnt = intSafeCnt + 1
                                                If chkSafety.Checked Then
                                                    txtAlerts.AppendText(strMessage)
                                                    txtAlerts.AppendText(vbCrLf & "+++++++++++++++++++++++++++++++++" & vbCrLf)
                                                End If
                                                If bOwner Then
                                                    Using outfile As StreamWriter = File.AppendText("c:/WinSTD-C-demo/FTP/inmarsat_safety.txt")
                                                        outfile.WriteLine(strMessage)
                                                        outfile.WriteLine("+++++++++++++++++++++++++++++++++")
                                                        outfile.WriteLine()
                                                        outfile.Close()
                                                    End Using
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    Catch ex As Exception
                    End Try


                Next
                ' Stored only after the loop completes; an exception before this point leaves the
                ' old count, so the next tick rebuilds again.
                intOldFileCount = intNewFileCount
                ' The counts are rebuilt from zero on every rescan and compared with the totals
                ' kept in the intOld fields, and for the spoken alert in intMaxDistress. A
                ' distress message that arrives within 120 s of the last alert is not spoken.
                If intDistCnt > intMaxDistress Then
                    Dim sapiVoice
                    ' Seconds since local midnight fall below lngLastAnnc after midnight, so the
                    ' mark is reset to 0, and from two minutes past midnight the first alert of
                    ' the new day is not held back.
                    If Date.Now.TimeOfDay.TotalSeconds - lngLastAnnc < 0 Then lngLastAnnc = 0
                    If Date.Now.TimeOfDay.TotalSeconds - lngLastAnnc > 120 Then
                        ' The voice is a speech COM object created late-bound; Speak with default
                        ' flags returns only after the sentence is spoken, so the UI waits
                        ' meanwhile.
                        sapiVoice = CreateObject("SAPI.spvoice")
                        sapiVoice.rate = 0
                        sapiVoice.speak("Distress message received.")
                        lngLastAnnc = Date.Now.TimeOfDay.TotalSeconds
                    End If
                    ' intMaxDistress is raised even when nothing was spoken, so those messages are
                    ' never announced later that day.
                    intMaxDistress = intDistCnt
                End If
                If bOwner Then
                    If chkFTP.Checked Then
                        If bFoundDistress Then
                            ' An upload happens only when a category's count grew since the last
                            ' upload started that day. A lower count, as after lowering the missing
                            ' threshold, neither uploads nor lowers the stored total.
                            If intDistCnt > intOldDistCnt Then
                                Dim strLocalFile As String = "c:/WinSTD-C-demo/FTP/inmarsat_distress.txt"
                                ' The category file was rewritten during this rebuild, so it gets
                                ' one header line on top before the upload.
                                addUpdateTime(strLocalFile)
                                ' The count is stored when the upload starts; a later FTP failure
                                ' shows only in the status label and does not lower it.
                                If doFTP(strLocalFile, "web/inmarsat/inmarsat_distress.txt") Then intOldDistCnt = intDistCnt
                            End If
                        End If
                        If bFoundSar Then
                            If intSarCnt > intOldSarCnt Then
                                Dim strLocalFile As String = "c:/WinSTD-C-demo/FTP/inmarsat_sar.txt"
                                addUpdateTime(strLocalFile)
                                If doFTP(strLocalFile, "web/inmarsat/inmarsat_sar.txt") Then intOldSarCnt = intSarCnt
                            End If
                        End If
                        If bFoundUrgency Then
                            If intUrgCnt > intOldUrgCnt Then
                                Dim strLocalFile As String = "c:/WinSTD-C-demo/FTP/inmarsat_urgency.txt"
                                addUpdateTime(strLocalFile)
                                If doFTP(strLocalFile, "web/inmarsat/inmarsat_urgency.txt") Then intOldUrgCnt = intUrgCnt
                            End If
                        End If
                        If bFoundSafety Then
                            If intSafeCnt > intOldSafeCnt Then
                                Dim strLocalFile As String = "c:/WinSTD-C-demo/FTP/inmarsat_safety.txt"
                                addUpdateTime(strLocalFile)
                                If doFTP(strLocalFile, "web/inmarsat/inmarsat_safety.txt") Then intOldSafeCnt = intSafeCnt
                            End If

                        End If
                    End If
                End If


            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Puts a line with the local time and date at the top of strFile by reading the whole file and
    ''' writing it back. At 9:05 local time the line begins "(Last updated at 09:05 Local on ",
    ''' followed by month/day/year with month and day padded to two digits. A missing file throws to
    ''' the caller; in checkFiles the outer Catch then skips the remaining category uploads for that
    ''' call.
    ''' </summary>
    Private Sub addUpdateTime(ByVal strFile As String)
        Dim strTime As String = DateTime.Now.Hour.ToString("00") & ":" & DateTime.Now.Minute.ToString("00")
        Dim strHeader As String = "(Last updated at " & strTime & " Local on " & Format(DateTime.Now.Month, "00") & "/" & Format(DateTime.Now.Day, "00") & "/" & DateTime.Now.Year & ")"
        Dim sr As StreamReader = New StreamReader(strFile)
        Dim line As String
        line = sr.ReadToEnd()
        sr.Close()
        If bOwner Then
            line = strHeader & Environment.NewLine & line
            Dim sw As StreamWriter = New StreamWriter(strFile)
            sw.Write(line)
            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' Any failure returns 1 rather than 0, so an unreadable folder still differs from a reset
    ''' count of 0.
    ''' </summary>
    Public Function GetFileCount(strPath As String) As Integer
        Try
            Return Directory.GetFiles(strPath).Length
        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Counts non-overlapping occurrences by splitting on the search text: "a[Missing Part
    ''' 1]b[Missing Part  2]" splits into 3 pieces, giving 2, and text with no occurrence gives 1
    ''' piece and a count of 0.
    ''' </summary>
    Public Function fnCountString(ByVal inputString As String, _
                             ByVal stringToBeSearchedInsideTheInputString As String) As Integer
        Return inputString.Split(New String() {stringToBeSearchedInsideTheInputString}, StringSplitOptions.None).Length - 1
    End Function

    ''' <summary>
    ''' Forces a rebuild so the alert text matches the new filter. PerformClick raises Click only
    ''' when the button can be selected, so while Resume Auto is hidden only the reset takes effect
    ''' and the next tick rebuilds; while a single-file view is open, it also resumes automatic
    ''' scanning.
    ''' </summary>
    Private Sub chkSafety_CheckedChanged(sender As Object, e As EventArgs) Handles chkSafety.CheckedChanged
        intOldFileCount = 0
        cmdResumeAuto.PerformClick()
    End Sub

    ''' <summary>
    ''' Same as chkSafety_CheckedChanged, for the urgency filter.
    ''' </summary>
    Private Sub chkUrgency_CheckedChanged(sender As Object, e As EventArgs) Handles chkUrgency.CheckedChanged
        intOldFileCount = 0
        cmdResumeAuto.PerformClick()
    End Sub

    ''' <summary>
    ''' Same as chkSafety_CheckedChanged, for the SAR filter.
    ''' </summary>
    Private Sub chkSar_CheckedChanged(sender As Object, e As EventArgs) Handles chkSar.CheckedChanged
        intOldFileCount = 0
        cmdResumeAuto.PerformClick()
    End Sub

    ''' <summary>
    ''' Same as chkSafety_CheckedChanged, for the distress filter.
    ''' </summary>
    Private Sub chkDistress_CheckedChanged(sender As Object, e As EventArgs) Handles chkDistress.CheckedChanged
        intOldFileCount = 0
        cmdResumeAuto.PerformClick()
    End Sub

    ''' <summary>
    ''' Shows one file's full text and pauses automatic scanning until Resume Auto. The name comes
    ''' from column 1 of the current row and the folder from strDir, so the file is read from the
    ''' day folder of the last scan.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Try
            Dim index As Integer
            index = DataGridView1.CurrentRow.Index
            Dim fileName As String = DataGridView1.Item(1, index).Value.ToString() 'cast to string
            Dim Linecontents As String
            lblDir.Text = ""
            txtAlerts.Clear()
            cmdResumeAuto.Visible = True
            Timer1.Enabled = False
            Dim strFilePath As String = strDir & fileName
            Dim reader As New StreamReader(strFilePath)
            Do
                Linecontents = reader.ReadLine
                ' Comparing with Nothing by = also matches an empty string, so blank lines are not
                ' shown; the loop still ends only when ReadLine returns Nothing at end of file.
                If Not Linecontents = Nothing Then
                    txtAlerts.AppendText(Linecontents & vbCrLf)
                End If
            Loop Until Linecontents Is Nothing
            reader.Close()
        Catch ex As Exception
            ' A click on the empty last row or on a file that is gone shows the error.
            ToolStripStatusLabel1.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Clears the view and the kept lists and restarts the timer; intOldFileCount 0 makes the next
    ''' tick, up to 10 s later, rebuild the grid and alerts. The intOld category counts are left as
    ''' they are, so uploads still need growth.
    ''' </summary>
    Private Sub cmdResumeAuto_Click(sender As Object, e As EventArgs) Handles cmdResumeAuto.Click
        txtAlerts.Clear()
        cmdResumeAuto.Visible = False
        intOldFileCount = 0
        DataGridView1.Rows.Clear()
        arFileDistress.Clear()
        arFileDisplay.Clear()
        arFileNames.Clear()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Starts the upload of strFileIn and returns True, or returns False when none started.
    ''' </summary>
    Public Function doFTP(ByVal strFileIn As String, ByVal strFileDest As String) As Boolean
        Dim strArgument As String
        doFTP = False
        If bOwner Then
            ' When the network is not available no ping is made and bServerAlive keeps its last
            ' value, which is False until fnPingPoll first runs.
            If My.Computer.Network.IsAvailable Then
                bServerAlive = fnPingPoll(strPingTarget)
            End If
            If bServerAlive Then
                ' The worker is chosen by text in the local path; the four category paths passed
                ' by checkFiles each match exactly one of these tests. The DoWork handler splits
                ' this argument at its first comma, so the local path must not contain one.
                strArgument = strFileIn & "," & strFTPurl & strFileDest
                Try
                    If strFileIn.Contains("distress") Then
                        BackgroundWorker1.RunWorkerAsync(strArgument)
                    End If
                    If strFileIn.Contains("_sar") Then
                        BackgroundWorker2.RunWorkerAsync(strArgument)
                    End If
                    If strFileIn.Contains("urgency") Then
                        BackgroundWorker3.RunWorkerAsync(strArgument)
                    End If
                    If strFileIn.Contains("safety") Then
                        BackgroundWorker4.RunWorkerAsync(strArgument)
                    End If
                    doFTP = True
                Catch ex As Exception
                    ' Reached when the category's worker is still running, because RunWorkerAsync
                    ' raises on a busy worker. The caller keeps its stored count, so the next
                    ' rebuild tries this upload again.
                    ToolStripStatusLabel1.Text = "Background worker busy"
                End Try
            Else
                ToolStripStatusLabel1.Text = " No internet connection detected"
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns whether strUrl answers a ping, pinging at most once a minute. bServerAlive is set to
    ''' True first, so a non-owner always gets True, and a ping that throws also leaves True as the
    ''' result.
    ''' </summary>
    Private Function fnPingPoll(ByVal strUrl As String)
        ' try a ping poll
        bServerAlive = True

        Dim intPos As Integer
        Dim sglTime As Single
        If bOwner Then
            Try
                intPos = strUrl.IndexOf("ftp://")
                If intPos > -1 Then
                    strUrl = strUrl.Substring(6)
                End If
                ' Minutes since local midnight. A ping is sent at most once a minute, and
                ' otherwise the last result is reused. With the last ping at 600.0, a call at
                ' 600.5 reuses it, and one after 601.0 pings again. After midnight the count
                ' restarts below the last ping, which also pings again.
                sglTime = Date.Now.TimeOfDay.TotalSeconds / 60
                If sglTime > sglLastPing + 1 Or sglTime < sglLastPing Then
                    bServerAlive = My.Computer.Network.Ping(strUrl)
                    sglLastPing = Date.Now.TimeOfDay.TotalSeconds / 60
                Else
                    bServerAlive = bServerAliveOld
                End If
                bServerAliveOld = bServerAlive
                Return bServerAlive
            Catch ex As Exception
                Return bServerAlive
            End Try
        Else
            Return bServerAlive
        End If
    End Function

    ''' <summary>
    ''' Runs on a worker thread. It splits e.Argument, read late-bound, at the first comma into
    ''' local file and FTP URL, reads the whole file into memory and writes it into an upload
    ''' request. Without a comma both parts stay " ", nothing is sent, and the work still ends
    ''' without error, which the completed handler reports as a good upload.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim strDestination, strFile, strUserID, strPass As String
        strDestination = " "
        strFile = " "

        strPass = "FTP_PASSWORD_PLACEHOLDER"
        strUserID = "FTP_USER_PLACEHOLDER"
        If bOwner Then
            Dim i As Integer
            i = e.Argument.indexof(",")
            If i > -1 Then
                strFile = e.Argument.substring(0, i)
                strDestination = e.Argument.substring(i + 1)
            End If
            If Not strFile = " " And Not strDestination = " " Then
                ' get the file to send---
                ' Create an FTP request for an UploadFile from the URI and username and password.
                Dim FTPReq As FtpWebRequest = CType(System.Net.WebRequest.Create(strDestination), System.Net.FtpWebRequest)
                FTPReq.Method = System.Net.WebRequestMethods.Ftp.UploadFile
                ' Specify the the network credentials to be used to write the file.
                FTPReq.Credentials = New System.Net.NetworkCredential(strUserID, strPass)
                ' Passive mode has the client open the data connection, and binary mode sends the
                ' bytes unchanged.
                FTPReq.UsePassive = True
                FTPReq.UseBinary = True
                FTPReq.KeepAlive = True

                Dim send As Byte() = Nothing

                ' Get the file, get the disk file
                Using fs As FileStream = File.OpenRead(strFile)
                    ' For an empty file fs.Length - 1 is -1, which gives a zero-length array and
                    ' an empty upload.
                    send = New Byte(fs.Length - 1) {}
                    fs.Read(send, 0, send.Length)
                End Using

                ' Errors here are thrown again, so RunWorkerCompleted reports them.
                Try
                    Using rs As Stream = FTPReq.GetRequestStream()
                        rs.Write(send, 0, send.Length)
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs back on the UI thread after DoWork ends, so it may set controls. An error whose message
    ''' contains "150" leaves the label as it was; other errors show with the time of day, and
    ''' success shows hours and minutes on the same label doFTP uses for its messages.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Dim strTimeOfDay As String = System.DateTime.Now.TimeOfDay.ToString
        Try
            If Not e.Error Is Nothing Then
                Dim intPos As Integer
                intPos = e.Error.Message.IndexOf("150")
                If intPos = -1 Then
                    ToolStripStatusLabel1.Text = " FTP error: " & e.Error.Message & " " & strTimeOfDay
                End If
            Else
                Dim strTime As String = DateTime.Now.Hour.ToString("00") & ":" & DateTime.Now.Minute.ToString("00")
                ToolStripStatusLabel1.Text = " Good Distress FTP at " & strTime
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same upload steps as BackgroundWorker1_DoWork, for the SAR file; an exception from the
    ''' request stream is rethrown so BackgroundWorker2_RunWorkerCompleted sees it in e.Error.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim strDestination, strFile, strUserID, strPass As String
        strDestination = " "
        strFile = " "

        strPass = "FTP_PASSWORD_PLACEHOLDER"
        strUserID = "FTP_USER_PLACEHOLDER"

        If bOwner Then
            Dim i As Integer
            i = e.Argument.indexof(",")
            If i > -1 Then
                strFile = e.Argument.substring(0, i)
                strDestination = e.Argument.substring(i + 1)
            End If
            If Not strFile = " " And Not strDestination = " " Then
                ' get the file to send---
                ' Create an FTP request for an UploadFile from the URI and username and password.
                Dim FTPReq As FtpWebRequest = CType(System.Net.WebRequest.Create(strDestination), System.Net.FtpWebRequest)
                FTPReq.Method = System.Net.WebRequestMethods.Ftp.UploadFile
                ' Specify the the network credentials to be used to write the file.
                FTPReq.Credentials = New System.Net.NetworkCredential(strUserID, strPass)
                FTPReq.UsePassive = True
                FTPReq.UseBinary = True
                FTPReq.KeepAlive = True

                Dim send As Byte() = Nothing

                ' Get the file, get the disk file
                Using fs As FileStream = File.OpenRead(strFile)
                    send = New Byte(fs.Length - 1) {}
                    fs.Read(send, 0, send.Length)
                End Using

                Try
                    Using rs As Stream = FTPReq.GetRequestStream()
                        rs.Write(send, 0, send.Length)
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports SAR uploads on ToolStripStatusLabel2, with the same "150" filter as the distress
    ''' worker.
    ''' </summary>
    Private Sub BackgroundWorker2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        Dim strTimeOfDay As String = System.DateTime.Now.TimeOfDay.ToString
        Try
            If Not e.Error Is Nothing Then
                Dim intPos As Integer
                intPos = e.Error.Message.IndexOf("150")
                If intPos = -1 Then
                    ToolStripStatusLabel2.Text = "SAR FTP error: " & e.Error.Message & " " & strTimeOfDay
                End If
            Else
                Dim strTime As String = DateTime.Now.Hour.ToString("00") & ":" & DateTime.Now.Minute.ToString("00")
                ToolStripStatusLabel2.Text = " Good SAR FTP at " & strTime
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same upload steps as BackgroundWorker1_DoWork, for the urgency file; errors reach
    ''' BackgroundWorker3_RunWorkerCompleted through the rethrow.
    ''' </summary>
    Private Sub BackgroundWorker3_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        Dim strDestination, strFile, strUserID, strPass As String
        strDestination = " "
        strFile = " "

        strPass = "FTP_PASSWORD_PLACEHOLDER"
        strUserID = "FTP_USER_PLACEHOLDER"

        If bOwner Then
            Dim i As Integer
            i = e.Argument.indexof(",")
            If i > -1 Then
                strFile = e.Argument.substring(0, i)
                strDestination = e.Argument.substring(i + 1)
            End If
            If Not strFile = " " And Not strDestination = " " Then
                ' get the file to send---
                ' Create an FTP request for an UploadFile from the URI and username and password.
                Dim FTPReq As FtpWebRequest = CType(System.Net.WebRequest.Create(strDestination), System.Net.FtpWebRequest)
                FTPReq.Method = System.Net.WebRequestMethods.Ftp.UploadFile
                ' Specify the the network credentials to be used to write the file.
                FTPReq.Credentials = New System.Net.NetworkCredential(strUserID, strPass)
                FTPReq.UsePassive = True
                FTPReq.UseBinary = True
                FTPReq.KeepAlive = True

                Dim send As Byte() = Nothing

                ' Get the file, get the disk file
                Using fs As FileStream = File.OpenRead(strFile)
                    send = New Byte(fs.Length - 1) {}
                    fs.Read(send, 0, send.Length)
                End Using

                Try
                    Using rs As Stream = FTPReq.GetRequestStream()
                        rs.Write(send, 0, send.Length)
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports urgency uploads on ToolStripStatusLabel3, with the same "150" filter.
    ''' </summary>
    Private Sub BackgroundWorker3_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker3.RunWorkerCompleted
        Dim strTimeOfDay As String = System.DateTime.Now.TimeOfDay.ToString
        Try
            If Not e.Error Is Nothing Then
                Dim intPos As Integer
                intPos = e.Error.Message.IndexOf("150")
                If intPos = -1 Then
                    ToolStripStatusLabel3.Text = "Urgency FTP error: " & e.Error.Message & " " & strTimeOfDay
                End If
            Else
                Dim strTime As String = DateTime.Now.Hour.ToString("00") & ":" & DateTime.Now.Minute.ToString("00")
                ToolStripStatusLabel3.Text = " Good Urgency FTP at " & strTime
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same upload steps as BackgroundWorker1_DoWork, for the safety file; errors reach
    ''' BackgroundWorker4_RunWorkerCompleted through the rethrow.
    ''' </summary>
    Private Sub BackgroundWorker4_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker4.DoWork
        Dim strDestination, strFile, strUserID, strPass As String
        strDestination = " "
        strFile = " "

        strPass = "FTP_PASSWORD_PLACEHOLDER"
        strUserID = "FTP_USER_PLACEHOLDER"

        If bOwner Then
            Dim i As Integer
            i = e.Argument.indexof(",")
            If i > -1 Then
                strFile = e.Argument.substring(0, i)
                strDestination = e.Argument.substring(i + 1)
            End If
            If Not strFile = " " And Not strDestination = " " Then
                ' get the file to send---
                ' Create an FTP request for an UploadFile from the URI and username and password.
                Dim FTPReq As FtpWebRequest = CType(System.Net.WebRequest.Create(strDestination), System.Net.FtpWebRequest)
                FTPReq.Method = System.Net.WebRequestMethods.Ftp.UploadFile
                ' Specify the the network credentials to be used to write the file.
                FTPReq.Credentials = New System.Net.NetworkCredential(strUserID, strPass)
                FTPReq.UsePassive = True
                FTPReq.UseBinary = True
                FTPReq.KeepAlive = True

                Dim send As Byte() = Nothing

                ' Get the file, get the disk file
                Using fs As FileStream = File.OpenRead(strFile)
                    send = New Byte(fs.Length - 1) {}
                    fs.Read(send, 0, send.Length)
                End Using

                Try
                    Using rs As Stream = FTPReq.GetRequestStream()
                        rs.Write(send, 0, send.Length)
                    End Using

                Catch ex As Exception
                    Throw
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports safety uploads on ToolStripStatusLabel4, with the same "150" filter.
    ''' </summary>
    Private Sub BackgroundWorker4_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker4.RunWorkerCompleted
        Dim strTimeOfDay As String = System.DateTime.Now.TimeOfDay.ToString
        Try
            If Not e.Error Is Nothing Then
                Dim intPos As Integer
                intPos = e.Error.Message.IndexOf("150")
                If intPos = -1 Then
                    ToolStripStatusLabel4.Text = "Saftey FTP error: " & e.Error.Message & " " & strTimeOfDay
                End If
            Else
                Dim strTime As String = Date.Now.Hour.ToString("00") & ":" & Date.Now.Minute.ToString("00")
                ToolStripStatusLabel4.Text = " Good Safety FTP at " & strTime
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A chosen folder becomes the base path and is scanned at once. The new day folder differs
    ''' from strOldDir, so per-day state resets, and after start-up the owner's remote files are
    ''' also cleared by initWebPage; cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSelectedFolder.Text = FolderBrowserDialog1.SelectedPath
            strPath = txtSelectedFolder.Text
            Me.Refresh()
            checkFiles()
        End If
    End Sub

    Private Sub FolderBrowserDialog1_Disposed(sender As Object, e As EventArgs) Handles FolderBrowserDialog1.Disposed

    End Sub
End Class
