Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports System.Net.Security

Module Common
    Public Const ExeFile As String = "VALVIVO-10000.exe"

    Public gBoot As _BOOT_OPT
    ''' <summary>
    ''' Holds the full argument array from GetCommandLineArgs, so element 0 is the program path and
    ''' the arguments start at element 1.
    ''' </summary>
    Public cmds() As String        '起動時のコマンド引数:gBoot==_BOOT_OPT._FORCE_OVERWRITEのときの送信ファイル名
    Public gTestFlag As Boolean    'テスト用
    Public NetStatus As Integer    'ERR_NO_NET(-1)、NORMAL(0)、NEED_PROXY(2)
    ''' <summary>
    ''' Form1 clears both before showing the ProxyAuth dialog, and localSaveFile passes them as
    ''' proxy credentials when NetStatus is 2.
    ''' </summary>
    Public ProxyUser As String = ""    '認証するプロキシユーザー
    Public ProxyPass As String = ""    '認証するプロキシパスワード

    'Exeファイルのパスを返す
    Public Function GetAppPath() As String
        ' Form1 joins this folder with ExeFile to get the path it checks, deletes, downloads to
        ' and starts.
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function


End Module
