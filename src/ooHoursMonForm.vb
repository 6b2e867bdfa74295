' Runs a queue of out-of-hours script files (.dat) through a monitored folder, one at a time, and
' shows them in a grid. The constructor reads the monitored folder from the first line of
' AutoOutOfHours.txt, in the folder given on the command line. It then writes Monitoring.txt there
' and watches the submitted subfolder, the folder itself and the completed subfolder. New .dat
' files in submitted become myOOScript entries in ooScripts and grid rows, and moveToRun sorts the
' list and moves the first due waiting script into the monitored folder, setting fileSubmitted.
' The handler for that folder then waits for Completed.txt, files the script into completed,
' clears the flag and starts the next; closing the form removes Monitoring.txt.
Imports System.IO
Imports System.Windows.Automation

Partial Public Class ooHoursMonForm
    ''' <summary>
    ''' The three watchers are replaced in the constructor by instances pointed at the real folders;
    ''' WithEvents keeps the Handles clauses attached to the new instances.
    ''' </summary>
    Private WithEvents fswSubmitted As New System.IO.FileSystemWatcher
    Private WithEvents fswRun As New System.IO.FileSystemWatcher
    Private WithEvents fswCompleted As New System.IO.FileSystemWatcher
    Dim autoFile As String = ""
    Dim autoFolder As String = ""
    Dim autoFileName As String = "AutoOutOfHours.txt"
    Dim monFileName As String = "Monitoring.txt"
    Dim completedFileName As String = "Completed.txt"
    Dim abortFileName As String = "Abort.txt"
    Dim outOfHoursLogFile As String = "outOfHoursLog.txt"
    Dim monfolder As String = ""
    Dim logFolder As String = ""
    Dim subFolder As String = ""
    Dim compFolder As String = ""
    ''' <summary>
    ''' Rebuilt in the constructor from tbLog and refreshed on ResizeEnd.
    ''' </summary>
    Dim growBox As growTB
    Dim ooScripts As New List(Of myOOScript)
    Dim curOOScript As myOOScript = Nothing
    Public Shared revitWindow As AutomationElement = Nothing
    ''' <summary>
    ''' True from the moment moveToRun moves a script into the monitored folder until fswRunEvent or
    ''' checkforfail clears it. While it is set, moveToRun starts nothing and both watcher handlers
    ''' wait.
    ''' </summary>
    Dim fileSubmitted As Boolean = False
    Public Enum priorities
        ASAP = 3
        HIGH = 2
        LOW = 1
    End Enum

    ''' <summary>
    ''' The first command-line argument is required; with no argument, args(1) throws before any
    ''' check runs.
    ''' </summary>
    Sub New()
        Dim args As String() = Environment.GetCommandLineArgs()
        autoFolder = args(1)
        ' Quotes are stripped only for autoFile; autoFolder keeps the argument exactly as given,
        ' which matters when it is later passed to ArExplorerSelFile.
        autoFile = args(1).Replace(Chr(34), "") + "\" + autoFileName
        If Not File.Exists(autoFile) Then
            MsgBox("Automation file not found: " + autoFile)
            ' Returning here leaves the form without InitializeComponent, watchers or monitored
            ' folder.
            Exit Sub
        End If
        Dim properties() As String = utils.textFileReadLines(autoFile, False)
        ' Only the first line of the automation file is used, as the monitored folder; logs,
        ' submitted and completed are all derived from it.
        monfolder = properties(0)
        logFolder = monfolder + "\logs"
        subFolder = Path.Combine(monfolder, "submitted")
        compFolder = Path.Combine(monfolder, "completed")
        ' Monitoring.txt marks the folder as watched by a running form. If it already exists, all
        ' setup below is skipped, InitializeComponent included, and the form stays uninitialized.
        If Not File.Exists(monfolder + "\" + monFileName) Then
            utils.textFileWrite(monfolder + "\" + monFileName, "Monitoring", False, False, False, False)
            fswSubmitted = New System.IO.FileSystemWatcher() With {.Path = subFolder, .EnableRaisingEvents = True, .IncludeSubdirectories = False}
            fswRun = New System.IO.FileSystemWatcher() With {.Path = monfolder, .EnableRaisingEvents = True, .IncludeSubdirectories = False}
            fswCompleted = New System.IO.FileSystemWatcher() With {.Path = compFolder, .EnableRaisingEvents = True, .IncludeSubdirectories = False}
            ' With the form as SynchronizingObject, every watcher event runs on the UI thread.
            ' Handlers may therefore touch controls, and their Sleep/DoEvents loops keep the
            ' window responsive instead of blocking a worker.
            fswSubmitted.SynchronizingObject = Me
            fswRun.SynchronizingObject = Me
            fswCompleted.SynchronizingObject = Me
            InitializeComponent()
            tbMonFolder.Text = monfolder
            Me.Show()
            growBox = New growTB(Me, tbLog)
            Application.DoEvents()
            ' Leftovers from a previous session are filed first, so that readfiles and moveToRun
            ' start with fileSubmitted cleared.
            checkforfail()
            readfiles()

        End If

    End Sub
    ''' <summary>
    ''' Starts at most one script per call: the first entry after sorting, and only if it is
    ''' Waiting. When the first entry is in another state, nothing is started.
    ''' </summary>
    Private Sub moveToRun()
        'move to run
        If (ooScripts IsNot Nothing AndAlso ooScripts.Count > 0) And Not fileSubmitted Then
            ooScripts.Sort(New myOOComparerSorter)
            Dim firstOoScript As myOOScript = ooScripts.First
            curOOScript = firstOoScript
            Dim fi As FileInfo = firstOoScript.FileInfo
            If firstOoScript.Status = myOOScript.myScriptStatus.Waiting Then
                If Not firstOoScript.ASAP Then
                    ' A non-ASAP script whose start time is still in the future stays Waiting and
                    ' is tried again on the next call to moveToRun. For example, with a start of
                    ' 22:00 at 21:30, CompareTo returns a negative value and nothing moves.
                    If (Date.Now.CompareTo(firstOoScript.StartTimeDate) < 0) Then Exit Sub
                End If
                ' The move into the monitored folder raises fswRun's Created event. Its handler
                ' then waits for Completed.txt before filing this script.
                File.Move(fi.FullName, monfolder + "\" + fi.Name)
                fileSubmitted = True
                tbScript.Text = curOOScript.FileInfo.Name
                firstOoScript.StartedTime = Now.ToShortDateString + " - " + Now.ToShortTimeString
                Dim dgr As DataGridViewRow = findRowInDGV(firstOoScript)
                dgr.DefaultCellStyle.BackColor = Color.Green
                firstOoScript.Status = myOOScript.myScriptStatus.Running
                myOOScript.updateDGRow(firstOoScript, dgr)
                ' Scrolls so that the row that was last on screen becomes the top displayed row.
                dgScripts.FirstDisplayedScrollingRowIndex = dgScripts.Rows.GetLastRow(DataGridViewElementStates.Displayed)
                Me.Update()
            End If
        End If
    End Sub
    Sub fswSubmittedEvent(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fswSubmitted.Changed, fswSubmitted.Created
        ' A submission arriving while a script runs waits here, pumping messages, until the
        ' running script is filed.
        While fileSubmitted
            Threading.Thread.Sleep(1000)
            Application.DoEvents()
        End While
        ' Case-insensitive and matches ".dat" anywhere in the path, not only as the extension. A copy
        ' raises Created and Changed, so a file already listed as waiting, or gone, is not added.
        If e.FullPath.ToLower.Contains(".dat") AndAlso File.Exists(e.FullPath) AndAlso
            Not ooScripts.Exists(Function(o) o.Status = myOOScript.myScriptStatus.Waiting AndAlso o.FullFileName = e.FullPath) Then
            Dim ooScript As New myOOScript(e.FullPath)
            ooScripts.Add(ooScript)
            addOOScriptToDataGrid(ooScript)
        End If
        moveToRun()
        Me.Update()
    End Sub
    Sub fswRunEvent(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fswRun.Changed, fswRun.Created
        Do
            'check for completed file
            'test for completed
            While (fileSubmitted And Not File.Exists(monfolder + "\" + completedFileName))
                Threading.Thread.Sleep(1000)
                ' No watcher events are raised while disabled, so files created during a run give
                ' no event; both watchers are re-enabled only once the script is filed.
                fswRun.EnableRaisingEvents = False
                fswSubmitted.EnableRaisingEvents = False
                Application.DoEvents()
            End While
            Try
                If fileSubmitted Then
                    ' Without overwrite, a name already in completed gets a numeric prefix rather
                    ' than replacing the earlier file.
                    moveFile(monfolder + "\" + curOOScript.FileName, compFolder + "\" + curOOScript.FileName, False)
                    Dim dgr As DataGridViewRow = findRowInDGV(curOOScript)
                    dgr.DefaultCellStyle.BackColor = Color.Coral
                    dgr.Cells(0).Value = myOOScript.myScriptStatus.Completed.ToString
                    curOOScript.Status = myOOScript.myScriptStatus.Completed
                    myOOScript.updateDGRow(curOOScript, dgr)
                    fswRun.EnableRaisingEvents = True
                    fswSubmitted.EnableRaisingEvents = True
                    fileSubmitted = False
                    ' Completed.txt is removed so that the next script's wait does not finish at
                    ' once.
                    If File.Exists(monfolder + "\" + completedFileName) Then File.Delete(monfolder + "\" + completedFileName)
                    tbScript.Text = "Waiting"
                    updLogWindow()
                End If
            Catch ex As Exception
                MsgBox("Failed to delete " + completedFileName)
                utils.ArExplorerSelFile(monfolder + "\" + completedFileName, 0)
                ' Any failure in the filing block retries the whole wait-and-file step.
                Continue Do
            End Try
            Exit Do
        Loop
        ' Changed events need nothing further. A Created .dat that still exists is shown, and
        ' another run is attempted.
        If e.ChangeType = WatcherChangeTypes.Changed Then
            'continue with existing fileSubmitted flag set
        Else
            'this is a new file 
            Dim fn As String = e.Name
            If File.Exists(e.FullPath) AndAlso fn.ToLower.Contains(".dat") Then
                tbScript.Text = fn
                Me.Update()
                ooScripts.Sort(New myOOComparerSorter)
                moveToRun()
            End If
        End If

        moveToRun()
        Me.Update()
    End Sub
    ''' <summary>
    ''' Reloads the whole log file into tbLog and moves the caret to its end, so the newest entries
    ''' are visible.
    ''' </summary>
    Private Sub updLogWindow()
        Dim fullpath As String = monfolder + "\" + outOfHoursLogFile
        If File.Exists(fullpath) Then
            tbLog.Text = utils.textFileRead(fullpath, True)
            tbLog.SelectionStart = tbLog.Text.Length
            tbLog.ScrollToCaret()
            Me.Update()
        End If
    End Sub
    ''' <summary>
    ''' Retries until the source no longer exists, showing a message on each failed attempt, so a
    ''' move that keeps failing keeps the loop going. Callers ignore the returned value.
    ''' </summary>
    Private Function moveFile(ByVal fullPath As String, ByVal newFullPath As String, Optional ByVal overwrite As Boolean = False) As Boolean
        Dim retval As Boolean
        While File.Exists(fullPath)
            If File.Exists(newFullPath) Then
                If overwrite Then
                    Try
                        ' After the existing target is deleted the loop exits at once, without the
                        ' source being moved.
                        File.Delete(newFullPath)
                    Catch ex As Exception
                        MsgBox("Failed deletion of " + newFullPath + ". Manual delete required.")
                        utils.ArExplorerSelFile(newFullPath, 0)
                        Continue While
                    End Try
                    Exit While
                Else
                    'move a file adding a numerical alternator
                    Dim i As Integer = 1
                    Dim dir As String = newFullPath.Substring(0, newFullPath.LastIndexOf("\"))
                    Dim filen As String = newFullPath.Substring(newFullPath.LastIndexOf("\") + 1)
                    While File.Exists(dir & "\[" & i & "]" & filen)
                        i += 1
                    End While
                    filen = "[" & i & "]" & filen
                    Try
                        File.Move(fullPath, dir + "\" + filen)
                    Catch ex As Exception
                        MsgBox("Failed move to: " + dir + "\" + filen)
                        Continue While
                    End Try
                    Exit While
                End If
            Else
                Try
                    File.Move(fullPath, newFullPath)
                Catch ex As Exception
                    MsgBox("Failed to move file: " + fullPath)
                    Continue While
                End Try
                Exit While
            End If
        End While
        Return retval
    End Function
    ''' <summary>
    ''' Matches a grid row to the list by file name, owner and submitted value (cells 1, 3 and 4).
    ''' Returns the index of the first match, or -1, which callers rely on to skip rows no longer in
    ''' the list.
    ''' </summary>
    Private Function findOOScript(ByVal dgr As DataGridViewRow) As Integer
        For Each oo As myOOScript In ooScripts
            If dgr.Cells(1).Value = oo.FileInfo.Name AndAlso
                dgr.Cells(3).Value = oo.Owner AndAlso
                dgr.Cells(4).Value = oo.Submitted Then
                Return ooScripts.IndexOf(oo)
            End If
        Next
        'not found
        Return -1
    End Function
    ''' <summary>
    ''' Uses ScriptName rather than FileInfo.Name for cell 1. Rows are never removed from the grid,
    ''' so the same script can match several rows; the last one in grid order is returned, and
    ''' Nothing when none match.
    ''' </summary>
    Private Function findRowInDGV(ByVal oos As myOOScript) As DataGridViewRow
        Dim candidates As New List(Of DataGridViewRow)
        For Each dgr As DataGridViewRow In dgScripts.Rows
            If dgr.Cells(1).Value = oos.ScriptName AndAlso
              dgr.Cells(3).Value = oos.Owner AndAlso
              dgr.Cells(4).Value = oos.Submitted Then
                candidates.Add(dgr)
            End If
        Next
        If candidates.Count = 0 Then
            Return Nothing
        ElseIf candidates.Count = 1 Then
            Return candidates.First
        Else
            Return candidates.Last
        End If
    End Function
    Private Sub readfiles()

        'read submitted out of hours scripts into ooScripts list
        Dim lfi As FileInfo() = utils.getFiles(subFolder, "*.dat", False, False, Nothing)
        ' When no .dat files are found, ooScripts keeps its previous value, an empty list at
        ' start-up, so later submissions can be added to it.
        If lfi Is Nothing Then
            dgScripts.Rows.Clear()
        Else
            ooScripts = New List(Of myOOScript)
            For Each fi As FileInfo In lfi
                Dim ooscript As New myOOScript(fi)
                ooScripts.Add(ooscript)
            Next
            ooScripts.Sort(New myOOComparerSorter)
            Dim scriptStrings As String = ""
            For Each ooScript As myOOScript In ooScripts
                ' Each script's makeString output is concatenated and split back into a table by
                ' stringToArray on the "}" and "{" delimiters, one grid row per script.
                scriptStrings = scriptStrings + ooScript.makeString
            Next
            Dim s(,) As String = utils.stringToArray(scriptStrings, False, "}", "{", -1, -1)
            utils.dataGridViewStuffer(s, dgScripts, False, 64, False, Nothing, True, False, False, Nothing, True)
        End If
        moveToRun()
    End Sub
    Private Sub addOOScriptToDataGrid(ByVal oo As myOOScript)
        ' Same string-to-table route as readfiles for a single script, but passes True as the
        ' third argument and False as the seventh to dataGridViewStuffer.
        Dim s(,) As String = utils.stringToArray(oo.makeString, False, "}", "{", -1, -1)
        utils.dataGridViewStuffer(s, dgScripts, True, 64, False, Nothing, False, False, False, Nothing, True)
        Me.Update()
    End Sub
    ''' <summary>
    ''' Removing Monitoring.txt lets the next start of the form pass the constructor's check and set
    ''' up monitoring again.
    ''' </summary>
    Private Sub ooHoursMonForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'delete Monitoring file
        Try
            File.Delete(monfolder + "\" + monFileName)
        Catch ex As Exception
            MsgBox("Failed to delete: " + monFileName + ". Try and delete manually")
            utils.ArExplorerSelFile(monfolder + "\" + monFileName, 0)
        End Try


    End Sub

    Private Sub tbMonFolder_DblClick(sender As Object, e As EventArgs) Handles tbMonFolder.MouseDoubleClick
        utils.ArExplorer(monfolder, False)
    End Sub

    Private Sub cmdDisable_Click(sender As Object, e As EventArgs) Handles cmdDisable.Click
        If MsgBox("Disable future running of automated out of Hours", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            ' The rename happens in the same folder, e.g. …\AutoOutOfHours.txt becomes
            ' …\disabledAutoOutOfHours.txt. The constructor then exits early because the
            ' automation file is missing.
            Dim newfilename As String = autoFile.Replace(autoFileName, "disabledAutoOutOfHours.txt")
            If File.Exists(newfilename) Then
                Dim er As Exception
                ' Each exception is kept in a variable and checked after the Try, so a failure
                ' shows the folder and stops before the rename is attempted.
                Try
                    File.Delete(newfilename)
                Catch ex As Exception
                    er = ex
                End Try
                If er IsNot Nothing Then
                    MsgBox("Failed Deleting Existing file:" + newfilename)
                    utils.ArExplorerSelFile(autoFolder, 0)
                    Exit Sub
                End If
            End If
            Dim erm As Exception
            Try
                File.Move(autoFile, newfilename)
                MsgBox("Moved file to:" + newfilename)
            Catch ex As Exception
                erm = ex
            End Try
            If erm IsNot Nothing Then
                MsgBox("Failed Moving File:" + autoFile + " to " + newfilename)
                utils.ArExplorerSelFile(autoFolder, 0)
                Exit Sub
            End If
        Else
            ' Answering No or Cancel only shows the automation file in Explorer.
            utils.ArExplorerSelFile(autoFile, 0)
        End If

    End Sub

    Private Sub cmdAbort_Click(sender As Object, e As EventArgs) Handles cmdAbort.Click
        ' Only writes the Abort.txt marker into the monitored folder; the form itself never reads
        ' or removes it.
        utils.textFileWrite(monfolder + "\" + abortFileName, "Abort", False, False, False, False)
    End Sub

    Private Sub ooHoursMonForm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        growBox.update()
    End Sub

    ''' <summary>
    ''' move file to top of list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsRunNow_Click(sender As Object, e As EventArgs) Handles RunNow.Click
        If (dgScripts.SelectedRows.Count > 0) Then
            For Each dgr As DataGridViewRow In dgScripts.SelectedRows
                ' A deleted script has left the list and is skipped.
                If dgr.Visible AndAlso findOOScript(dgr) >= 0 Then
                    dgr.Cells(2).Value = "ASAP"
                    dgr.Cells(5).Value = "ASAP"
                    Dim oo As myOOScript = ooScripts.ElementAt(findOOScript(dgr))
                    oo.Priority = "ASAP"
                    oo.StartTime = "ASAP"
                End If
            Next
        Else
            MsgBox("Nothing selected")
        End If
        Me.Update()
        ' Called so that, if nothing is running, the rescheduled script can start straight away.
        moveToRun()
    End Sub

    ''' <summary>
    ''' Deleting a file will stop it being run at least
    ''' current running file will work try to delete out of dir but will be restored
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmsDeleteItem_Click(sender As Object, e As EventArgs) Handles DeleteItem.Click
        If (dgScripts.SelectedRows.Count > 0) Then
            For Each dgr As DataGridViewRow In dgScripts.SelectedRows
                ' Only a waiting script is still in submitted to be deleted.
                If dgr.Visible AndAlso dgr.Cells(0).Value = myOOScript.myScriptStatus.Waiting.ToString Then
                    Dim s As String = dgr.Cells(1).Value
                    dgr.Cells(0).Value = "Deleted"
                    dgr.DefaultCellStyle.BackColor = Color.PaleVioletRed
                    ' The script is moved out of submitted and into completed with a .del
                    ' extension, and leaves the run list, so it can no longer be picked up.
                    File.Move(subFolder + "\" + s, compFolder + "\" + s.Replace(".dat", ".del"))
                    ' Removal relies on findOOScript, which ignores the status cell just set to
                    ' "Deleted".
                    ooScripts.RemoveAt(findOOScript(dgr))
                End If
            Next
        Else
            MsgBox("Nothing selected")
        End If
        Me.Update()
    End Sub
    Private Sub checkforfail()
        'test for deleted - used from previous session
        While True
            ' Loops only while Completed.txt exists, so a failed delete is retried after the
            ' folder is shown.
            If Not File.Exists(monfolder + "\" + completedFileName) Then Exit Sub
            Try
                ' A Completed.txt left from a previous session means that job ended but was never
                ' filed. Every .dat in the monitored folder is moved to completed, a name already
                ' there getting a numeric prefix.
                fileSubmitted = False
                File.Delete(monfolder + "\" + completedFileName)
                ' The True fourth argument to getFiles here differs from the False used in
                ' readfiles for the submitted folder.
                For Each fi As FileInfo In utils.getFiles(monfolder, "*.dat", False, True, Nothing)
                    moveFile(fi.FullName, compFolder + "\" + fi.Name, False)
                Next

            Catch ex As Exception
                MsgBox("Failed to delete " + completedFileName)
                utils.ArExplorerSelFile(monfolder + "\" + completedFileName, 0)
                Continue While
            End Try
            Exit While
        End While
        Me.Update()
        ''end test for deleted
    End Sub
End Class
