''' <summary>
''' 呼び出し側の例：伝票行の XML を読み、設定をセットして rptYA0401 を実行し、各ページを表示する。
''' 引数：XML ファイル [下代表示 [業態1 [業態2 [原価端数計算]]]]（省略時 1 0 0 0）
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: YA0401.Example slips.xml [下代表示 [業態1 [業態2 [原価端数計算]]]]")
            Return 1
        End If
        Dim objData As New DataSet
        objData.ReadXml(args(0))
        'XML の属性は文字列で読まれるので、金額・数量の列を Decimal にする
        Dim objRows As DataTable = objData.Tables(0).Clone()
        ' Changing a column's DataType is allowed only while the column holds no data. So the
        ' types are changed on the empty clone first, and the rows are then imported, each value
        ' converted to Decimal.
        For Each strColumn In {"KOSU", "UKIN", "UKEI", "DKIN", "DKEI", "GENKARITU"}
            objRows.Columns(strColumn).DataType = GetType(Decimal)
        Next
        For Each objRow As DataRow In objData.Tables(0).Rows
            objRows.ImportRow(objRow)
        Next
        Dim intSettings() As Integer = {1, 0, 0, 0}
        ' Settings come from argument positions 1 to 4. Missing ones keep the defaults and extra
        ' ones are ignored, so "slips.xml 0 1" gives {0, 1, 0, 0}.
        For intIndex = 1 To Math.Min(args.Length - 1, 4)
            intSettings(intIndex - 1) = CInt(args(intIndex))
        Next
        gintIni下代表示 = intSettings(0)
        gintTenpo_Gyoutai_1 = intSettings(1)
        gintTenpo_Gyoutai_2 = intSettings(2)
        gint原価端数計算 = intSettings(3)

        Dim objReport As New rptYA0401
        objReport.DataSource = objRows
        objReport.Run()
        For intPage = 1 To objReport.Document.Pages.Count
            Console.WriteLine("---- {0} 頁 ----", intPage)
            ' Pages are indexed from 0 while intPage counts from 1; only sections that printed
            ' some text are shown.
            For Each objSection In objReport.Document.Pages(intPage - 1).Where(Function(s) s.Texts.Count > 0)
                Console.WriteLine("{0}: {1}", objSection.Name, String.Join(" ", objSection.Texts.Values))
            Next
        Next
        Return 0
    End Function
End Module
