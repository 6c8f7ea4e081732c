' Stand-in for the shop's shared common DB object, which can't be had here: messages come from the
' small message master file MSG.txt (message no, sub no, text; tab separated) beside the program.

''' <summary>
''' 共通DBクラス (代替)
''' </summary>
Public Class clsCommDB

    ''' <summary>
    ''' 取得したメッセージ
    ''' </summary>
    Public mstrMsg_1 As String
    ''' <summary>
    ''' 印刷SEQ
    ''' </summary>
    Public mintPrintSEQ_999 As Integer

    ''' <summary>
    ''' メッセージマスタからメッセージを取得する。無ければ False。
    ''' </summary>
    Public Function FncGET_MSG(ByVal intMsgNo As Integer, ByVal intSubNo As Integer) As Boolean
        For Each strLine As String In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MSG.txt"))
            Dim strItem() As String = strLine.Split(ControlChars.Tab)
            If CInt(strItem(0)) = intMsgNo AndAlso CInt(strItem(1)) = intSubNo Then
                mstrMsg_1 = strItem(2)
                Return True
            End If
        Next
        Return False
    End Function

End Class
