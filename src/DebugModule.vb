Imports System.IO

Module DebugModule
    Public Const log_dir = "C:\valvivo_log"
    Public Const DebugLog As String = "VALVIVO330DL.LOG"
    ''' <summary>
    ''' Because this is a compile-time False, PrintLog writes nothing; switching it to True turns on
    ''' file logging everywhere.
    ''' </summary>
    Public Const DebugMode As Boolean = False

    'デバック用のログ出力
    Public Sub PrintLog(pMsg As String)
        ' Any exception is swallowed so that logging can never interrupt the caller.
        Try
            If DebugMode Then
                create_logdir()
                ' Each call appends one timestamped line; AppendAllText creates the file when it
                ' does not exist yet.
                File.AppendAllText(log_dir & "\" & DebugLog, Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & pMsg & vbCrLf)
            End If
        Catch ex As Exception
        End Try
    End Sub
    'Logディレクトリの出力
    Private Function create_logdir() As Boolean
        ' Returns False only when creating the folder throws; PrintLog ignores the result.
        create_logdir = True
        Try
            If Directory.Exists(log_dir) = False Then
                Directory.CreateDirectory(log_dir)
            End If
        Catch ex As Exception
            create_logdir = False
        End Try
    End Function
End Module
