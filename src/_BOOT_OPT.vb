''' <summary>
''' Boot modes: 0 requests a start that overwrites files, and 1 requests a normal start.
''' </summary>
Public Enum _BOOT_OPT As Integer
    _FORCE_OVERWRITE = 0  'ファイル上書き指定ブート
    _NORMAL_START = 1     '通常起動
End Enum
