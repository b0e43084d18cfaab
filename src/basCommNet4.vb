Module basCommNet4
    Public Sub pSleepDoEvents(mSec As Long)
        'Sleep しながら DoEvents する '
        Dim i As Long
        ' Waits in 10 ms steps, so 25 waits 30 ms.
        For i = 0 To mSec - 1 Step 10
            Threading.Thread.Sleep(10)
            Windows.Forms.Application.DoEvents()
        Next i
    End Sub
    Public Function pURLDecode(strIn As String) As String
        'RFC2396準拠の%エンコードをデコードする
        '+記号はBASE64でも使用するため、変換しない'
        pURLDecode = strIn
        Try
            ' Encoding + as %2B keeps UrlDecode from turning it into a space.
            pURLDecode = System.Net.WebUtility.UrlDecode(Replace(strIn, "+", "%2B"))
        Catch ex As Exception
        End Try

    End Function

End Module
