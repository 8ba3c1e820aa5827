' Prints slips as an ActiveReports layout grouped by store, addressee, date and slip number, with
' each slip starting a page and holding at most 12 detail rows per page. DataInitialize sets up
' the groups, the page-count summaries and three computed fields. FetchData fills those fields per
' record from the display flags and the cost-rate rule. The format and print events share two
' counters: one for page breaks, one for row numbers. The group footer prints the slip totals with
' their sign flipped.
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports System.Drawing.Printing

Public Class rptYA0401
	'ラインカウント
    Private mintLineCnt As Integer = 0
    ''' <summary>
    ''' Row number shown within the current slip. It is only reset in GroupFooter4_BeforePrint, so
    ''' it keeps counting across the pages of one slip.
    ''' </summary>
    Private mintLineGyo As Integer = 0
	Public Sub New()
		MyBase.New()
		'この呼び出しは、ActiveReports デザイナで必要です。
		InitializeReport()
	End Sub
    Private Sub rptYA0401_DataInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.DataInitialize

        With GroupHeader1
            .DataField = "TENPO"
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.All
            .KeepTogether = True
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
        End With

        With GroupHeader2
            .DataField = "ATEN"
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.All
            .KeepTogether = True
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
        End With


        With GroupHeader3
            .DataField = "DDATE"
            .NewPage = DataDynamics.ActiveReports.NewPage.None
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPageIncludeNoDetail
            .KeepTogether = True
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail
        End With

        With GroupHeader4
            .DataField = "DENP"
            ' Only the innermost slip group forces a new page. The outer groups share pages and
            ' just repeat their headers.
            .NewPage = DataDynamics.ActiveReports.NewPage.Before
            .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPageIncludeNoDetail
            .KeepTogether = False
            .GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.FirstDetail

        End With



        With Detail
            .KeepTogether = True

        End With

        'ﾍｯﾀﾞのSUM計算の設定
        With txtPageNum
            ' Both summaries are scoped to the slip group. txtPageNum runs within the slip to give
            ' "page n", and txtPageTotal gives the slip's total page count, which
            ' GroupHeader4_BeforePrint reads.
            .SummaryGroup = "GroupHeader4"
            .SummaryType = DataDynamics.ActiveReports.SummaryType.PageCount
            .SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.Group
        End With
        With txtPageTotal
            .SummaryGroup = "GroupHeader4"
            .SummaryType = DataDynamics.ActiveReports.SummaryType.PageCount
            .SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.None
        End With


        '印字日時
        lblDATE.Text = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        If gintIni下代表示 = 0 Then
            txtDKIN.Visible = False
            txtDKEI.Visible = False
            Me.txtTDKEI.Visible = False
        End If
        'フィールド追加
        Me.Fields.Add("DKIN_DISP")
        ' These fields hold no source data. FetchData fills them for each record before the row is
        ' bound.
        Me.Fields.Add("DKEI_DISP")
        Me.Fields.Add("DKEI_DISP_FLAG")

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        mintLineCnt = mintLineCnt + 1
        mintLineGyo = mintLineGyo + 1
        txtLINE.Value = mintLineGyo

        ' Rows 1 to 11 flow on, and row 12 sets a break after itself and restarts the count, so
        ' the 13th row opens a new page and sets None again.
        If mintLineCnt < 12 Then
            Detail.NewPage = DataDynamics.ActiveReports.NewPage.None

        Else
            Detail.NewPage = DataDynamics.ActiveReports.NewPage.After
            mintLineCnt = 0
        End If


    End Sub

    Private Sub GroupHeader4_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader4.AfterPrint
        ' The page's line count restarts after the slip header. The row number restarts at the
        ' slip's footer instead, as this header repeats on each page of the slip.
        mintLineCnt = 0
    End Sub

    Private Sub GroupHeader4_BeforePrint(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupHeader4.BeforePrint

        ' The test is on the slip's page count, not its row count. A one-page slip hides the
        ' numbering, and a longer one shows page number and label. The total-pages box stays
        ' hidden in both cases.
        If CInt(txtPageTotal.Text) < 2 Then

            '伝票行が一行の時
            Me.txtPageTotal.Visible = False
            Me.txtPageNum.Visible = False
            Me.lblHifun.Visible = False
        Else

            '伝票行が二行以上の時
            Me.txtPageTotal.Visible = False
            Me.txtPageNum.Visible = True
            Me.lblHifun.Visible = True
        End If

    End Sub

    Private Sub GroupFooter4_BeforePrint(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupFooter4.BeforePrint
        ' The next slip numbers its rows from 1.
        mintLineGyo = 0
        ' The slip sums are negated for display. For example, a quantity sum of 1500 prints as
        ' -1,500.
        txtTKOSU.Text = Format(CDec(Me.txtSumKOSU.Text) * -1, "#,###,###,##0")
        txtTDKEI.Text = Format(CDec(Me.txtSumDKEI.Text) * -1, "#,###,###,##0")
        txtTUKEI.Text = Format(CDec(Me.txtSumUKEI.Text) * -1, "#,###,###,##0")

        ' A summed flag of 0 means no row in the slip had a cost to show, so the cost total is
        ' hidden. The ini setting below can still hide it in any case.
        If CInt(txtSumDKEI_DISP_FLAG.Text) = 0 Then
            Me.txtTDKEI.Visible = False
        Else
            Me.txtTDKEI.Visible = True
        End If
        If gintIni下代表示 = 0 Then
            Me.txtTDKEI.Visible = False
        End If
    End Sub

    Private Sub rptYA0401_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        '寮計算
        If gintTenpo_Gyoutai_1 = 0 Then
            Me.Fields("DKIN_DISP").Value = Me.Fields("DKIN").Value
            Me.Fields("DKEI_DISP").Value = Me.Fields("DKEI").Value
            Me.Fields("DKEI_DISP_FLAG").Value = 1
        Else
            ' A row takes the cost-rate rule when either its own business-type code or the
            ' addressee's matches the configured one. Other rows show the stored cost.
            If (CInt(Me.Fields("GYOUTAICD").Value) = gintTenpo_Gyoutai_1) Or (CInt(Me.Fields("GYOUTAICD_ATEN").Value) = gintTenpo_Gyoutai_1) Then
                '仕入時原価計算差異（0:寮関係なしの場合）
                If gintTenpo_Gyoutai_2 = 0 Then
                    txtDKIN.Visible = False
                    txtDKEI.Visible = False
                    Me.Fields("DKIN_DISP").Value = 0
                    Me.Fields("DKEI_DISP").Value = 0
                    Me.Fields("DKEI_DISP_FLAG").Value = 0
                Else
                    txtDKIN.Visible = True
                    txtDKEI.Visible = True
                    '原価額を再計算
                    Me.Fields("DKIN_DISP").Value = fnc原価計算(Me.Fields("UKIN").Value, Me.Fields("GENKARITU").Value, 0)
                    '原価計
                    Me.Fields("DKEI_DISP").Value = CDec(Me.Fields("DKIN_DISP").Value) * CDec(Me.Fields("KOSU").Value)
                    Me.Fields("DKEI_DISP_FLAG").Value = 1
                End If
            Else
                txtDKIN.Visible = True
                txtDKEI.Visible = True
                Me.Fields("DKIN_DISP").Value = Me.Fields("DKIN").Value
                Me.Fields("DKEI_DISP").Value = Me.Fields("DKEI").Value
                Me.Fields("DKEI_DISP_FLAG").Value = 1
            End If

        End If
        Me.txtDKIN.Text = Format(Me.Fields("DKIN_DISP").Value, "#,##0")
        Me.txtDKEI.Text = Format(CDec(Me.Fields("DKEI_DISP").Value) * -1, "#,##0")

        ' The ini display setting is checked last, so it overrides any Visible change made above.
        If gintIni下代表示 = 0 Then
            txtDKIN.Visible = False
            txtDKEI.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Works through the shared rounding object. The inputs must be set before sub4Out5In runs, and
    ''' the result is read back from mdecOutData. The rounding mode comes from gint原価端数計算, and
    ''' callers here pass 0 decimal places.
    ''' </summary>
    Private Function fnc原価計算(ByVal dec売価 As Decimal, ByVal dec部門原価率 As Decimal, ByVal int少数部桁数 As Integer) As Decimal

        With gobj共通4Out5in
            '共通4捨5入クラスの値をセットする
            .mdecInData = (dec売価 * dec部門原価率 / 100)
            .mintInType = gint原価端数計算       '金額端数区分
            .mintInKETA = int少数部桁数          'Int小数部桁数

            .sub4Out5In()

        End With

        Return gobj共通4Out5in.mdecOutData

    End Function

End Class
