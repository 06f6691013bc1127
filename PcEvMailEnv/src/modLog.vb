Imports System.IO

'/*==========================================================================*/
'/* 機能：エラートレースログ出力（Log\yyyyMMdd.log に追記）                  */
'/*==========================================================================*/
Module modLog

    ''' <summary>
    ''' Each call appends one timestamped line naming funcnm, followed by the exception text. The
    ''' file name takes today's date, so each day gets its own file.
    ''' </summary>
    Public Sub WriteTraceLog(ByVal funcnm As String, ByVal ex As Exception)
        Dim logfldr As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log")
        'フォルダ存在チェック
        If Directory.Exists(logfldr) = False Then
            ' AppendAllText creates the file but not the folder.
            Directory.CreateDirectory(logfldr)
        End If
        File.AppendAllText(Path.Combine(logfldr, Now.ToString("yyyyMMdd") & ".log"), _
            Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & funcnm & vbCrLf & ex.ToString() & vbCrLf)
    End Sub

End Module
