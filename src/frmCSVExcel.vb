''' <summary>
''' Converts a comma- or tab-separated text file into a new, visible Excel workbook through Office
''' interop, writing every cell as text. A file comes either as the single command-line argument,
''' handled once when the form is first shown, after which the application exits, or by dragging it
''' over the form. mbolEvents mutes the drag and option handlers while loading or converting, and
''' mbolStop, set by the stop button, is polled inside loops that pump messages with DoEvents.
''' mPrevFileFull remembers the last dragged path so it is not converted again until an option
''' changes. The quote option is read from an ini file on Load and written back on closing.
''' </summary>
Public Class frmCSVExcel
    ''' <summary>
    ''' True while Load or a conversion runs; DragEnter and both option handlers return at once
    ''' while it is set, so a drag during conversion is ignored and the control changes made in Load
    ''' do not count as user changes.
    ''' </summary>
    Private mbolEvents As Boolean = False
    ''' <summary>
    ''' Raised only by CmdStop_Click and reset to False at the start and end of each conversion; the
    ''' loops check it once per line or record.
    ''' </summary>
    Private mbolStop As Boolean = False
    ''' <summary>
    ''' Path of the last dragged file, whether converted or refused for its extension; cleared when
    ''' the encoding or quote option changes so the same file can be converted again with the new
    ''' setting.
    ''' </summary>
    Private mPrevFileFull As String = ""
    Private mbolShown As Boolean = False
    Private Sub frmCSVExcel_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        pGetSaveFormSetting(eGetSave.eSave, Me, False, False, True, False, False, False)
        ' Writes this form's own ini file holding the quote checkbox state.
        Call GetSaveFormSetting(eGetSave.eSave)
    End Sub

    Private Sub frmCSVExcel_Load(sender As Object, e As EventArgs) Handles Me.Load
        pGetSaveFormSetting(eGetSave.eGet, Me, False, False, True, False, False, False)
        mbolEvents = True

        Me.TopMost = True
        Me.AllowDrop = True
        Me.objProgressBar.Visible = False
        Me.CmdStop.Visible = False
        Me.lblMessage.Text = ""

        ' Only these two texts are mapped to an encoding in ExecuteExcelTextFieldParser; any other
        ' text leaves its Shift_JIS default.
        Me.CmbCharCode.Items.Add("SJIS")
        Me.CmbCharCode.Items.Add("UTF8")
        Me.CmbCharCode.Text = "SJIS"

        ' The get branch checks ChkChar34 before reading the file, so a missing ini file or key
        ' leaves quoted-field handling on.
        Call GetSaveFormSetting(eGetSave.eGet)
        mbolEvents = False
    End Sub
    Private Sub frmCSVExcel_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim cmds() As String
        Dim strFileCSV As String
        Dim strExtendName As String = ""
        Dim strMess As String = ""

        ' Guards against running the command-line conversion more than once.
        If mbolShown Then Exit Sub
        mbolShown = True

        cmds = System.Environment.GetCommandLineArgs
        ' Index 0 of GetCommandLineArgs is the program itself, so a length of 2 means exactly one
        ' argument; any other count leaves the form waiting for a drag.
        If cmds.Length <> 2 Then
            '引数がない場合、実行されている。
            Exit Sub
        End If

        strFileCSV = cmds(1)
        strExtendName = pGetFileName2ExtendNameNet(strFileCSV)
        ' The extension is compared in lower case, so "data.CSV" passes.
        If strExtendName.ToLower <> "csv" Then
            strMess = "CSVファイル以外は処理できません."
            strMess = strMess & vbCrLf & "拡張子は、csvが対象です."
            strMess = strMess & vbCrLf & "選択されたファイルの拡張子は、" & strExtendName
            MessageBox.Show(Me, strMess, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        mbolEvents = True

        Dim objColor As System.Drawing.Color = Me.BackColor
        ' The blue background marks the form as busy, and DoEvents repaints it before the long,
        ' blocking conversion starts.
        Me.BackColor = System.Drawing.Color.Blue
        System.Windows.Forms.Application.DoEvents()
        Call ExecuteExcelTextFieldParser(strFileCSV)

        mbolEvents = False
        Me.BackColor = objColor
        ' The workbook stays open in Excel because the conversion makes Excel visible rather than
        ' quitting it.
        System.Windows.Forms.Application.Exit()

    End Sub

    ''' <summary>
    ''' Conversion starts as soon as a file is dragged over the form, not when it is dropped;
    ''' DragDrop does no processing.
    ''' </summary>
    Private Sub frmCSVExcel_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter

        If mbolEvents = True Then Exit Sub

        ' GetData gives Nothing when the drag carries no file list, which is checked next.
        Dim files() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
        Dim strMess As String = ""
        Dim strExtendName As String = ""

        If files Is Nothing Then Exit Sub

        Me.lblMessage.Text = ""

        If files.Length > 1 Then
            strMess = "複数のファイルは取込できません."
            MessageBox.Show(Me, strMess, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf mPrevFileFull <> files(0) Then

            strExtendName = pGetFileName2ExtendNameNet(files(0))
            Select Case strExtendName.ToLower()
                Case "csv"
                    ' The outer test compares paths exactly and this one ignores case, so the
                    ' message appears only for the previous path with different letter case; the
                    ' exact same path does nothing at all.
                    If files(0).ToLower() = mPrevFileFull.ToLower() Then
                        Me.lblMessage.Text = "二重処理はできません"
                    Else
                        ' Turning off AllowDrop and raising mbolEvents keeps a second drag from
                        ' starting while DoEvents pumps messages during the conversion.
                        Me.AllowDrop = False
                        mbolEvents = True

                        Dim objColor As System.Drawing.Color = Me.BackColor
                        Me.BackColor = System.Drawing.Color.Blue
                        System.Windows.Forms.Application.DoEvents()

                        ' The option controls are locked so encoding and quote handling cannot
                        ' change in the middle of a file.
                        Me.CmbCharCode.Enabled = False
                        Me.ChkChar34.Enabled = False

                        Call ExecuteExcelTextFieldParser(files(0))
                        Me.CmbCharCode.Enabled = True
                        Me.ChkChar34.Enabled = True
                        ' Recorded even when the conversion was stopped or hit an error, since
                        ' both are handled inside the conversion; dragging the same file again
                        ' then does nothing until an option changes.
                        mPrevFileFull = files(0)

                        mbolEvents = False
                        Me.BackColor = objColor
                        Me.Focus()
                        System.Windows.Forms.Application.DoEvents()
                        Me.lblMessage.Text = ""
                        Me.AllowDrop = True
                    End If
                Case Else
                    strMess = "CSVファイル以外は処理できません."
                    strMess = strMess & vbCrLf & "拡張子は、csvが対象です."
                    strMess = strMess & vbCrLf & "選択されたファイルの拡張子は、" & strExtendName
                    MessageBox.Show(Me, strMess, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Remembering the refused path keeps the warning from reappearing each time
                    ' the same file is dragged over the form.
                    mPrevFileFull = files(0)
            End Select
        End If

        System.Windows.Forms.Application.DoEvents()

    End Sub
    Private Sub frmCSVExcel_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then Exit Sub
        ' Only sets the Copy effect when the data holds a file list.
        e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub CmdStop_Click(sender As Object, e As EventArgs) Handles CmdStop.Click
        ' The stop takes effect at the loop's next check, which DoEvents lets this click reach;
        ' disabling the button prevents repeated clicks.
        mbolStop = True
        System.Windows.Forms.Application.DoEvents()
        Me.CmdStop.Enabled = False

    End Sub

    Private Sub ChkChar34_CheckedChanged(sender As Object, e As EventArgs) Handles ChkChar34.CheckedChanged
        If mbolEvents = True Then Exit Sub
        ' Clearing the remembered path lets the same file be converted again with the new quote
        ' setting.
        mPrevFileFull = ""
    End Sub


    Private Sub CmbCharCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbCharCode.SelectedIndexChanged
        If mbolEvents = True Then Exit Sub
        ' Same reason as for the quote checkbox: a new encoding allows reconverting the same file.
        mPrevFileFull = ""

    End Sub

    ''' <summary>
    ''' Reads the whole file as Shift-JIS, then writes each line into a row by splitting on commas,
    ''' with no quote handling.
    ''' </summary>
    Private Sub ExecuteExcel(ByVal strFileCSV As String)
        Me.objProgressBar.Visible = True
        Dim strDataAll As String = ""
        Dim intLen As Integer = 0
        Dim strMess As String = ""
        Dim bolAppStarted As Boolean = False
        Dim appExcel As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim objWB As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim objWS As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim lngIndex As Long = 0
        Dim strDataArray() As String = Nothing

        Dim strDataLines() As String = Nothing
        Dim intCNT As Integer = -1
        Dim objStrStream As System.IO.StreamReader = Nothing
        Me.CmdStop.Visible = True
        Me.CmdStop.Enabled = True
        mbolStop = False

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            objStrStream = New System.IO.StreamReader(strFileCSV, System.Text.Encoding.GetEncoding("Shift-JIS"))

            Do
                strDataAll = objStrStream.ReadLine

                ' VB treats Nothing as equal to "", so blank lines and the end-of-file Nothing are
                ' both skipped here, and the Is Nothing test below ends the loop.
                If strDataAll <> "" Then
                    intCNT += 1
                    ' The array grows by one for each non-empty line, so its length is the number
                    ' of rows to write.
                    ReDim Preserve strDataLines(intCNT)
                    strDataLines(intCNT) = strDataAll
                    If mbolStop = True Then
                        Exit Do
                    End If
                End If
                If strDataAll Is Nothing Then
                    Exit Do
                End If

            Loop

            If strDataLines IsNot Nothing AndAlso strDataLines.Length <> 0 Then

                appExcel = New Microsoft.Office.Interop.Excel.Application()

                bolAppStarted = True
                appExcel.DisplayAlerts = False
                appExcel.EnableEvents = False
                appExcel.ScreenUpdating = False
                appExcel.Workbooks.Add()
                appExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
                objWB = appExcel.ActiveWorkbook
                objWS = objWB.ActiveSheet

                objWS.Cells.Select()
                ' Formatting every cell as text before writing keeps values such as 001 or 1-2 as
                ' typed instead of turning them into numbers or dates.
                appExcel.Selection.NumberFormatLocal = "@"

                objWS.Range("A1").Select()

                ' One more than the row count, so Value, at most Length - 1, stays within range.
                Me.objProgressBar.Maximum = strDataLines.Length + 1
                Me.objProgressBar.Minimum = 0
                Me.objProgressBar.Value = 0
                '１行毎に処理する

                For lngIndex = 0 To strDataLines.Length - 1
                    If mbolStop = True Then
                        Exit For
                    End If
                    ' Messages are pumped on every row except multiples of 100, which lets a stop
                    ' click be seen during the write.
                    If lngIndex Mod 100 <> 0 Then System.Windows.Forms.Application.DoEvents()
                    Me.objProgressBar.Value = lngIndex
                    strDataAll = strDataLines(lngIndex)
                    ' InStr is 1-based and returns 0 when there is no comma; such a line goes
                    ' whole into column A.
                    intLen = InStr(strDataAll, ",")
                    If intLen = 0 Then
                        objWS.Cells(lngIndex + 1, 1).value = strDataAll
                        Continue For
                    End If
                    strDataArray = Split(strDataAll, ",")
                    ' For "a,b,c" at index 0 the three values fill A1:C1; a comma inside quotes
                    ' also splits, so "x,y" in quotes gives two cells.
                    objWS.Range(objWS.Cells(lngIndex + 1, 1), objWS.Cells(lngIndex + 1, strDataArray.Length)).Value = strDataArray
                Next
            End If

        Catch ex As Exception
            strMess = "処理エラーがありました."
            MessageBox.Show(Me, strMess, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If objStrStream IsNot Nothing Then objStrStream.Close()
            ' Once Excel has started, restoring its settings and showing it hands the workbook to
            ' the user, even after an error or a stop. Excel is never quit here.
            If bolAppStarted Then
                appExcel.DisplayAlerts = True
                appExcel.EnableEvents = True
                appExcel.ScreenUpdating = True
                appExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
                appExcel.Visible = True
            End If
            Me.objProgressBar.Visible = False
            Me.objProgressBar.Value = 0
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        mbolStop = False

        Me.CmdStop.Visible = False

    End Sub

    ''' <summary>
    ''' Works in two passes: a StreamReader pass gathers the non-empty lines to size the progress
    ''' bar and choose the delimiter, then a TextFieldParser pass in the chosen encoding reads the
    ''' records written to Excel.
    ''' </summary>
    Private Sub ExecuteExcelTextFieldParser(ByVal strFileCSV As String)
        Me.objProgressBar.Visible = True
        Dim strDataAll As String = ""
        Dim strMess As String = ""
        Dim bolAppStarted As Boolean = False
        Dim appExcel As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim objWB As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim objWS As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim lngIndex As Long = 0
        Dim strDataArray() As String = Nothing

        Dim strDataLines() As String = Nothing
        Dim intCNT As Integer = -1

        Dim strEncoding As String = "Shift_JIS"
        Dim strDelimiter As String = ""
        Dim objStrStreamParse As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        Me.CmdStop.Visible = True
        Me.CmdStop.Enabled = True
        mbolStop = False

        Select Case Me.CmbCharCode.Text.ToLower()
            Case "sjis"
                strEncoding = "Shift_JIS"
            Case "utf8"
                strEncoding = "UTF-8"
        End Select

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            objStrStreamParse = New Microsoft.VisualBasic.FileIO.TextFieldParser(strFileCSV, System.Text.Encoding.GetEncoding(strEncoding))

            ' This first pass always decodes as Shift-JIS whatever the combo says; its lines serve
            ' only for the row count and delimiter detection.
            Dim objStrStream As System.IO.StreamReader = New System.IO.StreamReader(strFileCSV, System.Text.Encoding.GetEncoding("Shift-JIS"))


            Do
                strDataAll = objStrStream.ReadLine

                If strDataAll <> "" Then
                    intCNT += 1
                    ReDim Preserve strDataLines(intCNT)
                    strDataLines(intCNT) = strDataAll
                    If mbolStop = True Then
                        Exit Do
                    End If
                    ' The delimiter is picked from the first non-empty line (index 0): tab if
                    ' that line holds one, otherwise comma.
                    If intCNT = 0 Then
                        If strDelimiter.Length = 0 Then
                            If strDataAll.IndexOf(vbTab) > -1 Then
                                strDelimiter = vbTab
                            Else
                                strDelimiter = ","
                            End If
                        End If
                    End If

                End If
                If strDataAll Is Nothing Then
                    Exit Do
                End If

            Loop

            objStrStream.Close()


            ' Exit Try still runs Finally, but bolAppStarted is still False, so an empty file opens
            ' no Excel.
            If strDataLines Is Nothing OrElse strDataLines.Length = 0 Then Exit Try

            objStrStreamParse.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            objStrStreamParse.SetDelimiters(strDelimiter)
            ' With the box checked, a,"b,c" parses as two fields, a and b,c; unchecked, it gives
            ' three fields with the quote characters kept.
            objStrStreamParse.HasFieldsEnclosedInQuotes = ChkChar34.Checked
            ' Leading and trailing spaces in fields are kept as they are.
            objStrStreamParse.TrimWhiteSpace = False

            appExcel = New Microsoft.Office.Interop.Excel.Application()

            bolAppStarted = True
            appExcel.DisplayAlerts = False
            appExcel.EnableEvents = False
            appExcel.ScreenUpdating = False
            appExcel.Workbooks.Add()
            appExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
            objWB = appExcel.ActiveWorkbook
            objWS = objWB.ActiveSheet

            objWS.Cells.Select()
            appExcel.Selection.NumberFormatLocal = "@"

            objWS.Range("A1").Select()

            ' Sized from the first pass's non-empty line count, plus one so the last value fits.
            Me.objProgressBar.Maximum = strDataLines.Length + 1
            Me.objProgressBar.Minimum = 0
            Me.objProgressBar.Value = 0
            '１行毎に処理する
            Do While Not objStrStreamParse.EndOfData
                If mbolStop = True Then
                    Exit Do
                End If
                If lngIndex Mod 100 <> 0 Then System.Windows.Forms.Application.DoEvents()
                Me.objProgressBar.Value = lngIndex
                ' Each call returns one record, possibly spanning several physical lines; the row
                ' number advances only after a write, so rows stay consecutive.
                strDataArray = objStrStreamParse.ReadFields
                ' For the record a<tab>b at index 0, the range is A1:B1 and the two values fill
                ' it.
                objWS.Range(objWS.Cells(lngIndex + 1, 1), objWS.Cells(lngIndex + 1, strDataArray.Length)).Value = strDataArray
                lngIndex += 1
            Loop

        Catch ex As Exception
            strMess = "処理エラーがありました."
            MessageBox.Show(Me, strMess, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' The parser is closed on every path, including an early Exit Try for an empty file.
            If objStrStreamParse IsNot Nothing Then objStrStreamParse.Close()
            If bolAppStarted Then
                appExcel.DisplayAlerts = True
                appExcel.EnableEvents = True
                appExcel.ScreenUpdating = True
                appExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
                appExcel.Visible = True
            End If
            Me.objProgressBar.Visible = False
            Me.objProgressBar.Value = 0
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        mbolStop = False

        Me.CmdStop.Visible = False
    End Sub
    ''' <summary>
    ''' Loads or saves the quote checkbox in an ini file named from the executable route name, an
    ''' underscore, this form's Name and .ini.
    ''' </summary>
    Private Sub GetSaveFormSetting(ByVal bolGet As eGetSave)
        Dim strRootPath As String = ""
        Dim strFileName As String = ""
        Dim strData As String
        Dim intLen As Integer = 0
        Dim strKey As String
        Dim fs2 As System.IO.StreamReader
        Dim sw As System.IO.StreamWriter
        Dim strValue As String = ""
        Dim bolValue As Boolean = False


        strRootPath = pGetPath2NasubyAppSettingExeRoute()

        strFileName = pAdd_PathFile(strRootPath, pGetApp2RouteExecuteName() & "_" & Me.Name & ".ini")

        ' The get branch reads key:value lines; the save branch rewrites the whole file.
        If bolGet = eGetSave.eGet Then  ''設定を取り込む処理
            Me.ChkChar34.Checked = True
            If Not IO.File.Exists(strFileName) Then Exit Sub

            fs2 = New System.IO.StreamReader(strFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))

            Try
                Do
                    strData = fs2.ReadLine

                    If strData <> "" Then
                        ' The key keeps its colon, so "CHKCHAR34:False" yields key "CHKCHAR34:"
                        ' and value "False", which unchecks the box; the header line "# File Make
                        ' Date:..." also has a colon but falls into Case Else.
                        intLen = InStr(strData, ":")
                        If intLen > 0 Then
                            strKey = Mid(strData, 1, intLen)
                            strValue = Mid(strData, intLen + 1)
                            ' Only TRUE in any letter case counts as True; every other value
                            ' becomes False.
                            If UCase(strValue) = "TRUE" Then
                                bolValue = True
                            Else
                                bolValue = False
                            End If
                            Select Case strKey
                                Case "CHKCHAR34:"
                                    Me.ChkChar34.Checked = bolValue
                                Case Else
                                    '''Ｄｏ Ｎｏｔｈｉｎｇ 
                            End Select
                        End If
                    End If
                    If strData Is Nothing Then
                        Exit Do
                    End If
                Loop
                fs2.Close()
            Catch ex As Exception
            End Try
        Else
            ''ファイルが存在すれば、削除
            If System.IO.File.Exists(strFileName) Then
                Try
                    System.IO.File.Delete(strFileName)
                Catch ex As Exception
                End Try
                ' If the old file could not be deleted, the save is skipped without notice.
                If System.IO.File.Exists(strFileName) Then Exit Sub
            End If
            ''保存処理
            sw = New System.IO.StreamWriter(strFileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                sw.WriteLine("------------------------------------------------------")
                sw.WriteLine("# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
                sw.WriteLine("------------------------------------------------------")

                ' Concatenating a Boolean gives "True" or "False", which the get branch reads back
                ' through its UCase comparison.
                sw.WriteLine("CHKCHAR34:" & Me.ChkChar34.Checked)
                sw.Close()
            Catch ex As Exception

            End Try

        End If

    End Sub

End Class
