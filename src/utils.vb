' Shared helpers for a Windows Forms program. They pull numbers and colon-separated dates out of
' text, turn delimited text into a 2D string array and load such an array into a DataGridView,
' read and write text files, and open Windows Explorer at a path. stringToArray fills its result
' through initArray, rows first and columns second, which is the shape dataGridViewStuffer takes.
' myPadNum builds on findFirstNum, and ArExplorerSelFile falls back through wrap, stripQuote,
' getFileNameOrPath and ArExplorer. No state is kept between calls, and many failures show a
' MsgBox and return Nothing or False.
Imports System.IO

Public Class utils

    Public Shared Function IsANumber(str As String) As Boolean
        Return IsNumeric(str)
    End Function


    ''' <summary>
    ''' Zero-pads only a leading number to padCnt characters, so strings that begin with numbers of
    ''' different lengths compare in numeric order as text. PadLeft never shortens, so longer
    ''' numbers stay as they are. Blank input, including Nothing, and strings not starting with a
    ''' numeric character come back unchanged.
    ''' </summary>
    Public Shared Function myPadNum(str As String, Optional padCnt As Integer = 16) As String
        If String.IsNullOrWhiteSpace(str) Then Return str
        If IsANumber(str.Chars(0)) Then
            Dim numS As String = findFirstNum(str)
            ' Only the leading number is padded. With padCnt 5, "12abc" becomes "00012abc".
            Return numS.PadLeft(padCnt, "0") & str.Substring(numS.Length)
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' finds first numeric string within a string start looking at position Start(1 based), return numeric string. Returns disregards
    ''' ending period(aka) decimal point(aka).
    ''' </summary>
    ''' <param name="str"></param>
    ''' <param name="Start"></param>
    ''' <returns></returns>
    Public Shared Function findFirstNum(str As String, Optional Start As Long = 1) As String
        ' Blank input gives Nothing, and a string that IsNumeric accepts as a whole is returned
        ' untouched, without regard to Start.
        If String.IsNullOrWhiteSpace(str) Then Return Nothing
        If IsNumeric(str) Then Return str
        Dim firstNumposn As Long = -1
        Dim lastNumPosn As Long = 0
        Dim foundNum As Boolean = False
        Dim isDecimal As Boolean = False
        If str.Length < 1 Then Return Nothing
        ' Start is 1-based, so scanning begins at index Start - 1.
        For f As Long = Start - 1 To Len(str) - 1
            ' And binds tighter than Or, so any digit matches, while a period matches only after a
            ' digit and only once. For "ab12.5x" the run starts at index 2 and grows through "1",
            ' "2", "." and "5" until "x" ends it, giving "12.5"; in "1.2.3" the second period
            ' stops it at "1.2".
            If str.Chars(f) Like "#" Or str.Chars(f) = "." And foundNum And (Not isDecimal) Then
                If str.Chars(f) = "." Then
                    isDecimal = True
                End If
                If Not foundNum Then
                    foundNum = True
                    firstNumposn = f
                    lastNumPosn = f
                End If
                lastNumPosn = f
            Else
                If foundNum Then
                    Exit For
                End If
            End If
        Next f
        ' Both positions are inclusive, so the length is end minus start plus one.
        If firstNumposn >= 0 Then
            Return str.Substring(firstNumposn, (lastNumPosn - firstNumposn) + 1)
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Fields are joined with colons and not zero padded, so a month of 3 is written "3";
    ''' stringToDate reads this form back.
    ''' </summary>
    Public Shared Function dateToString(d As Date) As String
        'in case you want to save time in something like an excel cell for sorting
        Return d.Year & ":" & d.Month & ":" & d.Day & ":" & d.Hour & ":" & d.Minute & ":" & d.Second
    End Function

    ''' <summary>
    ''' Expects whole-number fields in dateToString's order, at least three, or six when hours are
    ''' kept; dstr must not be Nothing, since ToLower is called on it first.
    ''' </summary>
    Public Shared Function stringToDate(dstr As String, Optional ignoreHours As Boolean = False) As Date

        If dstr.ToLower = "asap" Then Return Date.MinValue 'always comes before any other, never equals

        Dim darr As String() = dstr.Split(":")

        Dim dint As List(Of Integer) = New List(Of Integer)
        For Each s As String In darr
            Dim dval As Integer = CInt(s) 'throws error if string and not convertible to int
            dint.Add(dval)
        Next

        Dim darr_int As Integer() = dint.ToArray

        ' Missing fields, which make the index fail, and out-of-range values, which DateTime
        ' rejects, both give Date.MinValue, the same value "asap" gives; a field CInt cannot
        ' convert throws above and reaches the caller.
        Try

            ' With ignoreHours only the first three fields are read, so a three-field string
            ' parses only when it is set; fields after the sixth are never read.
            If ignoreHours Then
                Return New DateTime(darr_int(0), darr_int(1), darr_int(2), 0, 0, 0, DateTimeKind.Local)
            Else
                Return New DateTime(darr_int(0), darr_int(1), darr_int(2), darr_int(3), darr_int(4), darr_int(5), DateTimeKind.Local)
            End If


        Catch ex As Exception

            Return Date.MinValue

        End Try


    End Function

    ''' <summary>
    ''' Lists matching files, searching subfolders only when cbsubdir is set, then drops names
    ''' matching ignoreWild. A missing folder gives Nothing, with a message unless quiet.
    ''' </summary>
    Public Shared Function getFiles(folder As String, Optional searchFor As String = "*.*", Optional cbsubdir As Boolean = False, Optional quiet As Boolean = False, Optional ignoreWild As String = Nothing) As FileInfo()



        If Directory.Exists(folder) = False Then

            If quiet = False Then
                MsgBox("The folder " & folder & " doesn't exist." & vbLf)
            End If
            Return Nothing

        End If


        Dim dir As DirectoryInfo = New IO.DirectoryInfo(folder)

        Dim searchOpt = IO.SearchOption.AllDirectories


        If cbsubdir Then

            searchOpt = IO.SearchOption.AllDirectories


        Else

            searchOpt = IO.SearchOption.TopDirectoryOnly

        End If

        ' Exceptions from GetFiles, such as for a folder that cannot be read, are not caught here.
        Dim allFiles() As FileInfo = dir.GetFiles(searchFor, searchOpt)

        ' With no matches, Nothing and a message come back only when quiet is False; a quiet call
        ' goes on and returns the empty array.
        If allFiles.Length = 0 And quiet = False Then
            MsgBox("No files in folder " & folder & " criteria " & searchFor & " were found.")

            Return Nothing
        End If

        If ignoreWild IsNot Nothing Then
            Dim al As List(Of IO.FileInfo) = New List(Of IO.FileInfo)
            For Each f As FileInfo In allFiles
                ' Like uses Visual Basic pattern syntax, so ignoreWild "*.bak" keeps "a.txt" and
                ' drops "a.bak"; matches fall into the empty branch and are left out.
                If f.Name Like ignoreWild Then

                Else
                    al.Add(f)
                End If
            Next
            Return al.ToArray
        End If

        Return allFiles

    End Function


    Public Shared Function stringToArray(ByVal str As String, Optional ByVal dropFirstVal As Boolean = False, Optional ByVal splitLineChar As String = vbNewLine, Optional ByVal fieldSplitChar As String = ",", Optional nRows As Integer = -1, Optional nCols As Integer = -1) As String(,)
        'takes a delimited text and converts into a 2d array for easy reference.  This is useful for temporary values.
        'dropFirstVal is for when csv rows and our list starts with a key, ex 0017,"Firstname","lastname", and you just want to sort and use firstname and lastname

        Dim arr() As String

        If str Is Nothing Then Return Nothing

        ' CChar keeps only the first character of each separator, so the default vbNewLine splits
        ' on the carriage return alone and every later line keeps a leading line feed, which the
        ' Trim calls below remove.
        arr = str.Split(CChar(splitLineChar))

        Dim lastRow As Long = arr.GetUpperBound(0)
        ' For "a,b" & vbNewLine & "c,d" & vbNewLine the pieces are "a,b", a line feed plus "c,d",
        ' and a lone line feed; the last trims to empty, so lastRow drops from 2 to 1.
        If arr(arr.GetUpperBound(0)).Trim.Length = 0 Then
            'If last row is Empty than just ignore, These are probably results from a filesystem.getFiles(These don't return empty last rows
            lastRow = lastRow - 1
        End If


        ' lastCol ends as the largest field upper bound of any row; rows "a,b" and "c,d,e" give 2,
        ' so the result has three columns.
        Dim lastCol As Long

        'get max col count of any row
        For i As Integer = 0 To lastRow
            Dim carr() As String = arr(i).Trim.Split(CChar(fieldSplitChar))
            If carr.GetUpperBound(0) > lastCol Then
                lastCol = carr.GetUpperBound(0)
            End If
        Next

        If dropFirstVal = True Then
            lastCol = lastCol - 1
        End If

        Dim finalLastRow As Long = lastRow
        ' nRows and nCols are upper bounds, not counts, and can only enlarge the result: nRows 9
        ' on two lines gives ten rows, the extra eight left as empty strings.
        If nRows <> -1 And nRows > finalLastRow Then
            finalLastRow = nRows
        End If
        If nCols <> -1 And nCols > lastCol Then
            lastCol = nCols
        End If
        Dim results(finalLastRow, lastCol) As String
        ' Every cell starts as an empty string, so padding rows, empty lines and empty fields are
        ' never Nothing.
        initArray(results)


        For r As Integer = 0 To finalLastRow

            If r <= arr.GetUpperBound(0) AndAlso String.IsNullOrEmpty(arr(r)) = False Then

                Dim carr() As String = arr(r).Trim.Split(CChar(fieldSplitChar))

                If dropFirstVal = True Then
                    ' Each field moves left by one and the key is skipped, so "0017,x,y" puts "x"
                    ' in column 0 and "y" in column 1.
                    For a As Integer = 0 To carr.GetUpperBound(0) - 1
                        If String.IsNullOrEmpty(carr(a + 1)) = False Then
                            results(r, a) = carr(a + 1).Trim
                        End If
                    Next
                Else
                    For a As Integer = 0 To carr.GetUpperBound(0)
                        If String.IsNullOrEmpty(carr(a)) = False Then
                            results(r, a) = carr(a).Trim
                        End If
                    Next
                End If

            End If

        Next


        Return results

    End Function

    ''' <summary>
    ''' Replaces only Nothing entries with val, changing the caller's array, and returns that array
    ''' as Object since no return type is declared.
    ''' </summary>
    Public Shared Function initArray(ByRef arr() As String, Optional ByVal val As String = "")
        For i = 0 To arr.GetUpperBound(0)
            If arr(i) Is Nothing Then
                arr(i) = val
            End If
        Next
        Return arr
    End Function

    ''' <summary>
    ''' By default every cell is set to val; with onlyNothingVals only unset cells change, and since
    ''' a Nothing string compares equal to "" in Visual Basic, cells holding "" count as unset too.
    ''' </summary>
    Public Shared Function initArray(ByRef arr(,) As String, Optional ByVal val As String = "", Optional ByVal onlyNothingVals As Boolean = False)
        For i = 0 To arr.GetUpperBound(0)
            For j = 0 To arr.GetUpperBound(1)
                If onlyNothingVals Then
                    If arr(i, j) = Nothing Then
                        arr(i, j) = val
                    End If
                Else
                    arr(i, j) = val
                End If
            Next
        Next
        Return arr
    End Function


    ''' <summary>
    ''' Steps run in this order: clearing, building columns from headers on a grid with no visible
    ''' columns, removing columns not named in headers, adding filler columns, writing header texts,
    ''' adding rows, then restoring saved widths.
    ''' </summary>
    Public Shared Function dataGridViewStuffer(impList As String(,),
                                               ByRef dGrid As DataGridView,
                                               Optional NoClear As Boolean = False,
                                               Optional iconsize As Integer = 64,
                                               Optional hideID As Boolean = False,
                                               Optional headers() As String = Nothing,
                                               Optional clearRowsIfFilled As Boolean = False,
                                               Optional clearAll As Boolean = False,
                                               Optional resolveColumns As Boolean = False,
                                               Optional selectString As String = Nothing,
                                               Optional resetColumnModes As Boolean = True
                                              ) As Boolean


        If impList Is Nothing Then
            MsgBox("No list to assign to DataGridView")
            Return False
        End If

        'collect desired widths
        Dim nWidths As New SortedList(Of Integer, Integer)
        ' Widths are keyed by column index before any clearing or removal, and are later put back
        ' on whatever column then holds each index.
        For Each c As DataGridViewColumn In dGrid.Columns
            nWidths.Add(c.Index, c.Width)
        Next

        ' Any error in this block, such as headers being Nothing when the grid has no visible
        ' columns, is swallowed and the method goes on with the grid as it is.
        Try

            If dGrid Is Nothing Then Return False
            dGrid.SuspendLayout()


            'these should never happen together, but if clearRowsIfFilled and clearAll are both false, which is default will just add rows and ignore columns.
            If clearAll Then
                dGrid.Rows.Clear()
                dGrid.Columns.Clear()
            End If

            If clearRowsIfFilled Then
                dGrid.Rows.Clear()
            End If

            ' Columns are built only when none is visible, as after clearAll or on a fresh grid; a
            ' header named exactly "Select" becomes a checkbox column.
            If dGrid.Columns.GetColumnCount(DataGridViewElementStates.Visible) = 0 Then

                For Each s As String In headers

                    If s = "Select" Then

                        dGrid.Columns.Add(New DataGridViewColumn With {.HeaderText = s, .CellTemplate = New DataGridViewCheckBoxCell, .SortMode = DataGridViewColumnSortMode.Automatic, .AutoSizeMode = DataGridViewAutoSizeColumnMode.None})

                    Else

                        Dim n As Integer = dGrid.Columns.Add(s, s)
                        dGrid.Columns(n).AutoSizeMode = DataGridViewAutoSizeColumnMode.None

                    End If
                Next

                ' Extra data columns are named after the last header plus a number: headers "A"
                ' and "B" with four data columns add "B1" and "B2", and headers is replaced so the
                ' later header pass names them too.
                If impList.GetUpperBound(1) > headers.GetUpperBound(0) Then

                    Dim nheads As List(Of String) = headers.ToList

                    For cc As Integer = headers.GetUpperBound(0) To impList.GetUpperBound(1) - 1
                        Dim lastname As String = headers.Last & cc.ToString
                        Dim n As Integer = dGrid.Columns.Add(lastname, lastname)
                        dGrid.Columns(n).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        nheads.Add(lastname)
                    Next

                    headers = nheads.ToArray

                End If


            End If


            If NoClear = False Then
                dGrid.Rows.Clear()

            End If

            If clearRowsIfFilled And dGrid.Rows.Count > 0 Then
                dGrid.Rows.Clear()

            End If


        Catch ex As Exception


        End Try

        For cc As Integer = 0 To dGrid.ColumnCount - 1
            Try
                Dim cname As String = dGrid.Columns(cc).HeaderText.ToLower

                If cname.Contains("path") OrElse cname.Contains("file path") Then
                    Exit For
                End If

            Catch ex As Exception

            End Try

        Next

        If headers IsNot Nothing AndAlso resolveColumns Then

            Dim toRemove As List(Of Integer) = New List(Of Integer)

            For Each col As DataGridViewColumn In dGrid.Columns
                If headers.Contains(col.HeaderText) Then
                Else
                    toRemove.Add(col.Index)
                End If
            Next

            If toRemove.Count > 0 Then
                ' Indices were collected in ascending order, so removing from the highest down
                ' keeps the remaining ones valid.
                For co As Integer = toRemove.Count - 1 To 0 Step -1
                    dGrid.Columns.RemoveAt(toRemove(co))
                Next
            End If
        End If

        Dim rowList As List(Of DataGridViewRow) = New List(Of DataGridViewRow)
        Dim filled As Boolean = True
        If impList IsNot Nothing Then
            Try

                ' "Info" columns are added until every impList column has one, each named from the
                ' count at that moment, such as "col3".
                While impList.GetUpperBound(1) > dGrid.ColumnCount - 1
                    dGrid.Columns.Add("col" & dGrid.ColumnCount, "Info")
                End While

                If headers IsNot Nothing Then
                    'Add Headers MINBYPASSSAFEGUARD
                    Dim headCnt As Integer = System.Math.Min(headers.Count, dGrid.ColumnCount) - 1
                    ' headCnt is the last index both headers and the grid have, so a shorter
                    ' headers list leaves later header texts as they were.
                    For i As Integer = 0 To headCnt
                        dGrid.Columns(i).HeaderText = headers(i)
                    Next
                End If

                For Y As Integer = 0 To impList.GetUpperBound(0)
                    Dim rowx As DataGridViewRow = New DataGridViewRow
                    rowx.CreateCells(dGrid)
                    For Z As Integer = 0 To impList.GetUpperBound(1)
                        'Looking for things such as "R\A\B" for combobox option in a Select
                        Try
                            ' For "R\A\B" in a combo box cell, "A" and "B" are added to that
                            ' cell's choices when missing and "R" becomes the value; a value with
                            ' no backslash is added as its own choice.
                            If rowx.Cells(Z).GetType = GetType(DataGridViewComboBoxCell) Then
                                Dim vstr() As String = impList(Y, Z).Split("\")
                                Dim cBoxCell As DataGridViewComboBoxCell = CType(rowx.Cells(Z), DataGridViewComboBoxCell)
                                If vstr.GetUpperBound(0) > 0 Then
                                    For onstr As Integer = 1 To vstr.GetUpperBound(0)
                                        If cBoxCell.Items.Contains(vstr(onstr)) = False Then
                                            cBoxCell.Items.Add(vstr(onstr))
                                        End If
                                    Next
                                Else
                                    If vstr.GetUpperBound(0) = 0 Then
                                        If cBoxCell.Items.Contains(vstr(0)) = False Then
                                            cBoxCell.Items.Add(vstr(0))
                                        End If
                                    End If
                                End If
                                rowx.Cells(Z).Value = vstr(0)
                            Else
                                rowx.Cells(Z).Value = impList(Y, Z)
                            End If
                        Catch ex As Exception
                            'caught possibility of a grid of unequal rows. Ignore.
                        End Try

                    Next
                    rowList.Add(rowx)
                Next
                dGrid.Rows.AddRange(rowList.ToArray)

            Catch ex As Exception
                ' Failures outside the per-cell handler, such as while adding columns or the rows,
                ' make the result False.
                filled = False
            End Try


        End If

        ' Each column whose index existed before the call gets its saved width back with fixed
        ' sizing; newer columns keep their defaults.
        If resetColumnModes Then
            For i As Integer = 0 To dGrid.ColumnCount - 1
                If nWidths.ContainsKey(i) Then
                    dGrid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    dGrid.Columns(i).Width = nWidths(i)
                End If
            Next
        End If

        dGrid.ResumeLayout()

        ' False comes from a missing list or grid, or from a failure while building or adding the
        ' rows.
        Return filled

    End Function


#Region "file read/write functions"

    ''' <summary>
    ''' Returns the whole file as text, or Nothing when the trimmed name is not an existing file.
    ''' The missing-file message obeys quiet, but a read failure always shows one and then gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function textFileRead(ByVal file_Name As String, Optional ByVal quiet As Boolean = True) As String

        file_Name = file_Name.Trim

        If Not File.Exists(file_Name) Then

            If quiet = False Then

                MsgBox("textFileRead failure " & vbNewLine & file_Name & " does not exist.")

            End If
            Return Nothing


        End If


        Try

            Return File.ReadAllText(file_Name)


        Catch ex As Exception

            MsgBox("Failed reading file " & file_Name & vbNewLine & ex.Message)


        End Try


    End Function

    ''' <summary>
    ''' Unlike textFileRead, both the missing-file and read-failure messages always show, and both
    ''' cases give Nothing.
    ''' </summary>
    Public Shared Function textFileReadLines(ByVal file_Name As String, Optional ByVal ignoreCommentLines As Boolean = False) As String()

        If Not File.Exists(file_Name) Then

            MsgBox(file_Name & " does not exist. Aborted")
            Return Nothing


        End If

        Try

            If ignoreCommentLines = False Then
                Return File.ReadAllLines(file_Name)
            End If

            Dim al As List(Of String) = New List(Of String)

            For Each line As String In File.ReadAllLines(file_Name)
                ' Blank lines and lines whose first non-space character is "#" are dropped and the
                ' rest trimmed, so "  a=1 " becomes "a=1"; OrElse keeps Chars(0) from being read
                ' on a blank line.
                If String.IsNullOrWhiteSpace(line) OrElse line.Trim.Chars(0) = "#" Then

                Else

                    al.Add(line.Trim)

                End If
            Next

            Return al.ToArray

        Catch ex As Exception

            MsgBox("Failed reading file " & file_Name & vbNewLine & ex.Message & ex.StackTrace)

        End Try


    End Function

    Public Shared Function textFileWrite(ByVal file_Name As String,
                                         ByVal str As String,
                                         Optional ByVal append As Boolean = False,
                                         Optional ByVal noDuplicates As Boolean = False,
                                         Optional backup As Boolean = False,
                                         Optional unicode As Boolean = False
                                        ) As Boolean


        ' The existing file is moved aside first, so even with append set the write then starts a
        ' new file.
        If backup Then
            If File.Exists(file_Name) Then
                ' "log.txt" and "log" are both backed up as "log.bak", replacing any earlier backup.
                Dim backupName As String = Path.ChangeExtension(file_Name, ".bak")
                If File.Exists(backupName) Then
                    File.Delete(backupName)
                End If
                File.Move(file_Name, backupName)
            End If
        End If

        ' When str already appears anywhere in the file, nothing is written and True is returned;
        ' this runs after the backup step, so a file just moved aside leaves nothing to compare
        ' against.
        If noDuplicates = True Then


            Dim existing As String = ""
            If File.Exists(file_Name) Then
                existing = File.ReadAllText(file_Name)
            End If
            If existing.Contains(str) Then
                Return True
            End If

        End If

        Try

            ' Without unicode the text is written as UTF-8, with it as UTF-16; each call encodes
            ' only its own text, so appends should use the setting the file was started with.
            If append = False Then
                If unicode Then
                    File.WriteAllText(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    File.WriteAllText(file_Name, str)
                End If
            Else
                If unicode Then
                    File.AppendAllText(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    File.AppendAllText(file_Name, str)
                End If
            End If

            Return True

        Catch ex As Exception

            ' Only the write is guarded; errors from the backup move or the duplicate read reach
            ' the caller instead.
            MsgBox("Failed writing string to file " & file_Name & vbNewLine & ex.Message & ex.StackTrace)
            Return False

        End Try

    End Function

#End Region


    ''' <summary>
    ''' Opens Explorer at a folder, or with selectFile shows the path selected without checking it
    ''' exists. True means Shell started Explorer and returned a nonzero process ID.
    ''' </summary>
    Public Shared Function ArExplorer(filepath As String, Optional selectFile As Boolean = False) As Boolean

        ' A drive path with doubled backslashes is collapsed, so "C:\\a\\b" becomes "C:\a\b"; a
        ' network path such as "\\server\share" has no colon and keeps its leading pair.
        If filepath.Contains(":") AndAlso filepath.Contains("\\") Then
            filepath = filepath.Replace("\\", "\")
        End If

        If Directory.Exists(filepath) = False And selectFile = False Then

            Clipboard.SetText(filepath)

            If MsgBoxResult.Yes = MsgBox("Unable to find folder: " & vbNewLine & filepath & vbNewLine & vbNewLine &
                                         "Open deepest found folder?" & vbNewLine & vbNewLine &
                                         "Note: Path has been copied to clipboard.",
                                         MsgBoxStyle.YesNoCancel) Then

                ' Walks up one segment at a time until a folder exists and opens it: for a missing
                ' "C:\a\b\c" with only "C:\a" present it tries "C:\a\b", then "C:\a". False is
                ' returned even when an ancestor opens.
                Dim ind As Integer = filepath.LastIndexOf("\")
                Dim pathfind As String = filepath
                While ind <> -1
                    pathfind = pathfind.Substring(0, ind).TrimEnd("\"c)
                    If Directory.Exists(pathfind) Then
                        ArExplorer(pathfind)
                        Return False
                    Else
                        ind = pathfind.LastIndexOf("\")
                    End If
                End While

                MsgBox("Unable to find any of this folder path.")

                Return False

            End If

            Return False

        Else

            If selectFile Then

                Return Shell("explorer /select,""" & filepath & """", AppWinStyle.NormalFocus, False) <> 0

            Else

                Return Shell("explorer """ & filepath & """", AppWinStyle.NormalFocus, False) <> 0

            End If


        End If

    End Function

    ''' <summary>
    ''' For "C:\d\f.txt" this gives "f.txt", or "C:\d\" with ReturnPath, keeping the trailing
    ''' backslash; trimFileSuffix turns the name into "f". Nothing or empty input gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function getFileNameOrPath(str As String, Optional ReturnPath As Boolean = False, Optional trimFileSuffix As Boolean = False) As String

        If str Is Nothing Or str = "" Then Return ""
        Dim iPos As Integer


        If trimFileSuffix Then

            Dim suffixPos As Integer = InStrRev(str, ".")
            ' With trimFileSuffix, a string without any period comes back whole, even when
            ' ReturnPath is set.
            If suffixPos = 0 Then
                Return str
            ElseIf suffixPos > InStrRev(str, "\") Then
                str = Left(str, suffixPos - 1)
            End If

        End If

        iPos = InStrRev(str, "\")

        'Not found if Zero
        If iPos = 0 Then
            Return str
        End If

        If ReturnPath Then
            Return Left(str, iPos)
        End If

        Return Right(str, str.Length - iPos)

    End Function


    ''' <summary>
    ''' provides double quotes around a string. If string already has double quotes pealaway and double the remaning ones.
    ''' </summary>
    ''' <param name="s1">input string</param>
    ''' <param name="addcomma">adds a comma after wrapped in quotes</param>
    ''' <param name="WrapAtCommas">Puts quotes around each comma</param>
    ''' <returns></returns>
    Public Shared Function wrap(ByVal s1 As String, Optional ByVal addcomma As Boolean = False, Optional ByVal WrapAtCommas As Boolean = False, Optional ByVal trailChar As String = ",") As String

        If s1 Is Nothing Then s1 = ""


        If WrapAtCommas Then s1 = s1.Replace(",", """,""")

        If InStr(s1, """") = 0 Then
            s1 = """" & s1 & """"
        Else
            ' A string that starts and ends with a quote loses every leading and trailing quote,
            ' then inner quotes are doubled: "a"b" becomes a"b, then "a""b".
            If s1.IndexOf(""""c) = 0 And (s1.LastIndexOf(""""c) = s1.Length - 1) Then
                s1 = s1.TrimStart(""""c).TrimEnd(""""c)
            End If
            s1 = s1.Replace("""", """""")
            s1 = """" & s1 & """"
        End If

        If addcomma Then s1 = s1 & trailChar

        Return s1

    End Function


    ''' <summary>
    ''' Removes surrounding double quotes, then surrounding single quotes; TrimStart and TrimEnd
    ''' drop every repeated one.
    ''' </summary>
    Public Shared Function stripQuote(s1 As String) As String

        If Left(s1, 1) = """" And Right(s1, 1) = """" Then
            s1 = s1.TrimStart(""""c).TrimEnd(""""c)
        End If

        If Left(s1, 1) = "'" And Right(s1, 1) = "'" Then
            s1 = s1.TrimStart("'"c).TrimEnd("'"c)
        End If

        Return s1

    End Function


    ''' <summary>
    ''' Tries the path as given, then quoted by wrap, then unquoted by stripQuote, selecting the
    ''' first that exists as a file; otherwise it falls back to folders as ArExplorer does. The wait
    ''' runs before any check.
    ''' </summary>
    Public Shared Function ArExplorerSelFile(filepath As String, Optional waitForMilliSeconds As Integer = 0) As Boolean

        'bad timing in registry queries, this is an evolution of sorts

        Threading.Thread.Sleep(waitForMilliSeconds)

        If filepath.Contains(":") AndAlso filepath.Contains("\\") Then
            filepath = filepath.Replace("\\", "\")
        End If

        If File.Exists(filepath) Then

            Return Shell("explorer /select,""" & filepath & """", AppWinStyle.NormalFocus, False) <> 0

        ElseIf File.Exists(wrap(filepath)) Then

            Return Shell("explorer /select," & wrap(filepath), AppWinStyle.NormalFocus, False) <> 0

        ElseIf File.Exists(stripQuote(filepath)) Then

            Return Shell("explorer /select,""" & stripQuote(filepath) & """", AppWinStyle.NormalFocus, False) <> 0

        End If


        'file not found, go for folder location, else go for deepest known folder via dialog.
        If File.Exists(filepath) Or Directory.Exists(filepath) Then
            ' Only an existing folder gets here, since existing files returned above; for "C:\a\b"
            ' its parent "C:\a\" opens and False is still returned.
            ArExplorer(getFileNameOrPath(filepath, True))
            Return False
        End If


        Clipboard.SetText(filepath)

        If MsgBoxResult.Yes = MsgBox("Unable to find file: " & vbNewLine & filepath & vbNewLine & vbNewLine &
                                     "Open deepest found folder?" & vbNewLine & vbNewLine &
                                     "Note: Path has been copied to clipboard.",
                                     MsgBoxStyle.YesNoCancel) Then

            Dim ind As Integer = filepath.LastIndexOf("\")
            Dim pathfind As String = filepath
            While ind <> -1
                pathfind = pathfind.Substring(0, ind).TrimEnd("\"c)
                If Directory.Exists(pathfind) Then
                    ArExplorer(pathfind)
                    Return False
                Else
                    ind = pathfind.LastIndexOf("\")
                End If
            End While

            MsgBox("Unable to find any of this folder path.")

            Return False

        End If

        Return False

    End Function


End Class
