''' <summary>
''' 共通4捨5入クラス：mdecInData を mintInKETA 桁の小数に丸めて mdecOutData に返す。
''' </summary>
Public Class cls共通4Out5in
    Public mdecInData As Decimal
    '金額端数区分（0:四捨五入 1:切り捨て 2:切り上げ）
    Public mintInType As Integer
    '小数部桁数
    Public mintInKETA As Integer
    Public mdecOutData As Decimal

    Public Sub sub4Out5In()
        'マイナスは絶対値で丸めて符号を戻す
        Dim dec倍率 As Decimal = CDec(10 ^ Me.mintInKETA)
        Dim dec絶対値 As Decimal = Math.Abs(Me.mdecInData) * dec倍率
        Select Case Me.mintInType
            Case 1
                dec絶対値 = Math.Floor(dec絶対値)
            Case 2
                dec絶対値 = Math.Ceiling(dec絶対値)
            Case Else
                ' Any type other than 1 or 2 rounds halves away from zero on the absolute value:
                ' -335.5 at 0 digits becomes 336, then -336; 12.345 at 2 digits is 1234.5, rounded
                ' to 1235, then 12.35.
                dec絶対値 = Math.Floor(dec絶対値 + 0.5D)
        End Select
        Me.mdecOutData = Math.Sign(Me.mdecInData) * dec絶対値 / dec倍率
    End Sub
End Class
