' Prints one detail line for each row of the shared table gdtbMain, using an ActiveReports layout
' loaded from an embedded rpx resource. The constructor loads the layout and binds the section and
' control fields by position. DataInitialize then registers the field names, fills the header
' texts and the print stamp, and sets the progress bar total. ActiveReports calls FetchData again
' and again. Each call copies the row at mintI into the fields, looks up the store name in
' gdtbTenpo, and advances the cursor until it signals EOF. Detail_Format runs for each printed
' row, adding a nested bookmark and counting rows.
Imports cntFkeyPanel
Imports cntHaedPanel
Imports cntFkeyPanel86
Imports cntHaedPanel86

Public Class RptDI0423_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Zero-based cursor into gdtbMain; FetchData reads the row at this index and then increments
    ''' it, and it is also reported as the progress bar position.
    ''' </summary>
    Dim mintI As Integer = 0
    ''' <summary>
    ''' Counter incremented by Detail_Format for each formatted detail section; DataInitialize
    ''' resets it to 0 before printing starts.
    ''' </summary>
    Dim i As Integer = 1
    Dim mintGyo As Integer
    Dim mintDataMax As Integer
    ''' <summary>
    ''' Taken from gdtbMain when the report object is constructed, so the table must already be
    ''' filled by then; rows added afterwards are never fetched.
    ''' </summary>
    Dim mintDitailMax As Integer = gdtbMain.Rows.Count
    Dim mintMaxPage As Integer
    Dim mintPage As Integer
    Dim mbln1LinePrint As Boolean
    Dim mintInitFlag As Integer
    Dim mintSeq As Integer

    ''' <summary>
    ''' ReportHeader
    ''' </summary>
    Private WithEvents ReportHeader As DataDynamics.ActiveReports.ReportHeader
    ''' <summary>
    ''' PageHeader
    ''' </summary>
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    ''' <summary>
    ''' GrpHead
    ''' </summary>
    Private WithEvents GrpHead As DataDynamics.ActiveReports.GroupHeader
    ''' <summary>
    ''' Detail
    ''' </summary>
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    ''' <summary>
    ''' GroupFooter1
    ''' </summary>
    Private WithEvents GroupFooter1 As DataDynamics.ActiveReports.GroupFooter
    ''' <summary>
    ''' PageFooter
    ''' </summary>
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    ''' <summary>
    ''' ReportFooter
    ''' </summary>
    Private WithEvents ReportFooter As DataDynamics.ActiveReports.ReportFooter

    ''' <summary>
    ''' Each control below is assigned in InitializeReport from its section's Controls collection by
    ''' index, not by name.
    ''' </summary>
    Private Label As DataDynamics.ActiveReports.Label
    Private Label2 As DataDynamics.ActiveReports.Label
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private TextBox2 As DataDynamics.ActiveReports.TextBox
    Private TextBox3 As DataDynamics.ActiveReports.TextBox
    Private TextBox4 As DataDynamics.ActiveReports.TextBox
    Private Label7 As DataDynamics.ActiveReports.Label
    Private Label8 As DataDynamics.ActiveReports.Label
    Private Label9 As DataDynamics.ActiveReports.Label
    Private Label10 As DataDynamics.ActiveReports.Label
    Private TextBox5 As DataDynamics.ActiveReports.TextBox
    Private Line1 As DataDynamics.ActiveReports.Line
    Private Label19 As DataDynamics.ActiveReports.Label
    Private lblTENPOCD As DataDynamics.ActiveReports.Label
    Private lblTENPONM As DataDynamics.ActiveReports.Label
    Private lblH20 As DataDynamics.ActiveReports.Label
    Private lblH21 As DataDynamics.ActiveReports.Label
    Private txtH01 As DataDynamics.ActiveReports.TextBox
    Private txtH07 As DataDynamics.ActiveReports.TextBox
    Private txtH04 As DataDynamics.ActiveReports.TextBox
    Private txtH03 As DataDynamics.ActiveReports.TextBox
    Private txtH06 As DataDynamics.ActiveReports.TextBox
    Private txtH05 As DataDynamics.ActiveReports.TextBox
    Private txtH02 As DataDynamics.ActiveReports.TextBox
    Private txtTANA As DataDynamics.ActiveReports.TextBox
    Private txtERR As DataDynamics.ActiveReports.TextBox
    Private txtNM As DataDynamics.ActiveReports.TextBox
    Private txtJAN As DataDynamics.ActiveReports.TextBox
    Private txtKOSU As DataDynamics.ActiveReports.TextBox
    Private txtTEIKA As DataDynamics.ActiveReports.TextBox
    Private txtKUBN As DataDynamics.ActiveReports.TextBox

    Public Sub New()
        MyBase.New()

        InitializeReport()
        mintGyo = 0
    End Sub

    ''' <summary>
    ''' アクティブ レポート デザイナでレポートのレイアウトを初期化します。
    ''' </summary>
    Public Sub InitializeReport()

        ' The resource name must match the embedded rpx exactly, and every section lookup and
        ' control index below depends on the order of controls in that layout.
        MyBase.LoadLayout(Me.GetType, _
        "DI0423.RptDI0423_Out.rpx")
        Me.ReportHeader = CType(Me.Sections("ReportHeader"), DataDynamics.ActiveReports.ReportHeader)
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GrpHead = CType(Me.Sections("GrpHead"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GroupFooter1 = CType(Me.Sections("GroupFooter1"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        Me.ReportFooter = CType(Me.Sections("ReportFooter"), DataDynamics.ActiveReports.ReportFooter)
        ' If a control is reordered in the designer, CType on the index throws an
        ' InvalidCastException when the type differs, or silently binds the wrong control when the
        ' type matches.
        Me.Label = CType(Me.PageHeader.Controls(0), DataDynamics.ActiveReports.Label)
        Me.Label2 = CType(Me.PageHeader.Controls(1), DataDynamics.ActiveReports.Label)
        Me.txtTotalPage = CType(Me.PageHeader.Controls(2), DataDynamics.ActiveReports.TextBox)
        Me.txtPage = CType(Me.PageHeader.Controls(3), DataDynamics.ActiveReports.TextBox)
        Me.TextBox2 = CType(Me.PageHeader.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.TextBox3 = CType(Me.PageHeader.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.TextBox4 = CType(Me.PageHeader.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.Label7 = CType(Me.PageHeader.Controls(7), DataDynamics.ActiveReports.Label)
        Me.Label8 = CType(Me.PageHeader.Controls(8), DataDynamics.ActiveReports.Label)
        Me.Label9 = CType(Me.PageHeader.Controls(9), DataDynamics.ActiveReports.Label)
        Me.Label10 = CType(Me.PageHeader.Controls(10), DataDynamics.ActiveReports.Label)
        Me.TextBox5 = CType(Me.PageHeader.Controls(11), DataDynamics.ActiveReports.TextBox)
        Me.Line1 = CType(Me.GrpHead.Controls(0), DataDynamics.ActiveReports.Line)
        Me.Label19 = CType(Me.GrpHead.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblTENPOCD = CType(Me.GrpHead.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblTENPONM = CType(Me.GrpHead.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblH20 = CType(Me.GrpHead.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblH21 = CType(Me.GrpHead.Controls(5), DataDynamics.ActiveReports.Label)
        Me.txtH01 = CType(Me.GrpHead.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.txtH07 = CType(Me.GrpHead.Controls(7), DataDynamics.ActiveReports.TextBox)
        Me.txtH04 = CType(Me.GrpHead.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.txtH03 = CType(Me.GrpHead.Controls(9), DataDynamics.ActiveReports.TextBox)
        Me.txtH06 = CType(Me.GrpHead.Controls(10), DataDynamics.ActiveReports.TextBox)
        Me.txtH05 = CType(Me.GrpHead.Controls(11), DataDynamics.ActiveReports.TextBox)
        Me.txtH02 = CType(Me.GrpHead.Controls(12), DataDynamics.ActiveReports.TextBox)
        Me.txtTANA = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.txtERR = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.TextBox)
        Me.txtNM = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.TextBox)
        Me.txtJAN = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.TextBox)
        Me.txtKOSU = CType(Me.Detail.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.txtTEIKA = CType(Me.Detail.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.txtKUBN = CType(Me.Detail.Controls(6), DataDynamics.ActiveReports.TextBox)
    End Sub

#Region " プロパティ設定 "
    ''' <summary>
    ''' レポートの初期化
    ''' </summary>
    Private Sub RptDI0423_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        '背景色を白に変更
        Me.Detail.BackColor = Color.Empty

        ' When the setting is 1, the page number and its label are hidden, Label is moved, and
        ' txtTotalPage switches to a running summary over the whole report.
        If gintIniTotalPage = 1 Then
            Me.Label.Left = 6.8
            Me.txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            Me.txtPage.Visible = False
            Me.Label2.Visible = False
        End If

        '----------------------------------------------------------------------------------------------------------------------
        'DI0423固有部分
        '----------------------------------------------------------------------------------------------------------------------

        '---------------------------------------------------------------------------------------------------
        ' 検索条件設定処理
        sub検索条件設定処理()

        '---------------------------------------------------------------------------------------------------
        ' ヘッダー項目設定処理
        subヘッダー項目設定処理()

        '----------------------------------------------------------------------------------------------------------------------
        'DI0423固有部分(END)
        '----------------------------------------------------------------------------------------------------------------------

        ' 下代表示
        If gintIni下代表示 = 0 Then
        Else
        End If

        'フィールドに項目追加
        Me.Fields.Add("PGMID")
        ' These names are the keys that FetchData and DataInitialize write into; a name that is
        ' not added here would fail on Fields(name).
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("DATE")
        Me.Fields.Add("TITLE")
        Me.Fields.Add("MT0403_SEQ")
        Me.Fields.Add("TENPOCD")
        Me.Fields.Add("TENPONM")
        Me.Fields.Add("TANA")
        Me.Fields.Add("KUBN")
        Me.Fields.Add("JAN")
        Me.Fields.Add("NM")
        Me.Fields.Add("KOSU")
        Me.Fields.Add("TEIKA")
        Me.Fields.Add("ERR")
        Me.Fields.Add("TENPO")


        '初期処理
        i = 0
        ' Rewound here because DataInitialize runs before the first FetchData.
        Me.mintPage = 0
        Me.mintGyo = 0
        Me.mbln1LinePrint = True

        Me.Fields("TITLE").Value = gHeaderTitle
        Me.Fields("PGMID").Value = gstrPGMID
        Me.Fields("VER").Value = gstrVER
        ' The "#######0" pattern keeps at least one digit, so a sequence of 0 prints "0" rather
        ' than an empty string.
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' Only yyyy, MM, dd, HH, mm and ss are replaced from Now; the surrounding Japanese text
        ' and the colons are passed through as literal characters.
        Me.Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        'プログレスバー設定
        gcntFP.mcntFPintPbar(0) = mintDitailMax
    End Sub

    ''' <summary>
    ''' 明細データフェッチ
    ''' </summary>
    Private Sub RptDI0423_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        Dim objKEY(0) As Object             ' 検索キー
        Dim intC As Integer
        ' 初期化
        Dim ldr As DataRow                  ' 検索結果DataRow

        ' 業務処理
        intC = 0

        '終了判定
        If mintI > mintDitailMax - 1 Then
            ' The test is equivalent to mintI >= row count. With 3 rows, calls read indexes 0, 1
            ' and 2, and the fourth call ends the report; with 0 rows, the first call ends it and
            ' no detail prints.
            eArgs.EOF = True
            Exit Sub
        End If


        Dim drr As DataRow = gdtbMain.Rows(mintI)

        ' Both TENPOCD and TENPO receive the same value; "####0" drops nothing but leading zeros,
        ' so 7 prints as "7" and 0 prints as "0".
        Me.Fields("TENPOCD").Value = (Format(drr("TENPO"), "####0"))

        Me.Fields("TENPO").Value = (Format(drr("TENPO"), "####0"))

        ' 配列にセット
        objKEY(0) = CInt(drr("TENPO"))
        ' Rows.Find needs gdtbTenpo to have a one-column primary key compatible with an Integer,
        ' or it throws.
        ldr = gdtbTenpo.Rows.Find(objKEY)
        If ldr Is Nothing Then
            '表示
            With gobjCommDB
                ' For a store code missing from gdtbTenpo, message 87 is shown as the name. If
                ' FncGET_MSG returns False, TENPONM is not assigned for this row and keeps the
                ' value it already held.
                If .FncGET_MSG(87, 87) Then
                    Me.Fields("TENPONM").Value = .mstrMsg_1
                End If
            End With
        Else
            Me.Fields("TENPONM").Value = ldr("NM")
        End If

        Me.Fields("TANA").Value = drr("TANA")

        ' Only 3 prints a label. 1 and any other value print blank.
        If CInt(drr("KUBN")) = 1 Then
            ' Blank for 1 as well as for unlisted values, so only 3 differs in the output.
            Me.Fields("KUBN").Value = ""
        ElseIf CInt(drr("KUBN")) = 3 Then
            Me.Fields("KUBN").Value = "部門振替"
        Else
            Me.Fields("KUBN").Value = ""
        End If

        ' CLng throws on DBNull or non-numeric text. The numeric conversion also strips leading
        ' zeros, so a stored "0123" prints as "123".
        Me.Fields("JAN").Value = Format(CLng(drr("JAN")), "############0")

        ' CStr throws if NM is DBNull, so the column must always hold a value.
        Me.Fields("NM").Value = (CStr(drr("NM")).Trim)

        ' Group separators are added, so 1234 prints as "1,234" and 0 prints as "0"; TEIKA below
        ' uses the same pattern.
        Me.Fields("KOSU").Value = Format(drr("KOSU"), "###,##0")

        Me.Fields("TEIKA").Value = Format(drr("TEIKA"), "###,##0")

        ' Only an exact DELDATE of 99999999 marks the row; CInt throws on DBNull or non-numeric
        ' values.
        If CInt(drr("DELDATE")) = 99999999 Then
            Me.Fields("ERR").Value = "エラー"
        Else
            ' The non-error text is three full-width spaces, not an empty string.
            Me.Fields("ERR").Value = "　　　"
        End If

        ' Advanced after all fields are filled. An exception above leaves the cursor on the same
        ' row.
        mintI = mintI + 1

        'プログレスバー設定
        gcntFP.mcntFPintPbar(1) = mintI

        'プログレスバー表示
        gcntFP.cntsubFP_Disp(6)

        ' Must be reset to False on each successful fetch, or ActiveReports would stop after this
        ' record.
        eArgs.EOF = False

    End Sub

    ''' <summary>
    ''' 明細データのフォーマット
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        '店舗・商品変わった場合、ブックマーク追加
        Me.Detail.AddBookmark("(店舗：" & Me.lblTENPOCD.Text & ")" & Me.lblTENPONM.Text & Chr(92) & "(棚番号：" & Me.txtTANA.Text & ")" & Chr(92) & "(商品：" & Me.txtJAN.Text & ")" & Me.txtNM.Text)

        '件数カウント
        i = i + 1

    End Sub

#End Region

#Region " プロパティ設定_Sub "

    ''' <summary>
    ''' ヘッダー項目設定処理
    ''' </summary>
    Private Sub subヘッダー項目設定処理()
        ' Only element 1 of the header array is read, so that element must exist and be filled
        ' before the report initializes.
        Dim intCntTemp As Integer = 1

        Me.txtH01.Text = gudt帳票ヘッダー項目Data(intCntTemp).mstrHeaderNm1
        Me.txtH02.Text = gudt帳票ヘッダー項目Data(intCntTemp).mstrHeaderNm2
        Me.txtH03.Text = gudt帳票ヘッダー項目Data(intCntTemp).mstrHeaderNm3
        Me.txtH04.Text = gudt帳票ヘッダー項目Data(intCntTemp).mstrHeaderNm4
        Me.txtH05.Text = gudt帳票ヘッダー項目Data(intCntTemp).mstrHeaderNm5
        Me.txtH06.Text = gudt帳票ヘッダー項目Data(intCntTemp).mstrHeaderNm6
        Me.txtH07.Text = gudt帳票ヘッダー項目Data(intCntTemp).mstrHeaderNm7
    End Sub

    ''' <summary>
    ''' 検索条件設定処理
    ''' </summary>
    Private Sub sub検索条件設定処理()
    End Sub

#End Region


End Class
