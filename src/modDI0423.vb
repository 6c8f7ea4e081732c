''' <summary>
''' DI0423 の共通変数と起動処理
''' </summary>
Public Module modDI0423

    ''' <summary>
    ''' 帳票ヘッダー項目
    ''' </summary>
    Public Structure udt帳票ヘッダー項目
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
    End Structure

    Public gdtbMain As DataTable
    Public gdtbTenpo As DataTable
    Public gintIniTotalPage As Integer
    Public gintIni下代表示 As Integer
    Public gHeaderTitle As String
    Public gstrPGMID As String
    Public gstrVER As String
    Public gobjCommDB As clsCommDB
    Public gcntFP As cntFkeyPanel.cntFP
    ''' <summary>
    ''' Declared with upper bound 1, so it has elements 0 and 1; Main fills only element 1, from the
    ''' settings.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(1) As udt帳票ヘッダー項目

    ''' <summary>
    ''' データファイル (タブ区切り、1列目 MAIN か TENPO) を読み、帳票を標準出力に印字する
    ''' </summary>
    Public Sub Main(ByVal args() As String)
        gdtbMain = New DataTable
        gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns.Add("TANA", GetType(String))
        gdtbMain.Columns.Add("KUBN", GetType(Integer))
        gdtbMain.Columns.Add("JAN", GetType(String))
        gdtbMain.Columns.Add("NM", GetType(String))
        gdtbMain.Columns.Add("KOSU", GetType(Integer))
        gdtbMain.Columns.Add("TEIKA", GetType(Integer))
        gdtbMain.Columns.Add("DELDATE", GetType(Integer))
        gdtbTenpo = New DataTable
        ' The store number is the key, so Rows.Find(101) gives that store's row, and a second
        ' TENPO line with the same number throws on Rows.Add.
        gdtbTenpo.PrimaryKey = {gdtbTenpo.Columns.Add("TENPO", GetType(Integer))}
        gdtbTenpo.Columns.Add("NM", GetType(String))
        ' args(0) must name the data file. After the first field, each value fills the next column
        ' and is converted to that column's type. For example, MAIN|101|A-01|1|… gives TENPO 101,
        ' TANA A-01 and KUBN 1. A non-numeric value in an Integer column throws, and so do more
        ' values than there are columns.
        For Each strLine As String In IO.File.ReadAllLines(args(0))
            Dim strItem() As String = strLine.Split(ControlChars.Tab)
            ' Any first field other than TENPO, a blank line included, goes to the main table.
            Dim dtbTable As DataTable = If(strItem(0) = "TENPO", gdtbTenpo, gdtbMain)
            dtbTable.Rows.Add(strItem.Skip(1).ToArray())
        Next

        ' 設定読込
        Dim objSetting As Specialized.NameValueCollection = ConfigurationManager.AppSettings
        ' TotalPage is read with CInt, so a non-numeric setting throws here.
        gintIniTotalPage = CInt(objSetting("TotalPage"))
        gHeaderTitle = objSetting("Title")
        With gudt帳票ヘッダー項目Data(1)
            .mstrHeaderNm1 = objSetting("HeaderNm1")
            .mstrHeaderNm2 = objSetting("HeaderNm2")
            .mstrHeaderNm3 = objSetting("HeaderNm3")
            .mstrHeaderNm4 = objSetting("HeaderNm4")
            .mstrHeaderNm5 = objSetting("HeaderNm5")
            .mstrHeaderNm6 = objSetting("HeaderNm6")
            .mstrHeaderNm7 = objSetting("HeaderNm7")
        End With
        gstrPGMID = "DI0423"
        gstrVER = My.Application.Info.Version.ToString

        gobjCommDB = New clsCommDB
        gcntFP = New cntFkeyPanel.cntFP
        Dim frmMain As New Form With {.Text = gstrPGMID}
        frmMain.Controls.Add(gcntFP)
        frmMain.Show()

        Dim objRpt As New RptDI0423_Out
        objRpt.Run()
        ' Document lines are joined with a bare LF, which is what the tests split the output on.
        Console.WriteLine(String.Join(vbLf, objRpt.Document))
        frmMain.Close()
    End Sub

End Module
