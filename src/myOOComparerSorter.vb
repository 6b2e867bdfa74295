''' <summary>
''' Models a queued script file and orders a queue of such scripts. Each script is built from a file
''' whose lines starting with owner, priority or start carry a value after a '{', and getvals stores
''' those values. priorityNum, ASAP and StartTimeDate derive the sort keys from those strings. The
''' comparer puts unfinished scripts before completed ones, then ASAP starts, then the larger
''' priority value, then the earlier start time, then the earlier submission. Setting Status stamps
''' the start time, end time and run time, and makeString and decodeString write and read a script
''' as one '{'-separated line.
''' </summary>
Class myOOComparerSorter
    Implements Collections.Generic.IComparer(Of myOOScript)


    Public Function Compare(x As myOOScript, y As myOOScript) As Integer Implements Collections.Generic.IComparer(Of myOOScript).Compare
        ' A null on either side compares equal to anything.
        If x Is Nothing Or y Is Nothing Then Return 0
        ' If either script is completed, a completed script goes after one that is not, and two
        ' completed scripts compare equal.
        If x.Status = myOOScript.myScriptStatus.Completed Or y.Status = myOOScript.myScriptStatus.Completed Then
            ' Here at least one side is completed, so if y is not completed then x is, and x goes
            ' after y.
            If y.Status <> myOOScript.myScriptStatus.Completed Then
                Return 1
            Else
                Return If(x.Status = myOOScript.myScriptStatus.Completed, 0, -1)
            End If
        Else
            ' Both scripts are unfinished, and the ASAP flag outranks every other key.
            If x.ASAP = y.ASAP Then
                If x.priorityNum = y.priorityNum Then
                    ' Scripts with the same priority run in start-time order, and the submission
                    ' time (the file's last write time) breaks any remaining tie.
                    If x.StartTimeDate.CompareTo(y.StartTimeDate) <> 0 Then
                        Return x.StartTimeDate.CompareTo(y.StartTimeDate)
                    Else
                        Return x.SubmittedDate.CompareTo(y.SubmittedDate)
                    End If
                Else
                    ' The larger priorities value sorts first, whatever the enum's members are
                    ' numbered.
                    Return If(x.priorityNum > y.priorityNum, -1, 1)
                End If
            Else
                ' The ASAP flags differ at this point, so exactly one of these two lines returns.
                If x.ASAP And Not y.ASAP Then Return -1
                If Not x.ASAP And y.ASAP Then Return 1
            End If
        End If

    End Function

End Class
Public Class myOOScript

    Enum myScriptStatus
        Completed = 0
        Waiting = 1
        Aborted = 2
        Running = 3
    End Enum

    Private _FileInfo As IO.FileInfo
    Private _Owner As String
    Private _Priority As String
    Private _StartTime As String

    Public Sub New()
        mStatus = myScriptStatus.Waiting
    End Sub
    ''' <summary>
    ''' ScriptName and the stored file name get only the bare name, but FullFileName still reads
    ''' back the full path while FileInfo is set. The file's last write time serves as the
    ''' submission time.
    ''' </summary>
    Public Sub New(fi As IO.FileInfo)
        mStatus = myScriptStatus.Waiting
        Me.FileInfo = fi
        FullFileName = fi.Name
        ScriptName = fi.Name
        SubmittedDate = fi.LastWriteTime
        getvals(fi)
    End Sub
    Public Sub New(fpath As String)
        mStatus = myScriptStatus.Waiting
        Dim fi As New IO.FileInfo(fpath)
        Me.FileInfo = fi
        FullFileName = fi.Name
        ScriptName = fi.Name
        SubmittedDate = fi.LastWriteTime
        getvals(fi)
    End Sub

    ''' <summary>
    ''' Fills Owner, Priority, StartTime and StartTimeDate from the file's header lines. Fields with
    ''' no matching line stay Nothing, and ASAP and priorityNum then fail on them.
    ''' </summary>
    Public Sub getvals(ByVal fi As IO.FileInfo)
        'load off the owner, the high low asap
        Dim content() As String = utils.textFileReadLines(fi.FullName, False)
        For Each item In content
            ' Lowercasing means the stored values are lowercase too, so an owner written in
            ' capitals is kept in small letters.
            item = item.ToLower
            If item.IndexOf("owner") = 0 Then
                Dim q() As String = item.Split(New Char() {"{"c})
                ' q(1) is the text between the first and second '{'. A matching line with no '{'
                ' makes q(1) throw an index error.
                Owner = q(1)
            ElseIf item.IndexOf("priority") = 0 Then
                Dim q() As String = item.Split(New Char() {"{"c})
                Priority = q(1)
            ElseIf item.IndexOf("start") = 0 Then
                Dim q() As String = item.Split(New Char() {"{"c})
                StartTime = q(1)
                ' The parsed date is kept even for "asap", but the StartTimeDate getter ignores it
                ' in that case.
                StartTimeDate = utils.stringToDate(q(1), False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' "high" and "low" map to HIGH and LOW in any letter case, and every other text, "asap"
    ''' included, maps to ASAP.
    ''' </summary>
    Public ReadOnly Property priorityNum() As ooHoursMonForm.priorities
        Get
            If Me.Priority.ToLower.Equals("high") Then
                Return ooHoursMonForm.priorities.HIGH
            ElseIf Me.Priority.ToLower.Equals("low") Then
                Return ooHoursMonForm.priorities.LOW
            Else
                Return ooHoursMonForm.priorities.ASAP
            End If
        End Get
    End Property

    Public Property FileInfo() As IO.FileInfo
        Get
            Return _FileInfo
        End Get
        Set(ByVal value As IO.FileInfo)
            _FileInfo = value
        End Set
    End Property

    Public Property Owner() As String
        Get
            Return _Owner
        End Get
        Set(ByVal value As String)
            _Owner = value
        End Set
    End Property

    Public Property Priority() As String
        Get
            Return _Priority
        End Get
        Set(ByVal value As String)
            _Priority = value
        End Set
    End Property

    Public Property StartTime() As String
        Get
            Return _StartTime
        End Get
        Set(ByVal value As String)
            _StartTime = value
        End Set
    End Property

    Public ReadOnly Property ASAP() As Boolean
        Get
            ' The comparison ignores case, so "ASAP" and "Asap" both count.
            Return StartTime.ToLower = "asap"
        End Get
    End Property

    Private mFullFileName As String
    Public Property FullFileName() As String
        Get
            ' FileInfo takes precedence, so the stored name is only returned for scripts built
            ' without a file, such as the default constructor.
            If Not FileInfo Is Nothing Then Return FileInfo.FullName Else Return mFullFileName

        End Get
        Set(ByVal value As String)
            mFullFileName = value
        End Set
    End Property

    Private _ScriptName As String
    Public Property ScriptName() As String
        Get
            Return _ScriptName
        End Get
        Set(ByVal value As String)
            _ScriptName = value
        End Set
    End Property

    Public ReadOnly Property FileName() As String
        Get
            If Not FileInfo Is Nothing Then Return FileInfo.Name
            Return ""
        End Get
    End Property

    Public ReadOnly Property FilePath() As String
        Get
            ' The trailing backslash lets a file name be appended directly.
            If Not FileInfo Is Nothing Then Return FileInfo.DirectoryName & "\"
            Return ""
        End Get
    End Property

    Public ReadOnly Property Submitted() As String
        Get
            ' Only the time of day is shown, so scripts submitted on different days can display
            ' the same text.
            Return Me.SubmittedDate.ToShortTimeString
        End Get
    End Property

    Private mStartDate As Date
    Public Property StartTimeDate() As Date
        Get
            ' An ASAP script reports the current time on every read, so its start never lies in
            ' the future.
            If StartTime.ToLower = "asap" Then
                Return Now
            Else : Return mStartDate
            End If
        End Get
        Set(ByVal value As Date)
            mStartDate = value
        End Set
    End Property

    Private _StartedTime As String
    Public Property StartedTime() As String
        Get
            Return _StartedTime
        End Get
        Set(ByVal value As String)
            _StartedTime = value
        End Set
    End Property

    Private _RunTime As String
    Public Property RunTime() As String
        Get
            Return _RunTime
        End Get
        Set(ByVal value As String)
            _RunTime = value
        End Set
    End Property

    Private _Ended As String
    Public Property Ended() As String
        Get
            Return _Ended
        End Get
        Set(ByVal value As String)
            _Ended = value
        End Set
    End Property

    Private _StartedTimeDate As Date
    Public Property StartedTimeDate() As Date
        Get
            Return _StartedTimeDate
        End Get
        Set(ByVal value As Date)
            _StartedTimeDate = value
        End Set
    End Property

    Private _RunTimeDate As Date
    Public Property RunTimeDate() As Date
        Get
            Return _RunTimeDate
        End Get
        Set(ByVal value As Date)
            _RunTimeDate = value
        End Set
    End Property

    Private _EndedDate As Date
    Public Property EndedDate() As Date
        Get
            Return _EndedDate
        End Get
        Set(ByVal value As Date)
            _EndedDate = value
        End Set
    End Property

    Private _SubmittedDate As Date
    Public Property SubmittedDate() As Date
        Get
            Return _SubmittedDate
        End Get
        Set(ByVal value As Date)
            _SubmittedDate = value
        End Set
    End Property

    Private mStatus As myScriptStatus
    Public Property Status() As myScriptStatus
        Get
            Return mStatus
        End Get
        Set(ByVal value As myScriptStatus)
            ' Setting Running stamps the start. Setting Completed stamps the end and derives
            ' RunTime from the two Date stamps. Other values only change the status.
            If value = myScriptStatus.Running Then
                StartedTime = Now.ToShortDateString & " - " & Now.ToShortTimeString
                StartedTimeDate = Now
            ElseIf value = myScriptStatus.Completed Then
                Ended = Now.ToShortDateString & " - " & Now.ToShortTimeString
                EndedDate = Now
                ' For example, a start at 10:00 and an end at 11:35 give 95 minutes, so RunTime is
                ' 95 \ 60 = 1 hour and 95 Mod 60 = 35 minutes, giving "1:35". If Running was never
                ' set, StartedTimeDate keeps Date's default value and the count runs from that.
                Dim tTotal As Long = DateDiff(DateInterval.Minute, Me.StartedTimeDate, Me.EndedDate)
                ' A run shorter than a minute is shown as one minute, never as zero.
                If tTotal = 0 Then tTotal = 1
                If tTotal < 60 Then
                    Me.RunTime = "0:" & utils.myPadNum(tTotal.ToString, 2)
                Else
                    Dim hours As Long = tTotal \ 60
                    Dim minutes As Long = tTotal Mod 60
                    Me.RunTime = hours & ":" & utils.myPadNum(CStr(minutes), 2)
                End If

            End If
            mStatus = value
        End Set
    End Property

    Public ReadOnly Property makeString() As String
        Get
            ' Nine fields are joined by '{' and closed with '}', and decodeString reads them back
            ' by these positions. FileInfo must be set here.
            Return Status.ToString & "{" & _
                   Me.FileInfo.Name & "{" & _
                   Me.Priority & "{" & _
                   Me.Owner & "{" & _
                   Me.Submitted & "{" & _
                   Me.StartTime & "{" & _
                   Me.StartedTime & "{" & _
                   Me.Ended & "{" & _
                   Me.RunTime & "}"
        End Get
    End Property

    ''' <summary>
    ''' Cells 0, 6, 7 and 8 get the fields that change while a script runs, at the same positions
    ''' these fields take in makeString.
    ''' </summary>
    Public Shared Sub updateDGRow(ByVal oos As myOOScript, ByVal row As DataGridViewRow)
        row.Cells(0).Value = oos.Status.ToString
        row.Cells(6).Value = oos.StartedTime
        row.Cells(7).Value = oos.Ended
        row.Cells(8).Value = oos.RunTime
    End Sub

    Public Function decodeString(str As String) As myOOScript
        ' TrimEnd removes every trailing '}', not just the closing one.
        str = str.TrimEnd(New Char() {"}"c})
        Dim v() As String = str.Split(New Char() {"{"c})
        ' The submitted time at index 4 is not read back.
        Dim j As New myOOScript With {.Status = CType([Enum].Parse(GetType(myScriptStatus), v(0)), myScriptStatus), .FullFileName = v(1), .Priority = v(2), .Owner = v(3), .StartTime = v(5), .StartedTime = v(6), .Ended = v(7), .RunTime = v(8)}

        ' Field 1 holds only the bare file name, so this FileInfo resolves against the current
        ' working directory.
        j.FileInfo = New IO.FileInfo(j.FullFileName)
        j.SubmittedDate = j.FileInfo.LastWriteTime
        Return j

    End Function


End Class
