''' <summary>
''' LOG種別の列挙体
''' </summary>
Public Enum MsgType As Long
    ''' <summary>
    ''' Values rise with severity, from debug at 0 to warning at 2.
    ''' </summary>
    DEBUG = 0   'デバッグ用
    ANY = 1     '通常メッセージ
    WARN = 2    '警告
End Enum
