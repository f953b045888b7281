Imports System.Windows.Forms

''' <summary>The MSR configurator dialog, opened by the host's MSROPEN.</summary>
Public Class MsrTests

    <Fact>
    Public Sub MsrOpenShowsTheQuestionsAndThePreviousSelection()
        Dim h As New HostRun("msr.txt")
        ' The dialog reads its files at the paths the code names, from the repo root.
        Environment.CurrentDirectory = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Dim sQuestion As String = Nothing, aAnswers() As String = Nothing, aTree() As String = Nothing, iProtocol As Integer = -1
        Dim iTicks As Integer = 0
        Using oTimer As New Timer With {.Interval = 250}
            AddHandler oTimer.Tick,
                Sub()
                    Dim oForm As SELLENIX.formReg = Application.OpenForms.OfType(Of SELLENIX.formReg).FirstOrDefault
                    If oForm Is Nothing Then Return
                    iTicks += 1
                    Dim oTree As TreeView = CType(oForm.Controls.Find("treeV", True)(0), TreeView)
                    If oTree.Nodes.Count = 0 AndAlso iTicks < 240 Then Return
                    oTimer.Stop()
                    If oTree.Nodes.Count = 0 Then oForm.Close() : Return
                    sQuestion = oForm.Controls.Find("labelQ", True)(0).Text
                    aAnswers = {"radioBtn0", "radioBtn1"}.Select(Function(n) oForm.Controls.Find(n, True)(0).Text).ToArray
                    aTree = oTree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & "=" & n.Nodes(0).Text).ToArray
                    iProtocol = oForm.MSR.WhichAnswerChecked(2)
                    CType(oForm.Controls.Find("btnExit", True)(0), Button).PerformClick()
                End Sub
            oTimer.Start()
            h.Run("MSROPEN")
        End Using
        Assert.Equal("/OK", h.LastArg.Command)
        Assert.Equal("Tipo di fornitura", sQuestion)
        Assert.Equal({"Quadro con regolazione", "Quadro solo potenza"}, aAnswers)
        Assert.Equal({"Tipo di fornitura=Quadro con regolazione", "Protocollo di comunicazione=BACnet IP", "Controllo qualità aria=Nessuno", "Materiale del quadro elettrico=Termoplastico, porta trasparente"}, aTree)
        Assert.Equal(2, iProtocol)
        h.Host.Values("GD.MSR.active") = 0.0
        Assert.Equal(False, h.Run("MSROPEN"))
    End Sub
End Class
