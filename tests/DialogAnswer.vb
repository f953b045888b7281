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

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class

''' <summary>What a user finds on a form.</summary>
Friend Module FormControls
    ''' <summary>A control and all the controls inside it, as a user sees them on a form.</summary>
    Friend Function All(ByVal oParent As Control) As IEnumerable(Of Control)
        Return oParent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    ''' <summary>The control of the form with that name, wherever it sits.</summary>
    Friend Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True)(0), T)
    End Function
End Module

''' <summary>Clicks a button ("Yes", "No", "OK") of each message box that shows while it runs, and counts them.</summary>
Friend Class MessageBoxAnswer
    Implements IDisposable
    Private ReadOnly mTimer As New Timer With {.Interval = 100}
    Public Count As Integer

    Public Sub New(ByVal sButton As String)
        AddHandler mTimer.Tick,
            Sub()
                For Each oBox As Form In Application.OpenForms.Cast(Of Form).ToArray
                    Dim oButton As Button = oBox.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = sButton)
                    If oBox.GetType.Name.Contains("MessageBox") AndAlso oButton IsNot Nothing Then
                        Count += 1
                        oButton.PerformClick()
                    End If
                Next
            End Sub
        mTimer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class
