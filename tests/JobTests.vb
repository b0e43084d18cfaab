Imports System.Diagnostics

''' <summary>
''' Each test drives the program's own window through TestForm, whose Drop returns the printed sheet
''' rows and whose Messages gathers the text of each message box closed during a drop.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' One random folder under the temp path for each instance, so fixed names such as "data.csv"
    ''' never meet files from another run.
    ''' </summary>
    Private ReadOnly mFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' Shift_JIS by default, matching the SJIS choice the window starts with; the full path is
    ''' returned so it can go straight into Drop.
    ''' </summary>
    Private Function Csv(name As String, text As String, Optional encoding As String = "Shift_JIS") As String
        Dim strPath As String = Path.Combine(mFolder, name)
        File.WriteAllText(strPath, text, System.Text.Encoding.GetEncoding(encoding))
        Return strPath
    End Function

    <Fact>
    Public Sub StartOpensTheDropWindow()
        Using form As New TestForm
            Assert.True(form.Visible And form.TopMost And form.AllowDrop)
            Assert.Equal({"SJIS", "UTF8"}, form.Encodings.Items.Cast(Of String))
            Assert.Equal("SJIS", form.Encodings.Text)
            Assert.True(form.Quoting.Visible)
            Assert.True(form.Controls("StatusStrip1").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DropWritesEachRowIntoANewSheet()
        Using form As New TestForm
            form.Quoting.Checked = True
            ' The blank line gives no sheet row, and with quoting on "a,b" stays one cell while
            ' the second field comes back as 007.
            Dim strCSV As String = Csv("comma.csv", "名前,番号" & vbCrLf & vbCrLf & """a,b"",007" & vbCrLf)
            Assert.Equal({"名前" & vbTab & "番号", "a,b" & vbTab & "007"}, form.Drop(strCSV))
            ' The import leaves the file closed, free to be opened for writing.
            File.Open(strCSV, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
            ' A tab-separated file splits on tabs only, so the comma in y,z stays inside its cell.
            Assert.Equal({"x" & vbTab & "y,z", "1" & vbTab & "2"}, form.Drop(Csv("tab.csv", "x" & vbTab & "y,z" & vbCrLf & "1" & vbTab & "2")))
            Assert.Empty(form.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub DropReadsUtf8AndOneLineFiles()
        Using form As New TestForm
            form.Encodings.Text = "UTF8"
            ' Written as UTF-8 and read with UTF8 chosen; the two trailing line feeds add no rows.
            Assert.Equal({"日本語" & vbTab & "テキスト"}, form.Drop(Csv("utf8.csv", "日本語,テキスト" & vbLf & vbLf, "UTF-8")))
            ' A file with no line ending still gives its one row.
            Assert.Equal({"single" & vbTab & "row"}, form.Drop(Csv("one.csv", "single,row")))
            Assert.Empty(form.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub DropRulesRefuseOtherFilesAndRepeats()
        Dim strCSV As String = Csv("data.csv", """a,b"",c")
        Using form As New TestForm
            form.Quoting.Checked = True
            ' Two paths at once are refused, and so is a file not ending in .csv; neither shows a
            ' sheet, and each leaves one message, checked at 192 by its first line.
            Assert.Empty(form.Drop(strCSV, Csv("other.csv", "x")))
            Assert.Empty(form.Drop(Csv("data.txt", "x")))
            Assert.Equal({"複数のファイルは取込できません.", "CSVファイル以外は処理できません."}, form.Messages.Select(Function(m) m.Split(vbCrLf)(0)))

            Assert.Equal({"a,b" & vbTab & "c"}, form.Drop(strCSV))
            ' Dropping the same path again, even in upper case, is refused through the status line
            ' rather than a box, so the message count is still 2 at 203.
            Assert.Empty(form.Drop(strCSV))
            Assert.Empty(form.Drop(strCSV.ToUpper()))
            Assert.Equal("二重処理はできません", form.Status)

            form.Quoting.Checked = False
            ' With quoting off the quotes stay in the text and the comma between them splits the
            ' field, giving three cells.
            Assert.Equal({"""a" & vbTab & "b""" & vbTab & "c"}, form.Drop(strCSV))
            form.Encodings.Text = "UTF8"
            ' After the quoting or encoding choice changes, the same path is accepted again.
            Assert.Single(form.Drop(strCSV))
            Assert.Equal(2, form.Messages.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ImportErrorShowsAMessageAndTheRowsWrittenBefore()
        Using form As New TestForm
            form.Quoting.Checked = True
            ' The unclosed quote on the second row fails the import, yet the row written before it
            ' is still shown.
            Assert.Equal({"ok" & vbTab & "row"}, form.Drop(Csv("bad.csv", "ok,row" & vbCrLf & """open" & vbCrLf)))
            Assert.Equal({"処理エラーがありました."}, form.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsTheImportWithTheRowsWrittenSoFar()
        ' 20000 rows keep the import running past the first 100 ms tick.
        Dim strCSV As String = Csv("long.csv", String.Join(vbCrLf, Enumerable.Range(1, 20000).Select(Function(i) i & ",x")))
        Using form As New TestForm
            Dim stopButton As Button = form.Controls("CmdStop")
            ' Replacing OnTick means message boxes are not closed here; Stop is clicked at the
            ' first tick where it shows.
            form.OnTick = Sub() If stopButton.Visible Then stopButton.PerformClick()
            Dim rows() As String = form.Drop(strCSV)
            Assert.InRange(rows.Length, 1, 19999)
            ' Stopping keeps an unbroken run of rows from the first, in file order.
            Assert.Equal(Enumerable.Range(1, rows.Length).Select(Function(i) i & vbTab & "x"), rows)
            Assert.False(stopButton.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineImportsTheFileAndExits()
        Dim start As New ProcessStartInfo("mono", """" & GetType(frmCSVExcel).Assembly.Location & """ """ & Csv("cmd.csv", """a,b"",c" & vbCrLf & "1,2") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        ' No settings file here: quoting is on, as at a first run.
        start.EnvironmentVariables("XDG_CONFIG_HOME") = mFolder
        Using program As Process = Process.Start(start)
            Dim output As String = program.StandardOutput.ReadToEnd()
            ' Standard output is read to its end before waiting, so a full pipe cannot hold the
            ' program; the wait is bounded at 60 seconds.
            Assert.True(program.WaitForExit(60000))
            Assert.Equal({"a,b" & vbTab & "c", "1" & vbTab & "2"}, TestForm.SheetRows(output))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsKeepQuotingAndLocationBetweenRuns()
        Using form As New TestForm
            form.Quoting.Checked = False
            form.Location = New Drawing.Point(123, 45)
            ' Closing stores the quoting choice and the window position, which the next window
            ' reads back.
            form.Close()
        End Using
        Using form As New TestForm
            Assert.False(form.Quoting.Checked)
            Assert.Equal(New Drawing.Point(123, 45), form.Location)
        End Using
    End Sub
End Class
