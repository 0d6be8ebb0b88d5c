Imports System.ComponentModel.Design

''' <summary>
''' ByRef sMsg lets the routine return a message alongside its Boolean result.
''' </summary>
Public Delegate Function del_CCheck_CheckFunc(ByVal oCtl As IBaseCtl, ByRef sMsg As String) As Boolean

'プレチェックタイプ
Public Enum enum_CBaseCtl_PreCheck
    ''' <summary>
    ''' First member is 0, so unset values default to NotNeedCDCheck.
    ''' </summary>
    NotNeedCDCheck      'CDチェックが不要な場合
    MustCDCheck         'CDチェックが必要な場合
End Enum

'データタイプ
Public Enum enum_CBaseCtl_StrType
    NumCD           '「数字」と半角記号
    Date_enum       '日付
    EDate           '日付（未入力許可）
    Num             '数値
    Hankaku         '半角
    UpperAlphabet   '半角英大文字
    LowerAlphabet   '半角英小文字
    All             '制限なし
    Zenkaku         '全角
    AlphabetSymbol  '半角英数記号
    UserDefine      'ユーザー定義
End Enum
