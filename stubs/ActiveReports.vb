' Stand-in for the ActiveReports engine (DataDynamics.ActiveReports), the renderer, which no registry
' here serves. Only what DI0423 calls: it loads the embedded layout, runs the data events and prints
' each section as one line of the texts of its visible controls, ordered by Left. Page-count
' summaries are not computed.
Namespace DataDynamics.ActiveReports

    Public Enum SummaryRunning
        None
        All
    End Enum

    ''' <summary>
    ''' 帳票の項目
    ''' </summary>
    Public Class Field
        Public Value As Object
    End Class

    Public Class FieldCollection
        Inherits Dictionary(Of String, Field)

        Public Overloads Sub Add(ByVal strName As String)
            Add(strName, New Field)
        End Sub
    End Class

    ''' <summary>
    ''' 帳票のコントロール。DataField があれば印字前にその項目の値を表示する。
    ''' </summary>
    Public Class ARControl
        Public Left As Single
        Public Visible As Boolean = True
        Public Text As String = ""
        Public DataField As String = ""
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
        Public SummaryRunning As SummaryRunning
    End Class

    Public Class Line
        Inherits ARControl
    End Class

    ''' <summary>
    ''' 帳票のセクション
    ''' </summary>
    Public Class Section
        Public ReadOnly Controls As New List(Of ARControl)
        Public BackColor As Color
        Public DataField As String = ""
        Public Event Format As EventHandler
        Friend mobjReport As ActiveReport

        ''' <summary>
        ''' Unlike ActiveReports, where AddBookmark adds an entry to the document's bookmark tree,
        ''' this stub writes "Bookmark: " and the label as a line of the printed text, between the
        ''' section lines.
        ''' </summary>
        Public Sub AddBookmark(ByVal strLabel As String)
            mobjReport.Document.Add("Bookmark: " & strLabel)
        End Sub

        ''' <summary>
        ''' 項目を表示し、Format を起こしてから1行に印字する
        ''' </summary>
        Friend Sub subPrint()
            For Each objCtl As ARControl In Controls.Where(Function(c) c.DataField <> "")
                objCtl.Text = Convert.ToString(mobjReport.Fields(objCtl.DataField).Value)
            Next
            RaiseEvent Format(Me, EventArgs.Empty)
            Dim strLine As String = String.Join(" ", Controls.Where(Function(c) c.Visible AndAlso c.Text <> "").OrderBy(Function(c) c.Left).Select(Function(c) c.Text))
            If strLine <> "" Then mobjReport.Document.Add(strLine)
        End Sub
    End Class

    Public Class ReportHeader
        Inherits Section
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class ReportFooter
        Inherits Section
    End Class

    ''' <summary>
    ''' 帳票
    ''' </summary>
    Public Class ActiveReport
        Public ReadOnly Sections As New Dictionary(Of String, Section)
        Public ReadOnly Fields As New FieldCollection
        ''' <summary>
        ''' 印字結果。しおりは印字行の間に順に入る。
        ''' </summary>
        Public ReadOnly Document As New List(Of String)
        Public Event DataInitialize As EventHandler
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class

        ''' <summary>
        ''' 埋め込みのレイアウトからセクションとコントロールを作る
        ''' </summary>
        Public Sub LoadLayout(ByVal objType As Type, ByVal strResource As String)
            Dim xdoc As XDocument = XDocument.Load(objType.Assembly.GetManifestResourceStream(strResource))
            For Each xSec As XElement In xdoc.Root.<Section>
                Dim objSec As Section = FncCreate(xSec)
                objSec.mobjReport = Me
                Sections.Add(xSec.@Name, objSec)
                For Each xCtl As XElement In xSec.<Control>
                    Dim objCtl As ARControl = FncCreate(xCtl)
                    objCtl.Left = CSng(If(xCtl.@Left, "0"))
                    objCtl.Text = If(xCtl.@Text, "")
                    objSec.Controls.Add(objCtl)
                Next
            Next
        End Sub

        Private Function FncCreate(ByVal xElm As XElement) As Object
            Dim obj As Object = Activator.CreateInstance(GetType(ActiveReport).Assembly.GetType("DataDynamics.ActiveReports." & xElm.@Type))
            obj.DataField = If(xElm.@DataField, "")
            Return obj
        End Function

        ''' <summary>
        ''' データを読み、グループの変わり目ごとにグループヘッダーを印字する
        ''' </summary>
        Public Sub Run()
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Dim eArgs As New FetchEventArgs
            RaiseEvent FetchData(Me, eArgs)
            subPrint(Of ReportHeader)()
            ' Page header and page footer are printed once each with no page breaks, whereas
            ' ActiveReports repeats them on every page.
            subPrint(Of PageHeader)()
            ' Only the first group header drives grouping here, whereas ActiveReports nests every
            ' group header the report has.
            Dim objGroup As GroupHeader = Sections.Values.OfType(Of GroupHeader)().FirstOrDefault()
            Dim objValue As Object = Nothing
            Do Until eArgs.EOF
                If objGroup IsNot Nothing AndAlso Not Equals(Fields(objGroup.DataField).Value, objValue) Then
                    If objValue IsNot Nothing Then subPrint(Of GroupFooter)()
                    objValue = Fields(objGroup.DataField).Value
                    objGroup.subPrint()
                End If
                subPrint(Of Detail)()
                RaiseEvent FetchData(Me, eArgs)
            Loop
            If objValue IsNot Nothing Then subPrint(Of GroupFooter)()
            subPrint(Of ReportFooter)()
            subPrint(Of PageFooter)()
        End Sub

        Private Sub subPrint(Of T As Section)()
            For Each objSec As Section In Sections.Values.OfType(Of T)()
                objSec.subPrint()
            Next
        End Sub
    End Class

End Namespace
