''' <summary>The MSR configurator dialog, opened by the host's MSROPEN.</summary>
Public Class MsrTests

    ''' <summary>Raises a control's own event as a key press, click or focus loss does (OnKeyDown, OnClick, OnLeave).</summary>
    Private Shared Sub Raise(ByVal oControl As Control, ByVal sOn As String, ByVal e As EventArgs)
        oControl.GetType.GetMethod(sOn, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(oControl, {e})
    End Sub

    Private Shared Sub Key(ByVal oForm As Form, ByVal ParamArray aKeys() As Keys)
        For Each k As Keys In aKeys
            Raise(oForm, "OnKeyDown", New KeyEventArgs(k))
        Next
    End Sub

    ''' <summary>The question shown and its checked answer.</summary>
    Private Shared Function Shown(ByVal oForm As Form) As String
        Dim oAnswer As RadioButton = Find(Of Control)(oForm, "backPanel").Controls.OfType(Of RadioButton).FirstOrDefault(Function(r) r.Checked)
        Return Find(Of Label)(oForm, "labelQ").Text & "=" & If(oAnswer Is Nothing, "", oAnswer.Text)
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
        Assert.Equal("ID0000: Tipo di fornitura", sQuestion)
        Assert.Equal({"Quadro con regolazione", "Quadro solo potenza"}, aAnswers)
        Assert.Equal({"ID0000: Tipo di fornitura=Quadro con regolazione", "ID0002: Protocollo di comunicazione=BACnet IP", "ID0003: Controllo qualità aria=Nessuno", "ID0004: Materiale del quadro elettrico=Termoplastico, porta trasparente", "ID0005: Regolazione ventilatori=Standard", "ID0006: Terminale utente=Terminale touch"}, aTree)
        Assert.Equal(2, iProtocol)
        Assert.Empty(h.Host.CalcFlags)
        h.Host.Values("GD.MSR.active") = 0.0
        Assert.Equal(False, h.Run("MSROPEN"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheAnswersBackToTheHost()
        Dim sStatus As String = Nothing
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Find(Of RadioButton)(oForm, "radioBtn1").PerformClick()
                sStatus = Find(Of Control)(oForm, "lblQePrice").Text & "|" & Find(Of Control)(oForm, "lblStateConfig").Text
                Find(Of Button)(oForm, "btnSave").PerformClick()
                sStatus &= "|" & Find(Of Control)(oForm, "lblStateConfig").Text & "|" & Find(Of Control)(oForm, "btnSave").Visible
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub)
        ' The power-only panel has its own price (230 with control).
        Assert.Equal("216|Config non salvata|Config Salvata|False", sStatus)
        Assert.Equal("0|1|SUP|POW§4|0|MAT|PLT§7|0|SPACE|NOSP§8|0|DOC|IO", h.Host.GetValue("GD.MSR.cfg"))
        Assert.Equal("RG 0.2", h.Host.GetValue("GD.MSR.key"))
        Assert.Equal("CFT~CH1~CFANF~CMOT~", h.Host.GetValue("GD.MSR.schema"))
        Assert.Contains("§Id0opz-1|3|GD|O|1|0||Quadro solo potenza|§", CStr(h.Host.GetValue("GD.MSR.opts")))
        Assert.Contains("§5|SE3|1|1|CanalineDiPotenza|CanalineDiPotenza||1|", CStr(h.Host.GetValue("GD.MSR.parts")))
        Assert.Contains("|Avviso_Qe_14|Avviso Avviso_Qe_14||1||||||1|0|0|0|0|0|0|0|0|0|0|0|0|0|216|", CStr(h.Host.GetValue("GD.MSR.parts")))
        Assert.Equal("0§4§7§8~SUP|MAT|SPACE|DOC", h.Host.GetValue("GD.MSR.msgs"))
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
                Key(oForm, Keys.Right)
                aSeen.Add(Shown(oForm))
                Key(oForm, Keys.Left)
                aSeen.Add(Shown(oForm))
                ' A click on a question of the tree shows that question.
                Dim oTree As TreeView = Find(Of TreeView)(oForm, "treeV")
                Dim oNode As TreeNode = oTree.Nodes(3)
                Cursor.Position = oTree.PointToScreen(New System.Drawing.Point(oNode.Bounds.X + 5, oNode.Bounds.Y + oNode.Bounds.Height \ 2))
                Raise(oTree, "OnClick", EventArgs.Empty)
                aSeen.Add(Shown(oForm))
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub)
        Assert.Equal({"ID0002: Protocollo di comunicazione=True", "ID0003: Controllo qualità aria=False", "ID0002: Protocollo di comunicazione=True",
                      "ID0003: Controllo qualità aria=Nessuno", "ID0002: Protocollo di comunicazione=BACnet IP", "ID0004: Materiale del quadro elettrico=Termoplastico, porta trasparente"}, aSeen)
    End Sub

    <Fact>
    Public Sub TheTerminalQuestionIsAnsweredAndSaved()
        Dim sShown As String = Nothing
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                ' Right five times to the last question shown, with its saved answer; Up to the standard terminal.
                Key(oForm, Keys.Right, Keys.Right, Keys.Right, Keys.Right, Keys.Right)
                sShown = Shown(oForm)
                Key(oForm, Keys.Up, Keys.Control Or Keys.S)
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub)
        Assert.Equal("ID0006: Terminale utente=Terminale touch", sShown)
        Assert.Contains("§6|0|TERM|STD§", CStr(h.Host.GetValue("GD.MSR.cfg")))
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
        Assert.Equal({"ID0000: Type of supply|Panel with control|Exit", "ID0000: Type de fourniture|Tableau avec régulation|Sortir", "ID0000: Tipo di fornitura|Quadro con regolazione|Esci"}, aSeen)
        Assert.Equal(1, CInt(h.Host.GetValue("GD.MSR.id")))
    End Sub

    <Fact>
    Public Sub AnsweringShowsTheErrorsTheTreeColoursAndTheQePrice()
        Dim aSeen As New List(Of String)
        Dim oColour As System.Drawing.Color
        OpenMsr(
            Sub(oForm)
                Dim oError As Control = Find(Of Control)(oForm, "labelError0")
                aSeen.Add(Find(Of Control)(oForm, "lblQePrice").Text)
                ' Right to the panel material, Down to the metal blind door: a dearer panel.
                Key(oForm, Keys.Right, Keys.Right, Keys.Right, Keys.Down, Keys.Down, Keys.Down)
                aSeen.Add(Shown(oForm) & "|" & Find(Of Control)(oForm, "lblQePrice").Text)
                ' Right to the fan control, Down from standard to air quality, which needs a quality sensor.
                Key(oForm, Keys.Right, Keys.Down, Keys.Down)
                aSeen.Add(Shown(oForm) & "|" & oError.Visible & "|" & oError.Text & "|" & Find(Of Control)(oForm, "lblStateConfig").Text)
                Key(oForm, Keys.Left)
                oColour = Find(Of TreeView)(oForm, "treeV").Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "ID0005: Regolazione ventilatori").ForeColor
                ' In English, E leads to the question of the first error; Up picks constant airflow, which clears it.
                Find(Of Control)(oForm, "languageComboBox").Controls.OfType(Of ComboBox).First.SelectedItem = "English"
                Key(oForm, Keys.E, Keys.Up)
                aSeen.Add(Shown(oForm) & "|" & oError.Visible)
                Using New MessageBoxAnswer("No")
                    Find(Of Button)(oForm, "btnExit").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"0", "ID0004: Materiale del quadro elettrico=Metallo, porta cieca|437",
                      "ID0005: Regolazione ventilatori=Qualità aria|True|ID0005: Con la regolazione qualità aria scegliere una sonda CO2 o VOC|Config Con Errori",
                      "ID0005: Fan control=Constant airflow|False"}, aSeen)
        Assert.Equal(System.Drawing.Color.Red, oColour)
    End Sub

    <Fact>
    Public Sub BrandButtonsSwitchBetweenCarelAndSauter()
        Dim aSeen As New List(Of String)
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Dim oShow = Function() Find(Of Control)(oForm, "btnCarel").Tag & "/" & Find(Of Control)(oForm, "btnSauter").Tag & " " & Find(Of DrakeUI.Framework.DrakeUIAvatar)(oForm, "checkBoxCarel").Symbol & "/" & Find(Of DrakeUI.Framework.DrakeUIAvatar)(oForm, "checkBoxSauter").Symbol & " " & Find(Of TreeView)(oForm, "treeV").Nodes.Count
                Find(Of Button)(oForm, "btnSauter").PerformClick()
                aSeen.Add(oShow())
                Key(oForm, Keys.Control Or Keys.S)
                ' The Carel avatar switches back: the protocol question returns.
                Raise(Find(Of Control)(oForm, "checkBoxCarel"), "OnClick", EventArgs.Empty)
                aSeen.Add(oShow())
                Using New MessageBoxAnswer("No")
                    Find(Of Button)(oForm, "btnExit").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"OFF/ON 86/90 5", "ON/OFF 90/86 6"}, aSeen)
        Assert.Equal("0|0|SUP|REG§1|2|BRAND|SAUTER§3|0|AQ|NO§4|0|MAT|PLT§5|0|FAN|BASE§6|1|TERM|TOUCH§8|0|DOC|IO", h.Host.GetValue("GD.MSR.cfg"))
    End Sub

    <Fact>
    Public Sub AnEmptyPriceOpensTheDialog()
        Dim aQuestions As New List(Of String)
        ' With and without a previous selection.
        For Each sCfg As String In {"", Nothing}
            OpenMsr(Sub(oForm)
                        aQuestions.Add(Find(Of Label)(oForm, "labelQ").Text)
                        Find(Of Button)(oForm, "btnExit").PerformClick()
                    End Sub,
                    Sub(h)
                        h.Host.Values("GD.MSR.price") = ""
                        If sCfg IsNot Nothing Then h.Host.Values("GD.MSR.cfg") = sCfg
                    End Sub)
        Next
        Assert.Equal({"ID0000: Tipo di fornitura", "ID0000: Tipo di fornitura"}, aQuestions)
    End Sub

    <Fact>
    Public Sub PanelIsWideEnoughForItsLastRowOfInverters()
        Environment.CurrentDirectory = MsrDialog.Root
        Dim qe As New SELLENIX.QeReg
        qe.ResetQE()
        ' One GD20 inverter 900 x 100: 1000 wide with its margin, in one row.
        qe.invertersDimensions.Add(New String() {"900", "100", "GD20"})
        qe.ControlSizeNew()
        Assert.Equal("H1200L1100P250", qe.dimensionBox)
    End Sub

    <Fact>
    Public Sub ExitAsksToSaveAChangedSelection()
        For Each sAnswer As String In {"No", "Yes"}
            Dim h As HostRun = OpenMsr(
                Sub(oForm)
                    Find(Of RadioButton)(oForm, "radioBtn1").PerformClick()
                    Using New MessageBoxAnswer(sAnswer)
                        Find(Of Button)(oForm, "btnExit").PerformClick()
                    End Using
                End Sub)
            Dim bSaved As Boolean = sAnswer = "Yes"
            Assert.Equal(If(bSaved, "0|1|SUP|POW§4|0|MAT|PLT§7|0|SPACE|NOSP§8|0|DOC|IO", "0|0|SUP|REG§1|1|BRAND|CAREL§2|2|PROT|BACIP§3|0|AQ|NO§4|0|MAT|PLT§5|0|FAN|BASE§6|1|TERM|TOUCH§8|0|DOC|IO"), h.Host.GetValue("GD.MSR.cfg"))
            Assert.Equal(bSaved, h.Host.CalcFlags.Contains("GD"))
        Next
    End Sub

    <Fact>
    Public Sub QePricePanelAndManualPrice()
        Dim aSeen As New List(Of String)
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Dim oSwitch As Control = Find(Of Control)(oForm, "iSwitchManPrice"), oBox As Control = Find(Of Control)(oForm, "txtBoxManPrice"), oPrice As Control = Find(Of Control)(oForm, "lblQePrice")
                Find(Of Button)(oForm, "btnQePrice").PerformClick()
                aSeen.Add(oPrice.Visible & " " & oPrice.Text & " " & oSwitch.Visible & " " & oBox.Visible)
                Raise(oSwitch, "OnClick", EventArgs.Empty)
                oBox.Text = "1500"
                Raise(oBox, "OnLeave", EventArgs.Empty)
                aSeen.Add(oBox.Visible & " " & CStr(oForm.O.GetValue("GD.MSR.price")))
                Raise(oSwitch, "OnClick", EventArgs.Empty)
                aSeen.Add(oBox.Visible & " " & CStr(oForm.O.GetValue("GD.MSR.price")))
                Raise(oSwitch, "OnClick", EventArgs.Empty)
                Using New MessageBoxAnswer("No")
                    Find(Of Button)(oForm, "btnExit").PerformClick()
                End Using
            End Sub)
        Assert.Equal({"True 230 True False", "True 15001111", "False 230"}, aSeen)
        Assert.Equal("15001111", CStr(h.Host.GetValue("GD.MSR.price")))
    End Sub

    <Fact>
    Public Sub UserLevelZeroExcludesFieldElements()
        Dim bShown As Boolean
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Dim oSwitch As Control = Find(Of Control)(oForm, "iSwitchEsclEleInCampo")
                bShown = oSwitch.Visible
                Raise(oSwitch, "OnClick", EventArgs.Empty)
                Find(Of Button)(oForm, "btnSave").PerformClick()
                Find(Of Button)(oForm, "btnExit").PerformClick()
            End Sub,
            Sub(oHost) oHost.Host.Values("HDR.SLC.slcid") = 10000.0)
        Assert.True(bShown)
        Assert.Equal("1", h.Host.GetValue("GD.MSR.FAB.namea"))
    End Sub
End Class

''' <summary>The MSR dialog as the host opens it.</summary>
Friend Module MsrDialog
    ''' <summary>Runs MSROPEN on the host data file (msr.txt) and, once the dialog has loaded, hands it to the user's part.</summary>
    Friend Function OpenMsr(ByVal oUser As Action(Of SELLENIX.formReg), Optional ByVal oHost As Action(Of HostRun) = Nothing, Optional ByVal sData As String = "msr.txt") As HostRun
        Dim h As New HostRun(sData)
        If oHost IsNot Nothing Then oHost(h)
        ' The dialog reads its files at the paths the code names, from the repo root.
        Environment.CurrentDirectory = Root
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

    ''' <summary>The repo root, where the MSR data files lie at the paths the code names.</summary>
    Friend ReadOnly Property Root As String
        Get
            Return IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        End Get
    End Property
End Module
