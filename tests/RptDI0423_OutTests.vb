''' <summary>
''' DI0423 の仕事ごとのテスト。データファイルを作り、起動処理から帳票を印字する。
''' </summary>
Public Class RptDI0423_OutTests

    ''' <summary>
    ''' 行を | 区切りで受けてデータファイルを作り、Main の標準出力を行で返す
    ''' </summary>
    Private Function FncRun(ByVal ParamArray strLines() As String) As String()
        Dim strPath As String = IO.Path.GetTempFileName()
        ' Each | becomes a tab, so "TENPO|101|本店" is written as the three fields Main splits on.
        IO.File.WriteAllLines(strPath, strLines.Select(Function(s) s.Replace("|", vbTab)))
        Dim objOut As IO.TextWriter = Console.Out
        Dim objWriter As New IO.StringWriter
        ' Output is captured here and restored in Finally, so a throwing Main leaves neither the
        ' console redirected nor the temp file behind.
        Console.SetOut(objWriter)
        Try
            modDI0423.Main({strPath})
        Finally
            Console.SetOut(objOut)
            IO.File.Delete(strPath)
        End Try
        ' The trailing line break is trimmed so the result holds no empty last element.
        Return objWriter.ToString().TrimEnd(ControlChars.Lf).Split(ControlChars.Lf)
    End Function

    ''' <summary>
    ''' Store 103 has no master row, and the A-02 row is the one the expected lines mark with 部門振替
    ''' and エラー.
    ''' </summary>
    Private ReadOnly mstrData() As String = {
        "TENPO|101|本店",
        "MAIN|101|A-01|1|4901234567894|  りんご  |1234567|198|20261231",
        "MAIN|101|A-02|3|0049012345|みかん缶|5|1250|99999999",
        "MAIN|103|B-01|1|4909876543210|食パン|0|150|20261231"}

    <Fact>
    Public Sub Start_PrintsReportOfDataFile()
        Dim strOut() As String = FncRun(mstrData)
        ' Main leaves the tables in the module's globals, so they can be checked after the run.
        Assert.Equal(3, gdtbMain.Rows.Count)
        Assert.Equal("本店", gdtbTenpo.Rows.Find(101)("NM"))
        Assert.StartsWith("棚卸明細リスト PGMID: DI0423 VER: 1.0.0.0 SEQ: 0 印字日時 : ", strOut(0))
    End Sub

    <Fact>
    Public Sub List_StoreHeaderBeforeItsRows_OneBookmarkPerRow()
        Dim strOut() As String = FncRun(mstrData)
        Assert.Equal("店舗: 101 本店 [ 棚番号 区分 JANコード 商品名 数量 定価 エラー ]", strOut(1))
        Assert.Equal("Bookmark: (店舗：101)本店\(棚番号：A-01)\(商品：4901234567894)りんご", strOut(2))
        Assert.StartsWith("店舗: 103 ", strOut(6))
        Assert.Equal(3, strOut.Count(Function(s) s.StartsWith("Bookmark: ")))
        ' There are nine lines: the page header and the store 101 header, then a bookmark and a
        ' detail line each for A-01 and A-02, then the store 103 header and a bookmark and detail
        ' line for B-01.
        Assert.Equal(9, strOut.Length)
    End Sub

    <Fact>
    Public Sub StoreName_UnknownStorePrintsMessage87()
        Assert.Equal("店舗: 103 店舗マスタ未登録 [ 棚番号 区分 JANコード 商品名 数量 定価 エラー ]", FncRun(mstrData)(6))
    End Sub

    <Fact>
    Public Sub RowRules_KubnJanNameNumbersAndError()
        Dim strOut() As String = FncRun(mstrData)
        Assert.Equal("A-01 4901234567894 りんご 1,234,567 198 　　　", strOut(3))
        Assert.Equal("A-02 部門振替 49012345 みかん缶 5 1,250 エラー", strOut(5))
        Assert.Equal("B-01 4909876543210 食パン 0 150 　　　", strOut(8))
        ' Changing the row's kubn from 3 to 2 keeps エラー but drops 部門振替 in the expected line.
        Assert.Equal("A-03 49012345 みかん缶 5 1,250 エラー", FncRun("TENPO|101|本店", mstrData(2), mstrData(2).Replace("A-02|3", "A-03|2"))(5))
    End Sub

    <Fact>
    Public Sub EmptyData_PrintsNoDetailRow()
        Dim strOut() As String = FncRun("TENPO|101|本店")
        Assert.Single(strOut)
        Assert.StartsWith("棚卸明細リスト ", strOut(0))
    End Sub

    <Fact>
    Public Sub TotalPage_HidesPageNumberAndItsLabel()
        Assert.Contains("頁", FncRun(mstrData)(0).Split(" "c))
        ' Main has just reset the globals from the settings, so setting TotalPage to 1 here
        ' affects only the report built below.
        gintIniTotalPage = 1
        Dim objRpt As New RptDI0423_Out
        objRpt.Run()
        Dim strHeader() As String = objRpt.Document(0).Split(" "c)
        Assert.DoesNotContain("頁", strHeader)
        Assert.Contains("総頁数", strHeader)
    End Sub

    <Fact>
    Public Sub Progress_BarEndsAtRowCount()
        FncRun(mstrData)
        ' A fresh panel starts the bar at zero, and the report reuses the tables FncRun left
        ' without going through Main.
        gcntFP = New cntFkeyPanel.cntFP
        Dim objRpt As New RptDI0423_Out
        objRpt.Run()
        Dim pbrBar As ProgressBar = CType(gcntFP.Controls(0), ProgressBar)
        Assert.Equal(3, pbrBar.Maximum)
        Assert.Equal(3, pbrBar.Value)
    End Sub

End Class
