Imports System.Reflection
''' <summary>
''' Answers in turn the modal windows that a job opens, as a user would: a timer on the test's
''' thread hands each new modal window to the next answer, and cancels it when none is left. The
''' text of each message box is kept in Messages.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    ReadOnly Answers As Queue(Of Action(Of Form))
    ReadOnly Answered As New HashSet(Of Form)
    ReadOnly Ticker As New Timer With {.Interval = 50}

    Sub New(ByVal ParamArray Answers() As Action(Of Form))
        Me.Answers = New Queue(Of Action(Of Form))(Answers)
        AddHandler Ticker.Tick, AddressOf Answer
        Ticker.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each Dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible AndAlso Answered.Add(f)).ToList()
            Dim Text = Field(Dialog, "msgbox_text")
            If Text IsNot Nothing Then Messages.Add(Text)
            Try
                If Answers.Count = 0 Then Dialog.DialogResult = DialogResult.Cancel Else Answers.Dequeue()(Dialog)
            Catch ex As Exception
                Messages.Add(ex.ToString())
                Dialog.DialogResult = DialogResult.Cancel
            End Try
        Next
    End Sub

    ''' <summary>Types Path into a file dialog and clicks Open or Save.</summary>
    Shared Function Pick(ByVal Path As String) As Action(Of Form)
        Return Sub(Dialog)
                   Dim FileDialog = Field(Dialog, "owner")
                   Field(FileDialog, "fileNameComboBox").Text = Path
                   Field(FileDialog, "openSaveButton").PerformClick()
               End Sub
    End Function

    Shared Function Reply(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(Dialog) Dialog.DialogResult = Result
    End Function

    Private Shared Function Field(ByVal Owner As Object, ByVal Name As String) As Object
        Dim Type = Owner.GetType()
        Do Until Type Is Nothing
            Dim Info = Type.GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic)
            If Info IsNot Nothing Then Return Info.GetValue(Owner)
            Type = Type.BaseType
        Loop
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
