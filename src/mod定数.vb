' プログラム共通の定数（呼出し元とそのコメントの値）

'仕入税区分 0:外税 1:内税 2:非課税 9:仕入先マスタ参照（部門マスタ）
Public Enum Byte_SIRTAX
    外税 = 0
    内税 = 1
    非課税 = 2
    省略 = 9
End Enum

Public Enum Byte_定数
    gbyte無効 = 0
    gbyte有効 = 1
End Enum

'明細作成の戻り値（mod返品Mate2 の一覧）
Public Enum Integer_定数
    gerr仕入先マスタ未登録 = -2
    gerr部門マスタ未登録 = -3
    gerr直営セット子未登録 = -4
    gerr仕入先ＣＤエラー = -14
End Enum

'明細エラー 0:正常 99999999:項目誤り
Public Enum TRADING_ERR
    _0_正常 = 0
    _999_項目誤り = 99999999
End Enum

Public Enum TRADING_ZUN
    _0_通常 = 0
End Enum

'セット区分 0:通常 1:セット品
Public Enum SET_KBN
    _0_通常 = 0
    _1_SET品 = 1
End Enum
