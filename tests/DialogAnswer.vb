Imports System.Windows.Forms

''' <summary>
''' Answers the next file dialog as a user would: types the file name into the box that has the
''' focus and presses Save, or presses Cancel when the name is Nothing.
''' </summary>
Friend Class DialogAnswer
    Implements IDisposable
    Private ReadOnly mTimer As New Timer With {.Interval = 200}
    Private ReadOnly mFile As String

    Public Sub New(ByVal sFile As String)
        mFile = sFile
        AddHandler mTimer.Tick, AddressOf Answer
        mTimer.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each oForm As Form In Application.OpenForms
            If oForm.GetType.Name <> "DialogForm" Then Continue For
            mTimer.Stop()
            Dim aAll As List(Of Control) = All(oForm).ToList
            If mFile Is Nothing Then
                aAll.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
            Else
                aAll.First(Function(c) c.Focused).Text = mFile
                aAll.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
            End If
            Return
        Next
    End Sub

    Private Shared Function All(ByVal oParent As Control) As IEnumerable(Of Control)
        Return oParent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class
