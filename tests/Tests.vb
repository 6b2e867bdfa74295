' Runs the monitor's jobs through the real ooHoursMonForm, created as the start creates it, on
' scratch folders under the automation folder given as this process's first argument.
Module Tests
    ''' <summary>
    ''' GetCommandLineArgs()(0) is the program's own path, so index 1 is the first real argument.
    ''' Reading it while the module initialises means a run without an argument fails before any
    ''' test starts.
    ''' </summary>
    ReadOnly autoFolder As String = Environment.GetCommandLineArgs()(1)
    ''' <summary>
    ''' Button texts for AnswerDialog to press, taken in order. A test enqueues its answer before
    ''' the click that opens the box, because the click does not return until the box is answered.
    ''' </summary>
    ReadOnly answers As New Queue(Of String)
    ''' <summary>
    ''' Text of every message box answered. Main clears it before each test, so messages.Last refers
    ''' to the current test.
    ''' </summary>
    ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' Folders in which RunScripts acts as the design application. The test thread adds to it and
    ''' the worker thread reads it, so both sides lock it.
    ''' </summary>
    ReadOnly served As New List(Of String)
    ''' <summary>
    ''' The box last answered. The timer can tick again before a clicked box has closed, and this
    ''' keeps it from recording or pressing the same box twice.
    ''' </summary>
    Dim answered As Form
    Dim passed, failed As Integer

    Sub Main()
        ' ExplorerOpened reads "explorer.log" by a relative path, so it is looked up in the
        ' automation folder.
        Environment.CurrentDirectory = autoFolder
        ' A WinForms Timer ticks only while this thread pumps messages. Such pumping happens
        ' inside a modal message box's own loop and in WaitFor's DoEvents, so a box the form opens
        ' is answered while the form's code waits on it.
        Dim dialogs As New Timer With {.Interval = 100}
        AddHandler dialogs.Tick, AddressOf AnswerDialog
        dialogs.Start()
        ' The thread is a background thread, so it never keeps the process alive. Main also ends
        ' the process outright with Environment.Exit.
        Dim designApplication As New Threading.Thread(AddressOf RunScripts) With {.IsBackground = True}
        designApplication.Start()
        ' The tests run one after another in this order, sharing the automation folder. Each
        ' NewMonitor rewrites AutoOutOfHours.txt, which also restores it after
        ' MissingAutomationFileStopsStart deletes it.
        For Each test As Action In New Action() {
                AddressOf StartListsScriptsInRunOrder, AddressOf MissingAutomationFileStopsStart,
                AddressOf MonitoredFolderOpensNoSecondWindow, AddressOf DueScriptIsDispatchedAlone,
                AddressOf NewSubmissionIsListedAndRun, AddressOf CompletionFilesScriptAndStartsNext,
                AddressOf LeftOverCompletionIsFiledAtStart, AddressOf AbortWritesAbortFile,
                AddressOf DisableRenamesAutomationFileOrOpensExplorer, AddressOf DoubleClickOpensExplorer,
                AddressOf RunNowStartsSelectedScript, AddressOf DeletedScriptIsNeverRun,
                AddressOf ClosingRemovesMonitoringFile, AddressOf ResizeGrowsLogBox}
            messages.Clear()
            Try
                ' Check throws with its description. The handler counts the failure and prints
                ' that description, then goes on to the next test.
                test()
                passed += 1
            Catch ex As Exception
                failed += 1
                Console.WriteLine("FAIL " & test.Method.Name & ": " & ex.Message)
            End Try
        Next
        Console.WriteLine(passed & " passed, " & failed & " failed")
        ' The exit code is 0 only when no test failed, and 1 otherwise.
        Environment.Exit(If(failed = 0, 0, 1))
    End Sub

    Sub StartListsScriptsInRunOrder()
        Dim mon As String = NewMonitor("order")
        Submit(mon, "Low.dat", "low", "2030:1:1:0:0:0")
        Submit(mon, "HighLate.dat", "high", "2030:1:2:0:0:0")
        ' Same start as HighOld, but written 1 minute ago rather than 5. The expected order puts
        ' the older file first when priority and start are equal.
        Submit(mon, "HighNew.dat", "high", "2030:1:1:0:0:0", 1)
        Submit(mon, "HighOld.dat", "high", "2030:1:1:0:0:0", 5)
        Submit(mon, "Asap.dat", "low", "asap")
        Dim f As New ooHoursMonForm
        Check(f.Visible AndAlso f.Controls("tbMonFolder").Text = mon, "window shows the monitored folder")
        Check(File.Exists(Path.Combine(mon, "Monitoring.txt")), "Monitoring.txt written")
        ' Cells(1) holds the script's file name. Cells(0), used by other tests, holds its status.
        Dim order As String = String.Join(",", Grid(f).Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
        ' Traced: asap first, then the high scripts by start time with older files first on ties
        ' (HighOld before HighNew, both before the later HighLate), and finally the low script.
        Check(order = "Asap.dat,HighOld.dat,HighNew.dat,HighLate.dat,Low.dat", "run order " & order)
    End Sub

    Sub MissingAutomationFileStopsStart()
        File.Delete(Path.Combine(autoFolder, "AutoOutOfHours.txt"))
        Dim f As New ooHoursMonForm
        Check(Not f.Visible AndAlso messages.Last.StartsWith("Automation file not found"), "message and no window")
    End Sub

    Sub MonitoredFolderOpensNoSecondWindow()
        Dim mon As String = NewMonitor("twice")
        Submit(mon, "Job.dat", "high", "asap")
        ' An existing Monitoring.txt marks the folder as already monitored. The form must stay
        ' hidden and leave Job.dat in submitted.
        File.WriteAllText(Path.Combine(mon, "Monitoring.txt"), "Monitoring")
        Dim f As New ooHoursMonForm
        Check(Not f.Visible AndAlso File.Exists(Path.Combine(mon, "submitted", "Job.dat")), "no window and nothing run")
    End Sub

    Sub DueScriptIsDispatchedAlone()
        Dim mon As String = NewMonitor("dispatch")
        Submit(mon, "Second.dat", "low", "asap")
        Submit(mon, "First.dat", "high", "asap")
        Dim f As New ooHoursMonForm
        ' Handing over means the script is moved from submitted into the monitored folder itself,
        ' which is where RunScripts looks for *.dat files.
        Check(File.Exists(Path.Combine(mon, "First.dat")), "first due script handed over")
        Check(File.Exists(Path.Combine(mon, "submitted", "Second.dat")), "second waits while one runs")
        Dim row As DataGridViewRow = RowOf(f, "First.dat")
        ' Column 0 shows the status, and the running row is coloured green.
        Check(row.Cells(0).Value = "Running" AndAlso row.DefaultCellStyle.BackColor = Color.Green, "row green Running")
        Check(f.Controls("tbScript").Text = "First.dat", "script being processed named")
    End Sub

    Sub NewSubmissionIsListedAndRun()
        Dim mon As String = NewMonitor("submit")
        Dim f As New ooHoursMonForm
        ' With an empty queue, a message is shown but the window still opens and keeps watching.
        Check(f.Visible AndAlso messages.Last.StartsWith("No files in folder"), "empty queue reported, monitor runs")
        Submit(mon, "Copied.dat", "low", "2030:1:1:0:0:0")
        ' New.dat is written elsewhere first and then moved in, so it arrives complete in one
        ' step. Copied.dat, by contrast, is written in place after start.
        Submit(autoFolder, "New.dat", "low", "asap")
        File.Move(Path.Combine(autoFolder, "submitted", "New.dat"), Path.Combine(mon, "submitted", "New.dat"))
        WaitFor(Function() File.Exists(Path.Combine(mon, "completed", "New.dat")), "new submission run and filed")
        Check(RowOf(f, "New.dat").Cells(0).Value = "Completed", "new submission listed")
        ' Copied.dat is not due until 2030, so it stays queued. The check requires exactly one row
        ' for it, however its writing was noticed.
        Check(Grid(f).Rows.Cast(Of DataGridViewRow).Count(Function(r) r.Cells(1).Value = "Copied.dat") = 1, "a copied script listed once")
    End Sub

    Sub CompletionFilesScriptAndStartsNext()
        Dim mon As String = NewMonitor("complete")
        Submit(mon, "JobA.dat", "high", "asap")
        Submit(mon, "JobB.dat", "low", "asap")
        ' A namesake already sits in completed, so filing JobA must pick another name.
        File.WriteAllText(Path.Combine(mon, "completed", "JobA.dat"), "an earlier run")
        Dim f As New ooHoursMonForm
        ' JobA, the high script, runs first. About two seconds later RunScripts writes
        ' Completed.txt, the form files JobA and hands over JobB, and JobB's own completion is
        ' what the wait watches for.
        WaitFor(Function() File.Exists(Path.Combine(mon, "completed", "JobB.dat")), "next script run after the first")
        Check(File.Exists(Path.Combine(mon, "completed", "[1]JobA.dat")), "name already filed gets a [1] prefix")
        Check(Not File.Exists(Path.Combine(mon, "Completed.txt")), "Completed.txt removed")
        Dim row As DataGridViewRow = RowOf(f, "JobA.dat")
        ' Column 7 is Ended and column 8 is Run Time, and both must be filled.
        Check(row.Cells(0).Value = "Completed" AndAlso row.Cells(7).Value <> "" AndAlso row.Cells(8).Value <> "", "row Completed with Ended and Run Time")
        Check(f.Controls("tbLog").Text.Contains("Ran JobA.dat"), "log shown")
        ' A night's many completed scripts still sort in the run list.
        Dim filed As List(Of myOOScript) = Enumerable.Range(0, 40).Select(Function(i) New myOOScript(Path.Combine(mon, "completed", "JobB.dat")) With {.Status = myOOScript.myScriptStatus.Completed}).ToList
        ' The comparer type is looked up by name through reflection. The only check is that Sort
        ' completes without throwing.
        filed.Sort(CType(Activator.CreateInstance(GetType(myOOScript).Assembly.GetType("OutOfHoursMonitor.myOOComparerSorter")), IComparer(Of myOOScript)))
    End Sub

    Sub LeftOverCompletionIsFiledAtStart()
        ' No design application is served yet. Old.dat in the folder plus Completed.txt represent
        ' a run finished in an earlier session.
        Dim mon As String = NewMonitor("leftover", False)
        File.WriteAllText(Path.Combine(mon, "Old.dat"), "run in an earlier session")
        File.WriteAllText(Path.Combine(mon, "completed", "Old.dat"), "filed before")
        File.WriteAllText(Path.Combine(mon, "Completed.txt"), "Completed")
        Submit(mon, "New.dat", "high", "asap")
        Dim f As New ooHoursMonForm
        ' Serving starts only after the form's start-up has filed the left-over script, so
        ' RunScripts cannot touch that state first.
        Serve(mon)
        Check(File.Exists(Path.Combine(mon, "completed", "[1]Old.dat")), "left-over script filed beside a namesake")
        ' Completed.txt must be gone, and New.dat handed over, by the time the constructor
        ' returns.
        Check(Not File.Exists(Path.Combine(mon, "Completed.txt")) AndAlso File.Exists(Path.Combine(mon, "New.dat")), "Completed.txt removed before the queue runs")
    End Sub

    Sub AbortWritesAbortFile()
        Dim mon As String = NewMonitor("abort")
        Dim f As New ooHoursMonForm
        CType(f.Controls("cmdAbort"), Button).PerformClick()
        Check(File.Exists(Path.Combine(mon, "Abort.txt")), "Abort.txt written")
    End Sub

    Sub DisableRenamesAutomationFileOrOpensExplorer()
        Dim mon As String = NewMonitor("disable")
        Dim disabled As String = Path.Combine(autoFolder, "disabledAutoOutOfHours.txt")
        File.WriteAllText(disabled, "an older disabled file")
        Dim f As New ooHoursMonForm
        ' "No" leads to Explorer being opened with the automation file selected, rather than the
        ' file being renamed.
        answers.Enqueue("No")
        CType(f.Controls("cmdDisable"), Button).PerformClick()
        ' explorer.log is polled for up to 30 seconds for both the /select, switch and the file
        ' name.
        WaitFor(Function() ExplorerOpened("/select,") AndAlso ExplorerOpened("AutoOutOfHours.txt"), "Explorer on the automation file")
        Check(File.Exists(Path.Combine(autoFolder, "AutoOutOfHours.txt")), "No keeps the automation file")
        answers.Enqueue("Yes")
        CType(f.Controls("cmdDisable"), Button).PerformClick()
        ' "Yes" renames AutoOutOfHours.txt onto disabledAutoOutOfHours.txt, overwriting the older
        ' copy. Its content is NewMonitor's path plus CRLF, hence Trim.
        Check(Not File.Exists(Path.Combine(autoFolder, "AutoOutOfHours.txt")) AndAlso File.ReadAllText(disabled).Trim = mon, "Yes renames, replacing the older file")
    End Sub

    Sub DoubleClickOpensExplorer()
        Dim mon As String = NewMonitor("explore")
        Dim f As New ooHoursMonForm
        ' OnMouseDoubleClick is protected, so it is invoked by reflection to raise
        ' MouseDoubleClick without a real mouse: left button, two clicks, at (5,5).
        GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.Controls("tbMonFolder"), {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
        WaitFor(Function() ExplorerOpened(mon), "Explorer on the monitored folder")
    End Sub

    Sub RunNowStartsSelectedScript()
        Dim mon As String = NewMonitor("runnow")
        Submit(mon, "Later.dat", "high", "2030:1:1:0:0:0")
        Dim f As New ooHoursMonForm
        Check(File.Exists(Path.Combine(mon, "submitted", "Later.dat")), "a script not yet due waits")
        ' With no row selected, RunNow must only report "Nothing selected".
        Grid(f).ClearSelection()
        Grid(f).ContextMenuStrip.Items("RunNow").PerformClick()
        Check(messages.Last = "Nothing selected", "nothing selected reported")
        Dim row As DataGridViewRow = RowOf(f, "Later.dat")
        row.Selected = True
        Grid(f).ContextMenuStrip.Items("RunNow").PerformClick()
        ' Run Now rewrites the row's columns 2 and 5 to ASAP. The script is handed over at once
        ' even though it was not due until 2030.
        Check(row.Cells(2).Value = "ASAP" AndAlso row.Cells(5).Value = "ASAP", "grid shows ASAP")
        Check(File.Exists(Path.Combine(mon, "Later.dat")) AndAlso row.Cells(0).Value = "Running", "started at once")
    End Sub

    Sub DeletedScriptIsNeverRun()
        Dim mon As String = NewMonitor("delete")
        ' JobA, the asap script, runs first, which leaves JobB queued while it is deleted.
        Submit(mon, "JobA.dat", "asap", "asap")
        Submit(mon, "JobB.dat", "high", "asap")
        Submit(mon, "JobC.dat", "low", "asap")
        Dim f As New ooHoursMonForm
        Grid(f).ClearSelection()
        RowOf(f, "JobB.dat").Selected = True
        Grid(f).ContextMenuStrip.Items("DeleteItem").PerformClick()
        ' A deleted script is filed in completed under a .del extension instead of .dat.
        Check(File.Exists(Path.Combine(mon, "completed", "JobB.del")) AndAlso RowOf(f, "JobB.dat").Cells(0).Value = "Deleted", "filed as .del and shown Deleted")
        Grid(f).ClearSelection()
        Grid(f).ContextMenuStrip.Items("DeleteItem").PerformClick()
        Check(messages.Last = "Nothing selected", "nothing selected reported")
        ' JobA takes about two seconds and JobC about two more, well inside WaitFor's 30 seconds.
        WaitFor(Function() File.Exists(Path.Combine(mon, "completed", "JobC.dat")), "the script after the deleted one run")
        ' The log holds one "Ran" line per script RunScripts finished, so JobB must be absent from
        ' it.
        Check(Not File.ReadAllText(Path.Combine(mon, "outOfHoursLog.txt")).Contains("JobB"), "deleted script never run")
        Grid(f).ClearSelection()
        RowOf(f, "JobA.dat").Selected = True
        Grid(f).ContextMenuStrip.Items("DeleteItem").PerformClick()
        ' Deleting a completed script leaves its status unchanged.
        Check(RowOf(f, "JobA.dat").Cells(0).Value = "Completed", "a completed script is not deleted")
        Grid(f).ClearSelection()
        RowOf(f, "JobB.dat").Selected = True
        Grid(f).ContextMenuStrip.Items("RunNow").PerformClick()
        Check(RowOf(f, "JobB.dat").Cells(0).Value = "Deleted", "a deleted script is not run")
    End Sub

    Sub ClosingRemovesMonitoringFile()
        Dim mon As String = NewMonitor("close")
        Dim f As New ooHoursMonForm
        ' Closing the form must remove its Monitoring.txt from the monitored folder.
        f.Close()
        Check(Not File.Exists(Path.Combine(mon, "Monitoring.txt")), "Monitoring.txt removed")
    End Sub

    Sub ResizeGrowsLogBox()
        ' The returned path is not needed. The call only gives the form a folder to monitor, so
        ' that it opens.
        NewMonitor("resize")
        Dim f As New ooHoursMonForm
        Dim log As Control = f.Controls("tbLog")
        Dim size As Size = log.Size
        f.Size = New Size(f.Width + 40, f.Height + 30)
        ' Setting Size does not raise ResizeEnd, so OnResizeEnd is invoked by reflection. The log
        ' box is expected to grow by exactly the 40 by 30 the form grew.
        GetType(Form).GetMethod("OnResizeEnd", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        Check(log.Width = size.Width + 40 AndAlso log.Height = size.Height + 30, "log box grown by " & (log.Width - size.Width) & "x" & (log.Height - size.Height))
    End Sub

    ' A monitored folder with submitted/ and completed/, named in AutoOutOfHours.txt; by default the
    ' test's design application runs what is handed to it.
    Function NewMonitor(name As String, Optional withDesignApplication As Boolean = True) As String
        Dim mon As String = Path.Combine(autoFolder, name)
        Directory.CreateDirectory(Path.Combine(mon, "submitted"))
        Directory.CreateDirectory(Path.Combine(mon, "completed"))
        ' The automation file holds one line, the monitored folder. Rewriting it on every call
        ' points the next form at this test's folder.
        File.WriteAllText(Path.Combine(autoFolder, "AutoOutOfHours.txt"), mon & vbCrLf)
        If withDesignApplication Then Serve(mon)
        Return mon
    End Function

    Sub Serve(mon As String)
        ' RunScripts enumerates this list on the other thread. Adding to it during that For Each
        ' would throw, hence the lock.
        SyncLock served
            served.Add(mon)
        End SyncLock
    End Sub

    Sub Submit(mon As String, name As String, priority As String, start As String, Optional minutesAgo As Integer = 0)
        Dim script As String = Path.Combine(mon, "submitted", name)
        Directory.CreateDirectory(Path.GetDirectoryName(script))
        ' Scripts are lines of the form Key{value. Start is either asap or
        ' year:month:day:hour:minute:second.
        File.WriteAllText(script, "Owner{tester" & vbCrLf & "Priority{" & priority & vbCrLf & "Start{" & start & vbCrLf)
        ' Backdating the last write time gives scripts with equal priority and start a definite
        ' age order.
        File.SetLastWriteTime(script, Now.AddMinutes(-minutesAgo))
    End Sub

    ' Plays the design application: a script handed to a served folder runs for two seconds, then
    ' is logged and Completed.txt is written.
    Sub RunScripts()
        ' Maps a script path to when it was first seen here. A script "runs" for two seconds
        ' counted from that moment.
        Dim started As New Dictionary(Of String, Date)
        Do
            SyncLock served
                For Each mon As String In served
                    Try
                        Dim scripts As String() = Directory.GetFiles(mon, "*.dat")
                        ' Nothing new starts while Completed.txt remains, so the form must file
                        ' the previous script and delete that file first. scripts(0) is the first
                        ' .dat returned.
                        If scripts.Length > 0 AndAlso Not File.Exists(Path.Combine(mon, "Completed.txt")) Then
                            If Not started.ContainsKey(scripts(0)) Then started(scripts(0)) = Now
                            ' Traced: first seen at t, and checked every 200 milliseconds. It
                            ' completes on the first pass later than t plus 2 seconds.
                            If Now - started(scripts(0)) > TimeSpan.FromSeconds(2) Then
                                started.Remove(scripts(0))
                                File.AppendAllText(Path.Combine(mon, "outOfHoursLog.txt"), "Ran " & Path.GetFileName(scripts(0)) & vbCrLf)
                                File.WriteAllText(Path.Combine(mon, "Completed.txt"), "Completed")
                            End If
                        End If
                    Catch ex As IOException
                    End Try
                Next
            End SyncLock
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    ' Records the open message box's text and presses the queued answer, else OK, else Cancel.
    Sub AnswerDialog(sender As Object, e As EventArgs)
        ' ToList snapshots the open forms, because pressing a button closes a box while the loop
        ' runs.
        For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList
            If dialog.GetType.Name = "MessageBoxForm" AndAlso dialog IsNot answered Then
                answered = dialog
                ' The message text is read from the message box form's private msgbox_text field
                ' by reflection.
                messages.Add(dialog.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog))
                ' Keys are the button texts without the & mnemonic marker, so "&Yes" becomes
                ' "Yes".
                Dim buttons As Dictionary(Of String, Button) = dialog.Controls.OfType(Of Button).ToDictionary(Function(b) b.Text.Replace("&", ""))
                ' A queued answer wins. Otherwise OK is pressed if present, and Cancel if not.
                Dim answer As String = If(answers.Count > 0, answers.Dequeue, If(buttons.ContainsKey("OK"), "OK", "Cancel"))
                buttons(answer).PerformClick()
            End If
        Next
    End Sub

    Function Grid(f As Form) As DataGridView
        Return f.Controls("dgScripts")
    End Function

    Function RowOf(f As Form, name As String) As DataGridViewRow
        ' First throws when no row has that name, which fails the calling test.
        Return Grid(f).Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(1).Value = name)
    End Function

    Function ExplorerOpened(text As String) As Boolean
        Return File.Exists("explorer.log") AndAlso File.ReadAllText("explorer.log").Contains(text)
    End Function

    Sub WaitFor(done As Func(Of Boolean), what As String)
        Dim deadline As Date = Now.AddSeconds(30)
        While Not done()
            If Now > deadline Then Throw New Exception("timed out waiting for " & what)
            ' DoEvents lets the form's events, its timers and the dialog timer run on this thread
            ' while it waits.
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Sub Check(ok As Boolean, what As String)
        ' Main catches this and prints the description as the failure reason.
        If Not ok Then Throw New Exception(what)
    End Sub
End Module
