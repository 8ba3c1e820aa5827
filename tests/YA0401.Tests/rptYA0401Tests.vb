' 設定はモジュールの共有値なので、帳票のテストは一つのクラスで順に実行する。
Public Class rptYA0401Tests

    ''' <summary>
    ''' xUnit makes a new class instance for each test, so every test starts from an empty table.
    ''' Rows added in a test stay for all of that test's runs.
    ''' </summary>
    Private ReadOnly mobjRows As DataTable = fnc空の伝票行()

    Private Shared Function fnc空の伝票行() As DataTable
        Dim objTable As New DataTable
        ' Rows are added by position in sub行追加, so this order (16 strings, 6 decimals, 2 integers)
        ' must match the value list there.
        For Each strColumn In "TENPO TENPO_NM ATEN ATEN_NM DDATE DENP DENPKIND TANTO TANTO_NM HINBAN JAN JAN_NM BUMON_NM COLOR_NM SIZE_NM MEMO".Split(" "c)
            objTable.Columns.Add(strColumn, GetType(String))
        Next
        For Each strColumn In "KOSU UKIN UKEI DKIN DKEI GENKARITU".Split(" "c)
            objTable.Columns.Add(strColumn, GetType(Decimal))
        Next
        objTable.Columns.Add("GYOUTAICD", GetType(Integer))
        objTable.Columns.Add("GYOUTAICD_ATEN", GetType(Integer))
        Return objTable
    End Function

    '伝票行を一行追加する（売価計・原価計は数量×単価）
    Private Sub sub行追加(ByVal strDENP As String, ByVal decKOSU As Decimal, ByVal decUKIN As Decimal, ByVal decDKIN As Decimal,
                         Optional ByVal decGENKARITU As Decimal = 40D, Optional ByVal intGYOUTAICD As Integer = 2, Optional ByVal intGYOUTAICD_ATEN As Integer = 2)
        ' UKEI and DKEI are derived, for example 2 × 2980 gives 5960 and 2 × 1200 gives 2400;
        ' GENKARITU defaults to 40 and both gyoutai codes default to 2.
        mobjRows.Rows.Add("101", "新宿店", "201", "中央倉庫", "2026/12/01", strDENP, "移動", "11", "山田", "A-100", "4901234567894", "シャツ", "衣料", "白", "M", "",
                          decKOSU, decUKIN, decKOSU * decUKIN, decDKIN, decKOSU * decDKIN, decGENKARITU, intGYOUTAICD, intGYOUTAICD_ATEN)
    End Sub

    ''' <summary>
    ''' The four module settings are set before each run, so one test can run the report several
    ''' times over the same rows with different settings.
    ''' </summary>
    Private Function fnc実行(ByVal int下代表示 As Integer, ByVal int業態1 As Integer, ByVal int業態2 As Integer, ByVal int端数 As Integer) As List(Of Page)
        gintIni下代表示 = int下代表示
        gintTenpo_Gyoutai_1 = int業態1
        gintTenpo_Gyoutai_2 = int業態2
        gint原価端数計算 = int端数
        Dim objReport As New rptYA0401
        objReport.DataSource = mobjRows
        objReport.Run()
        Return objReport.Document.Pages
    End Function

    Private Shared Function fnc印字(ByVal objPages As IEnumerable(Of Page), ByVal strSection As String) As List(Of Dictionary(Of String, String))
        ' Returns the printed texts of every section with that name across the pages in print
        ' order. A control missing from a dictionary was not visible when printed.
        Return objPages.SelectMany(Function(p) p).Where(Function(s) s.Name = strSection).Select(Function(s) s.Texts).ToList()
    End Function

    '13 行の伝票 1 と 1 行の伝票 2
    Private Function fnc二伝票() As List(Of Page)
        ' Settings 1, 0, 0, 0 show costs with no gyoutai rule and round half away from zero.
        For intLine = 1 To 13
            sub行追加("1", 1D, 1000D, 400D)
        Next
        sub行追加("2", 1D, 1000D, 400D)
        Return fnc実行(1, 0, 0, 0)
    End Function

    <Fact>
    Public Sub 伝票印刷_十二行で改頁し伝票ごとに新しい頁と行番号()
        Dim objPages = fnc二伝票()
        Assert.Equal(3, objPages.Count)
        Assert.All(objPages, Sub(p) Assert.StartsWith("印字日時 : ", fnc印字({p}, "PageHeader").Single()("lblDATE")))
        ' The slip header prints again on page 2 for slip 1, hence "1", "1", "2".
        Assert.Equal({"1", "1", "2"}, fnc印字(objPages, "GroupHeader4").Select(Function(t) t("txtDENP")))
        Assert.Equal(Enumerable.Range(1, 12).Select(Function(i) CStr(i)), fnc印字({objPages(0)}, "Detail").Select(Function(t) t("txtLINE")))
        Assert.Equal({"13"}, fnc印字({objPages(1)}, "Detail").Select(Function(t) t("txtLINE")))
        Assert.Equal({"1"}, fnc印字({objPages(2)}, "Detail").Select(Function(t) t("txtLINE")))
    End Sub

    <Fact>
    Public Sub 伝票頁番号_二頁以上の伝票だけ頁番号を表示()
        ' Slip 1 spans two pages, so its two headers show page numbers 1 and 2 with lblHifun,
        ' while single-page slip 2 shows neither. No header ever prints txtPageTotal.
        Dim objHeaders = fnc印字(fnc二伝票(), "GroupHeader4")
        Assert.Equal("1", objHeaders(0)("txtPageNum"))
        Assert.Equal("2", objHeaders(1)("txtPageNum"))
        Assert.True(objHeaders(0).ContainsKey("lblHifun") AndAlso objHeaders(1).ContainsKey("lblHifun"))
        Assert.False(objHeaders(2).ContainsKey("txtPageNum") OrElse objHeaders(2).ContainsKey("lblHifun"))
        Assert.DoesNotContain(objHeaders, Function(t) t.ContainsKey("txtPageTotal"))
    End Sub

    <Fact>
    Public Sub 原価欄_業態と設定で表示と再計算が変わる()
        ' Row 1 has store gyoutai 1, row 2 has partner gyoutai 1, and row 3 keeps gyoutai 2 on
        ' both sides.
        sub行追加("1", 2D, 2980D, 1200D, 33.52D, intGYOUTAICD:=1)
        sub行追加("1", 2D, 2980D, 1200D, 33.52D, intGYOUTAICD_ATEN:=1)
        sub行追加("1", 3D, 1000D, 400D)

        '業態指定なし：伝票の原価をそのまま、原価計はマイナスで表示
        Dim objRows = fnc印字(fnc実行(1, 0, 0, 0), "Detail")
        Assert.Equal({"1,200", "1,200", "400"}, objRows.Select(Function(t) t("txtDKIN")))
        ' Cost totals print negative with thousands separators: 2 × 1200 = 2400 gives "-2,400".
        Assert.Equal({"-2,400", "-2,400", "-1,200"}, objRows.Select(Function(t) t("txtDKEI")))

        '店舗または相手先が業態 1：原価を表示しない。他の業態の行は伝票の原価
        objRows = fnc印字(fnc実行(1, 1, 0, 0), "Detail")
        Assert.All(objRows.Take(2), Sub(t) Assert.False(t.ContainsKey("txtDKIN") OrElse t.ContainsKey("txtDKEI")))
        Assert.Equal("400", objRows(2)("txtDKIN"))
        Assert.Equal("-1,200", objRows(2)("txtDKEI"))

        '再計算：2980 × 33.52 / 100 = 998.896 を切り上げて 999、× 2 で 1,998
        objRows = fnc印字(fnc実行(1, 1, 1, 2), "Detail")
        Assert.Equal({"999", "999", "400"}, objRows.Select(Function(t) t("txtDKIN")))
        Assert.Equal({"-1,998", "-1,998", "-1,200"}, objRows.Select(Function(t) t("txtDKEI")))

        '下代表示 0：原価欄をすべて表示しない
        Assert.All(fnc印字(fnc実行(0, 0, 0, 0), "Detail"), Sub(t) Assert.False(t.ContainsKey("txtDKIN") OrElse t.ContainsKey("txtDKEI")))
    End Sub

    <Fact>
    Public Sub 伝票合計_マイナスで表示し原価のない伝票は原価計を隠す()
        sub行追加("1", 3D, 1000D, 400D, intGYOUTAICD:=1)
        sub行追加("1", 2000D, 2980D, 1200D)
        sub行追加("2", 1D, 1000D, 400D, intGYOUTAICD:=1)

        Dim objTotals = fnc印字(fnc実行(1, 0, 0, 0), "GroupFooter4")
        ' Slip 1 sums 3 + 2000 = 2003 pieces, 3000 + 5,960,000 = 5,963,000 selling value, and 1200
        ' + 2,400,000 = 2,401,200 cost. With no gyoutai setting, the gyoutai 1 row still counts.
        Assert.Equal("-2,003", objTotals(0)("txtTKOSU"))
        Assert.Equal("-5,963,000", objTotals(0)("txtTUKEI"))
        Assert.Equal("-2,401,200", objTotals(0)("txtTDKEI"))

        '業態 1 の行は原価 0：伝票 1 は残りの行だけ、伝票 2 は原価計を隠す
        objTotals = fnc印字(fnc実行(1, 1, 0, 0), "GroupFooter4")
        ' With gyoutai 1 set, row 1's cost of 1200 becomes 0, leaving 2,400,000. Slip 2's only row
        ' is gyoutai 1, so its footer hides the cost total.
        Assert.Equal("-2,400,000", objTotals(0)("txtTDKEI"))
        Assert.False(objTotals(1).ContainsKey("txtTDKEI"))

        Assert.All(fnc印字(fnc実行(0, 0, 0, 0), "GroupFooter4"), Sub(t) Assert.False(t.ContainsKey("txtTDKEI")))
    End Sub
End Class

Public Class cls共通4Out5inTests
    <Fact>
    Public Sub 端数処理_四捨五入_切り捨て_切り上げ()
        ' One object is reused for every case, so all three inputs are set again before each call.
        Dim objRound As New cls共通4Out5in
        '入力, 小数部桁数, 区分 0・1・2 の結果
        For Each objCase In {({335.5D, 0D, 336D, 335D, 336D}), ({335.2D, 0D, 335D, 335D, 336D}),
                             ({12.345D, 2D, 12.35D, 12.34D, 12.35D}), ({-335.5D, 0D, -336D, -335D, -336D})}
            For intType = 0 To 2
                objRound.mdecInData = objCase(0)
                objRound.mintInKETA = CInt(objCase(1))
                objRound.mintInType = intType
                objRound.sub4Out5In()
                Assert.Equal(objCase(2 + intType), objRound.mdecOutData)
            Next
        Next
    End Sub
End Class
