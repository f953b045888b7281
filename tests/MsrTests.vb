Imports System.Windows.Forms

''' <summary>The MSR configurator dialog, opened by the host's MSROPEN.</summary>
Public Class MsrTests

    ''' <summary>Runs MSROPEN on msr.txt and, once the dialog has loaded, hands it to the user's part.</summary>
    Private Shared Function OpenMsr(ByVal oUser As Action(Of SELLENIX.formReg)) As HostRun
        Dim h As New HostRun("msr.txt")
        ' The dialog reads its files at the paths the code names, from the repo root.
        Environment.CurrentDirectory = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Dim iTicks As Integer = 0
        Using oTimer As New Timer With {.Interval = 250}
            AddHandler oTimer.Tick,
                Sub()
                    Dim oForm As SELLENIX.formReg = Application.OpenForms.OfType(Of SELLENIX.formReg).FirstOrDefault
                    If oForm Is Nothing Then Return
                    iTicks += 1
                    ' The dialog loads its parts and hydraulic tables in the background after the tree.
                    Dim bLoaded As Boolean = Find(Of TreeView)(oForm, "treeV").Nodes.Count > 0 AndAlso oForm.MSR.AllParts IsNot Nothing AndAlso oForm.MSR.tabIdraulic.Tables.Count = 8
                    If Not bLoaded AndAlso iTicks < 240 Then Return
                    oTimer.Stop()
                    If iTicks >= 240 Then oForm.Close() Else oUser(oForm)
                End Sub
            oTimer.Start()
            h.Run("MSROPEN")
        End Using
        Return h
    End Function

    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True)(0), T)
    End Function

    <Fact>
    Public Sub MsrOpenShowsTheQuestionsAndThePreviousSelection()
        Dim sQuestion As String = Nothing, aAnswers() As String = Nothing, aTree() As String = Nothing, iProtocol As Integer = -1
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                sQuestion = Find(Of Label)(oForm, "labelQ").Text
                aAnswers = {"radioBtn0", "radioBtn1"}.Select(Function(n) Find(Of Control)(oForm, n).Text).ToArray
                aTree = Find(Of TreeView)(oForm, "treeV").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & "=" & n.Nodes(0).Text).ToArray
                iProtocol = oForm.MSR.WhichAnswerChecked(2)
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub)
        Assert.Equal("/OK", h.LastArg.Command)
        Assert.Equal("Tipo di fornitura", sQuestion)
        Assert.Equal({"Quadro con regolazione", "Quadro solo potenza"}, aAnswers)
        Assert.Equal({"Tipo di fornitura=Quadro con regolazione", "Protocollo di comunicazione=BACnet IP", "Controllo qualità aria=Nessuno", "Materiale del quadro elettrico=Termoplastico, porta trasparente"}, aTree)
        Assert.Equal(2, iProtocol)
        Assert.Empty(h.Host.CalcFlags)
        h.Host.Values("GD.MSR.active") = 0.0
        Assert.Equal(False, h.Run("MSROPEN"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheAnswersBackToTheHost()
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Find(Of RadioButton)(oForm, "radioBtn1").PerformClick()
                Find(Of Button)(oForm, "btnSave").PerformClick()
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub)
        Assert.Equal("0|1|SUP|POW§4|0|MAT|PLT", h.Host.GetValue("GD.MSR.cfg"))
        Assert.Equal("0§4~SUP|MAT", h.Host.GetValue("GD.MSR.msgs"))
        Assert.Equal(2, CInt(h.Host.GetValue("GD.MSR.calc")))
        Assert.Equal(1, CInt(h.Host.GetValue("GD.MSR.valid")))
        Assert.Contains("GD", h.Host.CalcFlags)
    End Sub

    <Fact>
    Public Sub ForwardAndPreviousWalkTheActiveQuestions()
        Dim aSeen As New List(Of String)
        OpenMsr(
            Sub(oForm)
                For Each sButton As String In {"btnForward", "btnForward", "btnPrevious"}
                    Find(Of Button)(oForm, sButton).PerformClick()
                    aSeen.Add(Find(Of Label)(oForm, "labelQ").Text & "=" & Find(Of RadioButton)(oForm, "RadioBtn2").Checked)
                Next
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub)
        Assert.Equal({"Protocollo di comunicazione=True", "Controllo qualità aria=False", "Protocollo di comunicazione=True"}, aSeen)
    End Sub

    <Fact>
    Public Sub LanguageChoiceTranslatesTheDialog()
        Dim aSeen As New List(Of String)
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Dim oList As ComboBox = Find(Of Control)(oForm, "languageComboBox").Controls.OfType(Of ComboBox).First
                For Each sLanguage As String In {"English", "French", "Italian"}
                    oList.SelectedItem = sLanguage
                    aSeen.Add(Find(Of Label)(oForm, "labelQ").Text & "|" & Find(Of TreeView)(oForm, "treeV").Nodes(0).Nodes(0).Text & "|" & Find(Of Button)(oForm, "btnExit").Text)
                Next
                Find(Of Button)(oForm, "btnSave").PerformClick()
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub)
        Assert.Equal({"Type of supply|Panel with control|Exit", "Type de fourniture|Tableau avec régulation|Sortir", "Tipo di fornitura|Quadro con regolazione|Esci"}, aSeen)
        Assert.Equal(1, CInt(h.Host.GetValue("GD.MSR.id")))
    End Sub
End Class
