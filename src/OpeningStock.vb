''' <summary>
''' Offers the variants of a stock form: FormName without its Batch or Serial ending, plus the
''' ending chosen. OK sets FormName; closing otherwise leaves it as the caller set it.
''' </summary>
Public Class OpeningStock
    Public setting653 As Boolean
    Public FormName As String
    Dim BaseName As String

    Private Sub OpeningStock_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BaseName = FormName
        For Each Ending As String In {"BatchSerial", "Batch", "Serial"}
            If BaseName.EndsWith(Ending) Then
                BaseName = BaseName.Substring(0, BaseName.Length - Ending.Length)
                Exit For
            End If
        Next
        Label_FormName.Text = BaseName
        For Each Opt As RadioButton In GroupBox_Variant.Controls
            Opt.Checked = (BaseName + Opt.Tag = FormName)
        Next
    End Sub

    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        For Each Opt As RadioButton In GroupBox_Variant.Controls
            If Opt.Checked Then FormName = BaseName + Opt.Tag
        Next
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
