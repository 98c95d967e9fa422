Imports System.Runtime.CompilerServices
Imports System.Net

Public Class SecurityProtocolTypeExtensions
    'TLS 1.2サポート
    Public Const Tls12 As SecurityProtocolType = SecurityProtocolType.Tls12
    'TLS 1.1サポート
    Public Const Tls11 As SecurityProtocolType = SecurityProtocolType.Tls11
    'TLS 1.0やSSL 3.0，SSL 2.0の場合に，OSの設定を参照し，利用者が設定できるようにする
    Public Const SystemDefault As SecurityProtocolType = SecurityProtocolType.SystemDefault
End Class
