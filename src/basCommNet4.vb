''' <summary>
''' Stores per-user settings and handles paths and text for a Windows Forms app: it builds paths
''' under the roaming application data folder, saves and restores a form's location in a text file
''' named from the executable and form, pauses while pumping messages, and percent-decodes strings.
''' The form routine gets its file path from the folder and name helpers, and the folder is created
''' on each lookup.
''' </summary>
Module basCommNet4
    Public Enum eGetSave
        eGet    '設定を取り込む
        eSave   '設定を保存する
    End Enum
    ''' <summary>
    ''' Mid from position 2 drops the leading dot, so an empty extension gives "".
    ''' </summary>
    Public Function pGetFileName2ExtendNameNet(strPath As String) As String
        'ファイルの拡張子を「.」なしで返す（ない場合は""）'
        pGetFileName2ExtendNameNet = Mid(System.IO.Path.GetExtension(strPath), 2)
    End Function
    Public Function pGetPath2NasubyAppSettingExeRoute() As String
        '設定ファイルを置くフォルダ（ApplicationData\Nasuby\AppSetting）、ない場合は作成する'
        pGetPath2NasubyAppSettingExeRoute = pAdd_PathFile(pAdd_PathFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Nasuby"), "AppSetting")
        ' An existing folder is left as it is, so each call simply makes sure it is there.
        System.IO.Directory.CreateDirectory(pGetPath2NasubyAppSettingExeRoute)
    End Function
    Public Function pGetApp2RouteExecuteName() As String
        '実行中のプログラムのファイル名（拡張子なし）'
        pGetApp2RouteExecuteName = System.IO.Path.GetFileNameWithoutExtension(Windows.Forms.Application.ExecutablePath)
    End Function
    Public Function pAdd_PathFile(strPath As String, strFile As String) As String
        'フォルダとファイル名を区切り文字でつなぐ'
        pAdd_PathFile = System.IO.Path.Combine(strPath, strFile)
    End Function
    ''' <summary>
    ''' Of the option flags, only bolLocation changes what happens; the rest are ignored.
    ''' </summary>
    Public Sub pGetSaveFormSetting(bolGet As eGetSave, frm As Form, bolSize As Boolean, bolWindowState As Boolean, bolLocation As Boolean, bolTopMost As Boolean, bolFont As Boolean, bolColor As Boolean)
        'フォームの設定を取り込む・保存する（位置のみ）'
        Dim strFileName As String = pAdd_PathFile(pGetPath2NasubyAppSettingExeRoute(), pGetApp2RouteExecuteName() & "_" & frm.Name & "_Form.ini")
        Dim strData() As String
        If Not bolLocation Then Exit Sub
        ' Any read, parse or write failure is swallowed, leaving the form and file unchanged.
        Try
            If bolGet = eGetSave.eGet Then
                If Not System.IO.File.Exists(strFileName) Then Exit Sub
                ' For "LOCATION:120,45", Mid skips nine characters, giving "120,45", so X is 120
                ' and Y is 45.
                strData = Split(Mid(System.IO.File.ReadAllText(strFileName).Trim(), Len("LOCATION:") + 1), ",")
                frm.Location = New Drawing.Point(CInt(strData(0)), CInt(strData(1)))
            Else
                System.IO.File.WriteAllText(strFileName, "LOCATION:" & frm.Location.X & "," & frm.Location.Y)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub pSleepDoEvents(mSec As Long)
        'Sleep しながら DoEvents する '
        Dim i As Long
        ' Waits in 10 ms steps, so 25 waits 30 ms.
        For i = 0 To mSec - 1 Step 10
            ' Sleep blocks this thread, and DoEvents after each step lets pending window messages
            ' run.
            Threading.Thread.Sleep(10)
            Windows.Forms.Application.DoEvents()
        Next i
    End Sub
    Public Function pURLDecode(strIn As String) As String
        'RFC2396準拠の%エンコードをデコードする
        '+記号はBASE64でも使用するため、変換しない'
        pURLDecode = strIn
        ' If decoding throws, the input is returned unchanged.
        Try
            ' Encoding + as %2B keeps UrlDecode from turning it into a space.
            pURLDecode = System.Net.WebUtility.UrlDecode(Replace(strIn, "+", "%2B"))
        Catch ex As Exception
        End Try

    End Function

End Module
