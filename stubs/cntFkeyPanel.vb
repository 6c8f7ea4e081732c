' Stand-in for the shop's shared function-key panel control (cntFkeyPanel), which can't be had
' here: a Windows Forms control holding a real ProgressBar, with only the members DI0423 calls.
Namespace cntFkeyPanel

    ''' <summary>
    ''' ファンクションキーパネル (代替)
    ''' </summary>
    Public Class cntFP
        Inherits UserControl

        ''' <summary>
        ''' プログレスバー設定値 (0:最大値 1:現在値)
        ''' </summary>
        Public mcntFPintPbar(1) As Integer

        Private ReadOnly mpbrBar As New ProgressBar With {.Dock = DockStyle.Fill}

        Public Sub New()
            Me.Controls.Add(mpbrBar)
        End Sub

        ''' <summary>
        ''' プログレスバー表示 (表示区分は代替では使わない)
        ''' </summary>
        Public Sub cntsubFP_Disp(ByVal intDispKbn As Integer)
            mpbrBar.Maximum = mcntFPintPbar(0)
            mpbrBar.Value = mcntFPintPbar(1)
        End Sub
    End Class

End Namespace
