''' <summary>
''' Offers CountryMaster, StateMaster and CityMaster. OK sets FormName to the choice; closing
''' otherwise leaves it as the caller set it.
''' </summary>
Public Class AddressAttribute
    Public FormName As String

    Private Sub AddressAttribute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox_FormName.SelectedItem = FormName
    End Sub

    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        FormName = ComboBox_FormName.Text
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
