''' <summary>
''' 帳票 YA0401 の設定。呼び出し側のプログラムがセットする。
''' </summary>
Public Module modYA0401
    '下代（原価）表示（0:原価欄をすべて表示しない）
    Public gintIni下代表示 As Integer = 0
    '原価を別に扱う業態（店舗または相手先の業態コード、0:なし）
    Public gintTenpo_Gyoutai_1 As Integer = 0
    '仕入時原価計算差異（0:原価を表示せず 0 とする、0 以外:売価×原価率で再計算）
    Public gintTenpo_Gyoutai_2 As Integer = 0
    '原価端数計算（金額端数区分 0:四捨五入 1:切り捨て 2:切り上げ）
    Public gint原価端数計算 As Integer = 0
    '共通4捨5入クラス
    Public gobj共通4Out5in As New cls共通4Out5in
End Module
