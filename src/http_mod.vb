''' <summary>
''' Asks a web service, through one shared JSON POST client, for the path of the newest executable,
''' sending a version taken from the command-line arguments. The request is built and sent under a
''' lock on that client, so concurrent callers don't mix Path, Target or replies. The reply is
''' judged outside the lock.
''' </summary>
Module http_mod
    Public Const DRAVIRIA_SERVER = "https://www.service-one.example/valvivo10000/"
    Public Const BELVEVIA_SERVER = "https://www.service-two.example/valvivo10000/"
    Public Const TEST_SERVER = "https://www.service-one.example/valvivo10000/"

    Private WithEvents JsonCom As New JsonMdl.HttpJsonCommunication
    ''' <summary>
    ''' Base path for the request when the test flag is off; it must be set before
    ''' getNewProgramFilePath runs.
    ''' </summary>
    Public _domain_kb As String = ""

    ''' <summary>
    ''' VALVIVO-9000で作成された最新実行ファイルのフルパスを返す
    ''' </summary>
    Public Function getNewProgramFilePath(ByVal cmds() As String, ByRef pPath As String) As Boolean
        getNewProgramFilePath = False

        Dim sndDat As JsonMdl.ActionData
        Dim rtnDat As New JsonMdl.ReturnData

Retry:
        SyncLock JsonCom
            JsonCom.Path = _domain_kb

            If Common.gTestFlag Then
                JsonCom.Path = TEST_SERVER
            End If

            JsonCom.Target = "get_new_exe.php"
            Dim version As String = ""
            ' Only the second argument is checked. It is sent whole, "v=" prefix included, and any
            ' other value leaves version empty.
            If 1 < cmds.Length Then
                If cmds(1).StartsWith("v=") Then
                    version = cmds(1)
                End If
            Else
                version = ""
            End If

            Dim prms As New Hashtable
            prms.Add("version", version)
            prms.Add("machine_kb", "W")
            sndDat = New JsonMdl.ActionData
            sndDat.Parameter = prms

            DebugModule.PrintLog("WEBリクエスト：" & JsonCom.Path & JsonCom.Target)
            JsonCom.doPost("getNewProgramFilePath", sndDat)
            DebugModule.PrintLog("WEB応答受信：" & JsonCom.Path & JsonCom.Target)
            ' The reply is read from Packets under the same key string passed to doPost, so the
            ' two strings must match.
            rtnDat = JsonCom.Packets("getNewProgramFilePath").ReturnData
            DebugModule.PrintLog("受信内容：" & rtnDat.ToString())
        End SyncLock

        ' First element "false" means the service is not ready; it waits 10 ms and asks again with
        ' the same arguments, with no retry limit.
        If rtnDat(0).ToString = "false" Then
            System.Threading.Thread.Sleep(10)
            GoTo Retry
        ElseIf rtnDat(1).ToString <> "null" And rtnDat(1).ToString <> String.Empty Then
            pPath = rtnDat(1).ToString.Trim
            DebugModule.PrintLog("最新版：" & pPath)
            Application.DoEvents()
            getNewProgramFilePath = True
        Else
            ' When element 1 is empty or the text "null", pPath takes element 2 and the function
            ' returns False.
            pPath = rtnDat(2).ToString.Trim

        End If

    End Function
End Module
