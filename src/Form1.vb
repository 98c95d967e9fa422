Imports Microsoft.Win32
Imports System.Net
Imports System.IO
Imports System.ComponentModel
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' Launcher form: it reads the arguments, checks the web connection, then either starts the
''' existing exe or deletes it and downloads a fresh copy, and ends the process on every path.
''' </summary>
Public Class Form1

    Private AppPath As String = ""
    ''' <summary>
    ''' Created on first use in localSaveFile, then disposed and reset in the completion handler.
    ''' </summary>
    Private downloadClient As WebClient = Nothing 'ダウンロード用オブジェクト

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PrintLog("TorveRen 起動")
        gTestFlag = False
        System.Net.ServicePointManager.Expect100Continue = False
        ' The Or adds TLS 1.2 to the protocols already enabled without removing any.
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolTypeExtensions.Tls12

        cmds = System.Environment.GetCommandLineArgs()

        ' Examples: "v=..." gives force overwrite, "tst" gives normal start in test mode, and "abc
        ' TST" gives normal start with the test flag set by the second argument.
        If cmds.Length > 1 Then    '厳密にはcmds(0) = 実行されたアプリケーション名、cmds(1)はコマンドライン
            Dim tstr As String = cmds(1).Trim()
            If tstr.StartsWith("v=") Then
                gBoot = _BOOT_OPT._FORCE_OVERWRITE    '強制上書き
            ElseIf tstr.ToUpper() = "TST" Then
                gTestFlag = True
                gBoot = _BOOT_OPT._NORMAL_START    '通常起動
            Else
                gBoot = _BOOT_OPT._NORMAL_START    '通常起動
            End If
            If cmds.Length > 2 Then
                If cmds(2).ToUpper() = "TST" Then
                    gTestFlag = True
                End If
            End If
        Else
            ' With no arguments at all the mode is force overwrite, so a bare launch always
            ' replaces the exe.
            gBoot = _BOOT_OPT._FORCE_OVERWRITE    '強制上書き
        End If

        AppInitFunc()
        PrintLog("App初期化")

        ' The result decides the next step: exit (-1), continue (0), or ask for proxy credentials
        ' (2).
        NetStatus = checkWebConnect()

        Select Case NetStatus
            Case -1 ' ERR_NO_NET
                PrintLog("WEB接続NG")
                MsgBox("インターネットへの接続が確認できませんでした。" & vbCrLf & "終了します。", MsgBoxStyle.Critical)
                ' End stops the process right away, so nothing after this runs.
                Me.Close()
                End
            Case 0 ' NORMAL
                PrintLog("WEB接続OK")
            Case 2 ' NEED_PROXY
                PrintLog("PROXY設定必要")
                'プロキシ要認証の場合はここで設定
                ProxyUser = ""
                ProxyPass = ""
                Dim dlg As ProxyAuth = New ProxyAuth()
                dlg.ShowDialog()
                dlg.Dispose()
        End Select

        AppPath = Common.GetAppPath()
        PrintLog("現在PATH：" & AppPath)
        'EXEファイルの確認
        If File.Exists(AppPath & "\" & ExeFile) = True Then
            'EXEファイルがあれば
            If gBoot = _BOOT_OPT._FORCE_OVERWRITE Then
                ' システムからコマンドがくると、上書きで起動される。
                File.Delete(AppPath & "\" & ExeFile)
                ' Once the old file is removed, execution falls through to the download, the same
                ' path taken when no exe was present.
                PrintLog(AppPath & "\" & ExeFile & "削除")
            Else
                'Exeを実行
                System.Diagnostics.Process.Start(AppPath & "\" & ExeFile)
                ' After starting the existing exe, the launcher ends itself.
                Me.Close()
                End
            End If
        End If
        'Exeのダウンロード
        getNewExeFile()
    End Sub
    Private Sub AppInitFunc()
        lblMSG.Text = ""
        ' This maximum is temporary; the progress handler replaces it with the byte count once the
        ' size is known.
        PBar.Maximum = 100
        PBar.Value = 0
    End Sub
    Private Sub getNewExeFile()
        PrintLog("VALVIVO10000.exeのダウンロード関数")
        Dim pPath As String = ""
        ' On success pPath holds the download URL; on failure a non-blank pPath is shown to the
        ' user as the message.
        Dim ret As Boolean = getNewProgramFilePath(cmds, pPath)
        If ret = True Then
            localSaveFile(pPath)
        Else
            If pPath.Trim() <> "" Then
                PrintLog(pPath & " が受信できませんでした")
                MsgBox(pPath)
            Else
                PrintLog("VALVIVO10000.exe がダウンロードできる状態にありません。")
                MsgBox("VALVIVO10000.exe がダウンロードできる状態にありません。")
            End If

            ' The process ends only on failure; on success the method returns while the download
            ' runs asynchronously.
            Me.Close()
            End
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Me.Close()
        End
    End Sub

    Private Sub localSaveFile(pURL As String)
        Dim SavePath As String = AppPath & "\" & ExeFile

        PrintLog(pURL & "のダウンロード開始 → " & SavePath)
        Dim url1 As Uri = New Uri(pURL)
        ' The client and its handlers are created only once, so the handlers are never attached
        ' twice.
        If downloadClient Is Nothing Then
            downloadClient = New WebClient()
            downloadClient.Proxy = WebRequest.GetSystemWebProxy()
            '/* プロキシ認証が必要な場合の記載*/
            If NetStatus = 2 Then
                downloadClient.Proxy.Credentials = New NetworkCredential(Common.ProxyUser, Common.ProxyPass)
            End If
            ' Unlike Form1_Load, this replaces the whole protocol set with TLS 1.1 and 1.2.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12

            AddHandler downloadClient.DownloadProgressChanged, New DownloadProgressChangedEventHandler(AddressOf downloadClient_DownloadProgressChanged)
            AddHandler downloadClient.DownloadFileCompleted, New AsyncCompletedEventHandler(AddressOf downloadClient_DownloadFileCompleted)
        End If
        ' Returns immediately; the progress and completion handlers drive the rest of the flow.
        downloadClient.DownloadFileAsync(url1, SavePath)
    End Sub

    Private Sub downloadClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        '長さの分からないダウンロードでは TotalBytesToReceive が -1 になる
        If e.TotalBytesToReceive >= 0 Then
            If PBar.Maximum <> e.TotalBytesToReceive Then
                ' Example: for a total of 2,000,000 and 500,000 received, the bar shows a quarter
                ' and the label reads "25% (2,000,000byte 中 500,000byte)".
                PBar.Maximum = e.TotalBytesToReceive
            End If
            PBar.Value = e.BytesReceived
        End If
        lblMSG.Text = e.ProgressPercentage().ToString() & "% (" & e.TotalBytesToReceive.ToString("0,0") & "byte 中 " & e.BytesReceived.ToString("0,0") & "byte) " & "ダウンロードが終了しました。"
        ' Refresh repaints the controls immediately instead of waiting for the next paint.
        PBar.Refresh()
        lblMSG.Refresh()
    End Sub
    Private Sub downloadClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' Becomes True only when the download was neither cancelled nor failed.
        Dim isComp As Boolean = False
        If e.Cancelled Then
            PrintLog("ダウンロード：キャンセルされました")
            lblMSG.Text = "キャンセルされました。"
        ElseIf e.Error IsNot Nothing Then
            PrintLog("ダウンロード：" & e.Error.Message)
            lblMSG.Text = "エラー:{" & e.Error.Message & "}"
        Else
            PrintLog("ダウンロード：完了しました")
            lblMSG.Text = "ダウンロードが完了しました。"
            isComp = True
        End If
        ' The message box appears for every outcome and blocks until it is dismissed, before any
        ' launch.
        MsgBox(lblMSG.Text)
        downloadClient.Dispose()
        downloadClient = Nothing
        If isComp = True Then
            ' The new exe is started only on success; the process ends in every case.
            System.Diagnostics.Process.Start(AppPath & "\" & ExeFile)
        End If
        Me.Close()
        End

    End Sub
    '成功した場合0、プロキシ認証必要:2がかえり、その他は失敗
    Public Function checkWebConnect() As Integer
        ' ret carries over between the two attempts, so an earlier 407 result can survive a later
        ' failure.
        Dim ret As Integer = 0
        Dim chk_cnt As Integer = 0
        Dim retry_cnt As Integer = 0
        ' The loop runs exactly twice unless it exits early: the override URL is tried first, then
        ' the default URL.
        Do
            If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() = True Then
                Dim res As HttpWebResponse = Nothing
                Dim ck_server As String = "https://www.valvivo.vendor-a.example/valvivo10000/"
                If chk_cnt = 0 Then
                    ck_server = "https://www.valvivo.vendor-b.example/valvivo10000/"
                End If
                Try
                    PrintLog("WEB接続確認開始：" & ck_server)

                    Dim req As HttpWebRequest = WebRequest.Create(ck_server)
                    ' HEAD fetches only headers, which is enough to show the server is reachable.
                    req.Method = "HEAD"
                    PrintLog("WEB接続確認受信開始")
                    res = req.GetResponse()
                    ret = 0
                    ' Success leaves the loop at once, keeping the server that answered.
                    _domain_kb = ck_server
                    Exit Do
                Catch e As Exception
                    PrintLog("WEB接続確認失敗：" & e.Message)
                    ' A 407 is detected from the message text, in either the Japanese or the
                    ' English wording.
                    If e.Message.IndexOf("(407) プロキシ認証が必要です") >= 0 Then
                        ret = 2
                        _domain_kb = ck_server
                    ElseIf e.Message.IndexOf("(407) Proxy Authentication Required") >= 0 Then
                        ret = 2
                        _domain_kb = ck_server
                    ElseIf ret <> 2 Then
                        ret = -1
                    End If
                Finally
                    If Not (res Is Nothing) Then
                        res.Close()
                    End If
                End Try
            Else
                ' With no network available the result is -1, even if the previous attempt
                ' returned 2.
                ret = -1
            End If
            chk_cnt += 1
            retry_cnt += 1
        Loop While retry_cnt <= 1
        Return ret
    End Function

End Class
