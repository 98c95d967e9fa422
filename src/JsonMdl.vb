' Builds JSON action requests, posts them over HTTP as form data, and keeps the parsed replies.
' PostRtn serializes an ActionData with Newtonsoft.Json and wraps it in a multipart body, adding a
' session field when one is configured. It sends the body through WebRequest using the system
' proxy, reads the response text, and deserializes it into the ReturnData of a new HTTPJsonPacket.
' Each packet is stored under the caller's key in a dictionary and mirrored into a list, under a
' lock, because asynchronous posts finish on thread-pool threads. doPostAsync runs PostRtn through
' BeginInvoke, then raises AsyncPostFinish with the packet, or JsonError if anything threw.
Option Explicit On

Imports System.Text
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.IO

Imports Newtonsoft.Json

Module JsonMdl

    ''' <summary>
    ''' Init has an empty body, so calling it has no effect.
    ''' </summary>
    Public Sub Init()
    End Sub

#Region "JSON Class"
    'Json Action Data
    Public Class ActionData
        'レジストキー
        Private cRegistKey As String = String.Empty

        'アクション名
        Private cActionName As String = String.Empty

        'パラメータ
        Private cParameter As Object = Nothing


        '通常コンストラクタ
        Public Sub New()
        End Sub

        'レジストキー・アクション名をあらかじめ設定するコンストラクタ
        Public Sub New(pSerialNo As String, pActionName As String)
            ' pSerialNo is stored as RegistKey and Parameter stays Nothing. Newtonsoft.Json
            ' serializes the public properties, so PostRtn then sends "Parameter":null in the
            ' request JSON.
            Me.RegistKey = pSerialNo
            Me.ActionName = pActionName
        End Sub

        'Registkey・Actionname・Parameterをあらかじめ設定するコンストラクタ
        Public Sub New(pSerialNo As String, pActionName As String, pParameter As Object)
            Me.RegistKey = pSerialNo
            Me.ActionName = pActionName
            ' Any object Newtonsoft.Json can serialize may be passed here; it appears nested under
            ' "Parameter" in the request JSON.
            Me.cParameter = pParameter
        End Sub


        'レジストキープロパティ
        Public Property RegistKey As String
            Get
                Return Me.cRegistKey
            End Get
            Set(value As String)
                Me.cRegistKey = value
            End Set
        End Property

        'アクション名プロパティ
        Public Property ActionName As String
            Get
                Return Me.cActionName
            End Get
            Set(value As String)
                Me.cActionName = value
            End Set
        End Property

        'Parameterプロパティ
        Public Property Parameter As Object
            Get
                Return Me.cParameter
            End Get
            Set(value As Object)
                Me.cParameter = value
            End Set
        End Property

    End Class

    'JSON RETURN CLASS
    Public Class ReturnData

        'JSON LIST格納用List
        Private cJsonList As New List(Of Object)

        'JSON OBJECT格納用オブジェクト
        Private cJsonObject As Object

        '初期化実行（初期値にnullを設定）
        Public Sub New()
            ' The three entries are the string "null", not JSON nulls. Before a response is
            ' assigned, indexes 0 to 2 return that text and any other index throws.
            cJsonList.Add("null")
            cJsonList.Add("null")
            cJsonList.Add("null")
        End Sub

        '外部からの設定処理：受領JsonデータをJson-Listに格納する
        Public Property JsonObject As Object
            Get
                Return Me.cJsonObject
            End Get
            Set(value As Object)
                ' The placeholders are dropped and replaced by the top-level items of the value.
                ' For a parsed JObject each item is a JProperty, and for a JArray each item is an
                ' element, so the list length follows the response.
                cJsonList.Clear

                For Each Item As Object In value
                    '一旦Listに要素を格納する
                    '（後で可能であればDictionaryに変換したいため）
                    Me.cJsonList.Add( Item )
                Next

                ' The raw object is kept so the string indexer can query it; the list and the
                ' object are always replaced together by this setter.
                Me.cJsonObject = value

            End Set
        End Property

        'オブジェクトに設定されたJsonDataをToken指定でセレクト
        'オブジェクトをDictionalyに変換できない場合は、Listデータとし処理する
        Default Public ReadOnly Property SelectToken(pToken As String) As Object
            Get

                ' The call is resolved at run time on whatever object was stored. With a JToken it
                ' takes a Json.NET path such as "data.items[0]" and returns Nothing when the path
                ' is absent. Before any response is assigned, JsonObject is Nothing, so only the
                ' integer indexer is usable.
                Return JsonObject.SelectToken(pToken)

            End Get
        End Property

        'cJsonList変数のIndex指定でSelect
        Default Public ReadOnly Property SelectToken(pIndex As Integer) As Object
            Get

                ' Reads from the list built by the JsonObject setter. For a response
                ' {"a":1,"b":2}, index 1 is the JProperty "b", and index 2 throws
                ' ArgumentOutOfRangeException.
                Return cJsonList.Item(pIndex)

            End Get
        End Property

    End Class

    'Json Data Class（送信用）
    Public Class HTTPJsonPacket

        '送信名格納変数
        Private cName As String

        '接続先URL格納変数
        Private cURL As String

        '文字列コード（UTF-8)
        Private cEncoding As Encoding

        'ActionData格納変数
        Private cActionData As ActionData

        '受領オブジェクト格納変数
        Private cReturnData As New ReturnData

        'レエクストJSON格納変数
        Private cReqJsonStr As String

        'レスポンスJSON格納変数
        Private cResJsonStr As String

        '送信名の設定
        Public Property Name As String
            Get
                Return Me.cName
            End Get
            Set(value As String)
                Me.cName = value
            End Set
        End Property

        'ポスト先URL設定
        Public Property URL As String
            Get
                Return Me.cURL
            End Get
            Set(value As String)
                Me.cURL = value
            End Set
        End Property

        '共通文字コード設定
        Public Property Encoding As Encoding
            Get
                Return Me.cEncoding
            End Get
            Set(value As Encoding)
                Me.cEncoding = value
            End Set
        End Property

        'ActionData
        Public Property ActionData As ActionData
            Get
                Return Me.cActionData
            End Get
            Set(value As ActionData)
                Me.cActionData = value
            End Set
        End Property

        'リクエストJSON
        Public Property RequestJsonString As String
            Get
                ' Holds only the serialized ActionData, not the full form body that was sent.
                Return Me.cReqJsonStr
            End Get
            Set(value As String)
                Me.cReqJsonStr = value
            End Set
        End Property

        'レスポンスJSON
        Public Property ResponceJsonString As String
            Get
                ' Holds the raw response text, which is kept even when it could not be parsed as
                ' JSON.
                Return Me.cResJsonStr
            End Get
            Set(value As String)
                Me.cResJsonStr = value
            End Set
        End Property

        '受領オブジェクト
        Public Property ReturnData As ReturnData
            Get
                ' A ReturnData is created with every packet, so this is not Nothing unless a
                ' caller replaces it; PostRtn fills it in place.
                Return Me.cReturnData
            End Get
            Set(value As ReturnData)
                Me.cReturnData = value
            End Set
        End Property

    End Class

    'HTTP（Post)・Json通信クラス
    Public Class HttpJsonCommunication

#Region "SSL Overide"
        '通信時のSSL認証をOverideする
        Private Function OnRemoteCertificateValidationCallback( _
                                            sender As Object, _
                                            certificate As X509Certificate, _
                                            chain As X509Chain, _
                                            pPolicyErrors As SslPolicyErrors _
                                        ) As Boolean
            '検証エラーの無い証明書のみうけいれる
            Return pPolicyErrors = System.Net.Security.SslPolicyErrors.None
        End Function
       
#End Region

#Region "接続先基本情報（WebServer側で使用されているSSID KEYとSSID)"

        'WebServerで使用されているSession NameをKeyとしているSessionID
        '初期はNullとする
        Private cSSNM As String = ""
        ''' <summary>
        ''' Sent only when both SessionName and SessionID are non-empty, as a form field whose name
        ''' is cSSNM.
        ''' </summary>
        Private cSSID As String = ""
        ''' <summary>
        ''' Appended after cPath to build the URL used by overloads that take no URL argument.
        ''' </summary>
        Private cTarget As String = ""

#End Region

#Region "送信用Packageキー(任意のキーでPost処理を一意に行えるようにする）"

        'Json Data格納用ディクショナリ
        Private cPackageCollection As New Dictionary(Of String, HTTPJsonPacket)

        'データ格納用List
        Private cPackageList As New List(Of HTTPJsonPacket)

#End Region

#Region "エラー通知イベント関連"
        'エラー発生時発生
        Public Event JsonError(ByVal pErrString As String, pRetString As String)

#End Region

#Region "Postコマンド完了イベント関連（非同期ポスト用-デリゲート定義"

        '非同期ポスト完了イベント
        Public Event AsyncPostFinish(ByVal sender As Object)

        '非同期ポスト完了時イベント発生
        Private Sub AsyncPostFinishEventSender(ByVal pReturn As HTTPJsonPacket)
            ' The event is raised on the calling thread, which for doPostAsync is a thread-pool
            ' thread, so UI handlers must marshal to their own thread.
            RaiseEvent AsyncPostFinish(pReturn)
        End Sub

        ''' <summary>
        ''' Lets CallbackMethod raise AsyncPostFinish through a delegate instance rather than
        ''' directly.
        ''' </summary>
        Private Delegate Sub DelegateAsyncPostFinishEventSender(ByVal pReturn As HTTPJsonPacket)

        ''' <summary>
        ''' If PostRtn threw, EndInvoke in CallbackMethod rethrows it on the thread-pool thread;
        ''' CallbackMethod then raises JsonError with its message, and this event is not raised.
        ''' </summary>
        Private PostFinishEventSender As New DelegateAsyncPostFinishEventSender(AddressOf AsyncPostFinishEventSender)

#End Region

        '初期化処理
        '（SSL通信時の証明書チェックを設定する）
        Public Sub New()
 
            'SSL通信時の証明書チェックを設定する
            ServicePointManager.ServerCertificateValidationCallback = _
            New System.Net.Security.RemoteCertificateValidationCallback(AddressOf OnRemoteCertificateValidationCallback)

            'エンコードをUTF-8に設定する
            cDefaultEncoding = Encoding.GetEncoding("UTF-8")

        End Sub

        'Post先
        '設定方法は(ip address)/JSON のように設定する
        Public Property Target As String
            Get
                Return Me.cTarget
            End Get
            Set(value As String)
                Me.cTarget = value
            End Set
        End Property

        'SESSION-ID
        'プロパティ設定
        Public Property SessionID As String
            Get
                Return Me.cSSID
            End Get
            Set(value As String)
                Me.cSSID = value
            End Set
        End Property

        'SSIDキー名（LOGINIDもしくはSSID）
        'プロパティ設定
        Public Property SessionName As String
            Get
                Return Me.cSSNM
            End Get
            Set(value As String)
                Me.cSSNM = value
            End Set
        End Property


#Region "Post用URL Path情報"

        'ポストコマンド発行前のURL：デフォルト
        Private cPath As String

        Public Property Path As String
            Get
                Return Me.cPath
            End Get
            Set(value As String)
                Me.cPath = value
            End Set
        End Property

#End Region

#Region "Encode情報"

        'デフォルトエンコーディング
        Private cDefaultEncoding As Encoding

        ''' <summary>
        ''' The constructor sets this to UTF-8. Overloads without an encoding argument use it both
        ''' to encode the request body and to decode the response.
        ''' </summary>
        Public Property DefaultEncoding As Encoding
            Get
                Return cDefaultEncoding
            End Get
            Set(value As Encoding)
                cDefaultEncoding = value
            End Set
        End Property
#End Region

#Region "Post処理（URLコマンドパス，Charcterエンコード）種別"
        'Post処理（コマンドパスURL、Charcterエンコード未指定)
        Public Sub doPost(ByVal pPostName As String, ByVal pAction As ActionData)

            ' cPath and cTarget are read at call time, so later changes to Path or Target affect
            ' later posts.
            doPost(pPostName, pAction, cPath & cTarget, cDefaultEncoding)

        End Sub

        'Post処理（コマンドパスURL指定)
        Public Sub doPost(ByVal pPostName As String, ByVal pAction As ActionData, ByVal pUrl As String)

            doPost(pPostName, pAction, pUrl, cDefaultEncoding)

        End Sub

        'Post処理（Charcterエンコード指定)
        Public Sub doPost(ByVal pPostName As String, ByVal pAction As ActionData, ByVal pEncoding As Encoding)

            doPost(pPostName, pAction, cPath & cTarget, pEncoding)

        End Sub

        'Post処理（コマンドパスURL,Charcterエンコード指定)
        Public Sub doPost(ByVal pPostName As String, ByVal pAction As ActionData, ByVal pUrl As String, ByVal pEncoding As Encoding)

            ' PostRtn runs on the caller's thread and its returned packet is discarded here; read
            ' the result with Packets(pPostName). Exceptions from GetResponse reach this caller.
            PostRtn(pPostName, pAction, pUrl, pEncoding)

        End Sub


#End Region

#Region "非同期処理時のコールバック処理／ポスト種別"

        'Post処理（非同期実行バージョン）
        Private Delegate Function PostDelegate( _
                        ByVal pKeyName As String, _
                        ByVal pAction As ActionData, _
                        ByVal pUrl As String, _
                        ByVal pEncoding As Encoding _
                        ) As HTTPJsonPacket

#Region "Post処理（URLコマンドパス，Charcterエンコード）種別"
        'Post処理（コマンドパスURL、Charcterエンコード未指定)
        Public Sub doPostAsync(ByVal pKeyName As String, ByVal pAction As ActionData)

            ' Builds the default URL the same way as the synchronous overload, at the moment of
            ' the call.
            doPostAsync(pKeyName, pAction, cPath & cTarget, cDefaultEncoding)

        End Sub

        'Post処理（コマンドパスURL指定)
        Public Sub doPostAsync(ByVal pKeyName As String, ByVal pAction As ActionData, ByVal pUrl As String)

            doPostAsync(pKeyName, pAction, pUrl, cDefaultEncoding)

        End Sub

        'Post処理（Charcterエンコード指定)
        Public Sub doPostAsync(ByVal pKeyName As String, ByVal pAction As ActionData, ByVal pEncoding As Encoding)

            doPostAsync(pKeyName, pAction, cPath & cTarget, pEncoding)

        End Sub

        'Post処理（コマンドパスURL,Charcterエンコード指定)
        Public Sub doPostAsync(ByVal pKeyName As String, ByVal pAction As ActionData, ByVal pUrl As String, ByVal pEncoding As Encoding)

            ' The delegate is passed as the async state so CallbackMethod can call EndInvoke on
            ' the same instance. BeginInvoke returns at once and PostRtn runs on a thread-pool
            ' thread.
            Dim PostStart As New PostDelegate(AddressOf PostRtn)

            'デリゲートから非同期処理起動
            PostStart.BeginInvoke(pKeyName, pAction, pUrl, pEncoding, _
                                    New AsyncCallback(AddressOf CallbackMethod), PostStart)

        End Sub
#End Region

        'コールバック時の処理定義
        Private Sub CallbackMethod(ByVal ar As IAsyncResult)
            ' 非同期処理の結果を受け取る
            Dim RunDlg As PostDelegate = CType(ar.AsyncState, PostDelegate)
            ' EndInvoke returns PostRtn's packet or rethrows its exception. The event is raised
            ' inside this Try, so an exception thrown by an AsyncPostFinish handler also ends up
            ' in JsonError.
            Try
                'イベント発生設定
                Me.PostFinishEventSender.Invoke( RunDlg.EndInvoke(ar) )
            Catch ex As Exception
                ' No response text is available here, so the second argument is Nothing.
                RaiseEvent JsonError(ex.Message, Nothing)
            End Try
        End Sub

#End Region

#Region "Post実体処理"

        '処理結果の保持リスト
        Public ReadOnly Property Packets() As Dictionary(Of String, HTTPJsonPacket)
            Get
                ' Returns the dictionary itself, keyed by the name given to doPost or doPostAsync.
                Return cPackageCollection
            End Get
        End Property

        'ディクショナリー型についてもIndex指定で読みだせる
        Public ReadOnly Property Packets( pIndex As Integer ) As HTTPJsonPacket
            Get
                ' The order follows the dictionary's enumeration at the last rebuild. Because a
                ' key that is posted again is removed and re-added, an index is not a stable
                ' handle for a given key.
                Return cPackageList.Item(pIndex)
            End Get
        End Property

        'ディクショナリー型について任意キー指定で読みだせる
        Public ReadOnly Property Packets( pKey As String ) As HTTPJsonPacket
            Get
                ' A key that was never posted throws KeyNotFoundException.
                Return cPackageCollection.Item(pKey)
            End Get
        End Property

        '引数で指定されたActionData型データをJson String形式の要素に変換、
        '及び結果取得を行ったデータを
        '引数で指定されたActionDataをJson Stringに変換しHTTPPOST通信を行う
        Private Function PostRtn( _
                    ByVal pKeyName As String, _
                    ByVal pAction As ActionData, _
                    ByVal pUrl As String, _
                    ByVal pEncoding As Encoding _
                ) As HTTPJsonPacket

            'POSTモード指定（
            ' ０＝application/x-www-form-urlencoded
            ' １＝multipart/form-data)
            Dim Ptn As Integer = 1

            'リクエストオブジェクト
            Dim Request As WebRequest

            'フォームデータ文字列
            Dim formData As String = ""

            'ポスト用シーケンスデータ
            Dim postDataBytes As Byte()

            'Q-ストリーム
            Dim reqStream As System.IO.Stream

            'サーバーからの応答ストリーム
            Dim resStream As Stream

            'ストリームリーダー
            Dim sr As StreamReader

            'パッケージクラス
            Dim Packet As New HTTPJsonPacket

            'パッケージクラスへActionDataをセット
            With Packet

                ' Name is also the key under which the packet is stored at the end of this
                ' function.
                .Name = pKeyName

                .URL = pUrl

                .Encoding = pEncoding

                .ActionData = pAction

                '送信するJson文字列を作る
                .RequestJsonString = JsonConvert.SerializeObject(pAction)

                'PostするURLを指定．
                Request = WebRequest.Create(.URL)

                'SYSTEMのPROXYを使用する
                Request.Proxy = WebRequest.GetSystemWebProxy
                'Proxy認証がある場合
                If NetStatus = 2 Then
                    ' When NetStatus is 2, the system proxy gets the ProxyUser and ProxyPass
                    ' values, which the ProxyAuth dialog sets or clears.
                    Request.Proxy.Credentials = New System.Net.NetworkCredential(ProxyUser, ProxyPass)
                End If

                'TLSバージョン1.1に対応するらしい
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12

                '【multipart/form-data】という形式で送信したい時は↓
                If Ptn Then
                    ' Ptn is 1, so this multipart branch is the one taken. The boundary is the
                    ' millisecond tick count as text, for example "123456789"; it must not occur
                    ' anywhere inside the body.
                    Dim Bound As String = System.Environment.TickCount.ToString()
                    '文字コードを指定する
                    Request.ContentType = "multipart/form-data; boundary=" + Bound
                    '送信するデータを作成する
                    '--BoundaryString\r\nContentDisp: form-data; name=""{0}""\r\n\r\n+ {1}\r\n
                    formData = "--" & Bound & vbCrLf

                    'SSIDの設定があった場合、設定
                    If Not cSSNM = "" And Not cSSID = "" Then
                        'SSIDの長さをチェック．短ければxに差し替える
                        If cSSID.Length < 24 Then
                            ' A session ID shorter than 24 characters is replaced by 24 x's. An
                            ' 10-character ID is therefore sent as 24 x's, while a 24-character ID
                            ' is sent as it is.
                            formData &=  _
                            "Content-Disposition: form-data; name=""" & cSSNM & """" & vbCrLf & vbCrLf & _
                            "xxxxxxxxxxxxxxxxxxxxxxxx" & vbCrLf & _
                            "--" & Bound & vbCrLf
                        Else
                            ' Each part ends with CRLF followed by the next "--boundary" line, so
                            ' the JSON part that follows starts directly with its header.
                            formData &=  _
                                "Content-Disposition: form-data; name=""" & cSSNM & """" & vbCrLf & vbCrLf & _
                                cSSID & vbCrLf & _
                                "--" & Bound & vbCrLf
                        End If
                    End If

                    ' The request JSON is sent in a part named "JSON", after the blank line that
                    ' ends the part headers.
                    formData &=  _
                            "Content-Disposition: form-data; name=""JSON""" & vbCrLf & vbCrLf & _
                            .RequestJsonString & vbCrLf

                    ' The final "--boundary--" line, with trailing dashes, marks the end of the
                    ' multipart body.
                    formData &= vbCrLf & _
                                "--" & Bound & "--" & vbCrLf

                Else
                    '【application/x-www-form-urlencoded】の設定
                    '文字コードを指定する
                    Request.ContentType = "application/x-www-form-urlencoded"
                    '送信するデータを作成する

                    'SSIDの設定があった場合、設定
                    If Not cSSNM = "" And Not cSSID = "" Then
                        'SSIDの長さをチェック．短ければxに差し替える
                        If cSSID.Length < 24 Then
                            ' This branch runs only when Ptn is 0. For example, SessionName "SSID"
                            ' with a short ID gives "SSID=xxxxxxxxxxxxxxxxxxxxxxxx&" before the
                            ' JSON field.
                            formData &=  cSSNM & "=xxxxxxxxxxxxxxxxxxxxxxxx&"
                        Else
                            formData &=  cSSNM & "=" & cSSID & "&"
                        End If
                    End If

                    ' The JSON text is appended after "JSON=" exactly as serialized.
                    formData &= "JSON=" & .RequestJsonString

                End If

                '指定の文字コードでエンコードする
                postDataBytes = pEncoding.GetBytes(formData)

                'リクエストのメソッドをPOSTにする
                Request.Method = "POST"
                '送信するデータの量を知らせる
                Request.ContentLength = postDataBytes.Length
                'データを書き込むためのRequestのストリームを取得
                reqStream = Nothing

                ' A failure to open or write the request stream is reported through JsonError, not
                ' thrown, and execution still continues to GetResponse. ResponceJsonString is
                ' still Nothing at this point, so the event receives Nothing.
                Try
                    ' ContentLength must be set before this call; it was set from the encoded byte
                    ' count, which for UTF-8 exceeds the character count whenever the text holds
                    ' non-ASCII characters.
                    reqStream = Request.GetRequestStream()
                    'データを送信する
                    reqStream.Write(postDataBytes, 0, postDataBytes.Length)

                Catch ex As Exception
                    '接続に失敗あるいは接続が切れました等のエラー
                    RaiseEvent JsonError(ex.Message, .ResponceJsonString)
                Finally
                    ' The stream is closed on success too, which completes the request body before
                    ' the response is requested.
                    If Not reqStream Is Nothing Then
                        reqStream.Close()
                    End If
                End Try


                '応答を受信する
                resStream = Request.GetResponse.GetResponseStream

                'テキストの受信に必要
                sr = New StreamReader(resStream, .Encoding)

                'データをstrに読み込み
                .ResponceJsonString = sr.ReadToEnd


                ' Only parse failures are caught here: a JsonReaderException or FormatException
                ' goes to JsonError and the packet is still stored with its raw text.
                ' WebRequest.GetResponse above throws WebException for error status codes, and
                ' that is not caught in this function.
                Try

                    '読み込んだストリームをDierialize
                    .ReturnData.JsonObject = _
                        JsonConvert.DeserializeObject(.ResponceJsonString)

                Catch ee As JsonReaderException
                    '受領した文字列のフォーマットがJsonデータでなかった時の例外処理
                    RaiseEvent JsonError(ee.Message, .ResponceJsonString)
                Catch ee As FormatException
                    '受領した文字列のフォーマットがJsonデータでなかった時の例外処理
                    RaiseEvent JsonError(ee.Message, .ResponceJsonString)
                Finally
                    '後始末
                    sr.Close()
                End Try

                '非同期ポストが同時に終わっても一つずつ格納する
                SyncLock cPackageCollection
                    'Dictionaryに要素が存在する場合は削除する
                    If cPackageCollection.ContainsKey(pKeyName) Then
                        ' A repeated key replaces the earlier packet. If two async posts use
                        ' "login", the one that finishes last remains.
                        cPackageCollection.Remove( pKeyName)
                    End If

                    '応答オブジェクトHashTableに追加
                    cPackageCollection.Add( pKeyName, Packet )

                    'Listデータに追加する
                    cPackageList.Clear
                    ' The list is rebuilt inside the same lock, so the list and the dictionary
                    ' always hold the same packets after each post.
                    For Each Item As KeyValuePair(Of String, HTTPJsonPacket) In cPackageCollection
                        cPackageList.Add(Item.Value)
                    Next
                End SyncLock

                ' The same packet object is stored in the collection and returned, so callers and
                ' Packets see one shared instance.
                Return Packet
        
            End With

        End Function

#End Region

    End Class

#End Region

End Module
