''' <summary>The MSR dialog's jobs that write files (the QE offer, the code comparison, the P&amp;ID XML, the configuration file) and the recovery of an RG2/RG4 configuration.</summary>
Public Class MsrFilesTests

    ''' <summary>
    ''' Opens the dialog as the host does (MsrDialog.OpenMsr), hands it to the user's part and then
    ''' leaves it by Exit; meanwhile a message box is answered as the user would: Yes (or OK), and
    ''' No to saving on Exit.
    ''' </summary>
    Private Shared Function OpenMsr(ByVal oUser As Action(Of SELLENIX.formReg), Optional ByVal sData As String = "msr.txt") As HostRun
        Using oBoxes As New Timer With {.Interval = 250}
            AddHandler oBoxes.Tick,
                Sub()
                    For Each oBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToArray
                        Dim sText As String = oBox.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oBox)
                        Dim sAnswer As String = If(sText.StartsWith("Save before close"), "No", "Yes")
                        All(oBox).OfType(Of Button).First(Function(b) b.Text = sAnswer OrElse b.Text = "OK").PerformClick()
                    Next
                End Sub
            oBoxes.Start()
            Return MsrDialog.OpenMsr(Sub(oForm)
                                         oUser(oForm)
                                         Find(Of Button)(oForm, "btnExit").PerformClick()
                                     End Sub, Nothing, sData)
        End Using
    End Function

    ''' <summary>The files in the repo root whose names (Windows paths here) start with the text.</summary>
    Private Shared Function Written(ByVal sStart As String) As String()
        Return Directory.GetFiles(Root).Where(Function(f) Path.GetFileName(f).StartsWith(sStart)).ToArray
    End Function

    ''' <summary>Clicks a button and, where the job ends by opening its file with the system, which can fail here, goes on.</summary>
    Private Shared Sub Click(ByVal oForm As Form, ByVal sName As String)
        Try
            Find(Of Button)(oForm, sName).PerformClick()
        Catch ex As ComponentModel.Win32Exception
        End Try
    End Sub

    ''' <summary>A cell of a written workbook, as text.</summary>
    Private Shared Function CellOf(ByVal sFile As String, ByVal sSheet As String, ByVal sCell As String) As String
        Dim oXls As New ISCXLSVB6.CXls
        Assert.True(oXls.OpenSheet(Path.Combine(Root, sFile), sSheet))
        CellOf = CStr(oXls.Cell(sCell))
        oXls.CloseSheet()
    End Function

    <Fact>
    Public Sub QeStampWritesTheOfferWorkbook()
        Array.ForEach(Written("C:\Temp\Aqe_"), AddressOf File.Delete)
        OpenMsr(Sub(oForm) Click(oForm, "btnQeStamp"))
        Dim sFile As String = Path.GetFileName(Written("C:\Temp\Aqe_").Single)
        Assert.Matches("^C:\\Temp\\Aqe_\d{8}_\d{4}_8312045_RG 0\.2\.xlsm$", sFile)
        Assert.Equal("8312045", CellOf(sFile, "ScT_QE", "C2"))
        Assert.Equal("GR35C-ZID.DC.CR", CellOf(sFile, "ScT_QE", "C47"))
        Assert.Equal("Allarme Ventilatore Mandata", CellOf(sFile, "ListIO", "D12"))
        Assert.Equal({"Q", "ID0000: Tipo di fornitura", "Quadro con regolazione"}, {"A3", "B3", "B4"}.Select(Function(c) CellOf(sFile, "QuestionsAnswer", c)))
    End Sub

    <Fact>
    Public Sub CompareListsTheOldAndTheNewCodes()
        Const sFile As String = "C:\configurator\aircalc2\DAT10041\RES\MSR\CompareCode.xlsx"
        Dim aTemplate() As Byte = File.ReadAllBytes(Path.Combine(Root, sFile))
        Try
            OpenMsr(
                Sub(oForm)
                    Find(Of RadioButton)(oForm, "radioBtn1").PerformClick()
                    Click(oForm, "btnCompare")
                End Sub)
            Assert.Equal({"OLD", "Avviso_Qe_16", "Avviso_Qe_8", Nothing, "NEW", "Avviso_Qe_1", "CanalineDiPotenza", "230", "H:600 L:500 P:200"},
                         {"A1", "B2", "B4", "B5", "F1", "G2", "G7", "C7", "C8"}.Select(Function(c) CellOf(sFile, "sheetCompare", c)))
        Finally
            ' The job fills the shipped workbook in place.
            File.WriteAllBytes(Path.Combine(Root, sFile), aTemplate)
        End Try
    End Sub

    <Fact>
    Public Sub PidExportWritesUtaXml()
        File.Delete(Path.Combine(Root, "C:\PDF\UTA.xml"))
        OpenMsr(Sub(oForm) Click(oForm, "btnPID"))
        Dim oUta As XElement = XDocument.Parse(File.ReadAllText(Path.Combine(Root, "C:\PDF\UTA.xml"))).Root
        Assert.Equal({"8312045", "RG 0.2", "1,2,3"}, {"NumberOrder", "Version", "SEmandata"}.Select(Function(n) oUta.Element("Info").Element(n).Value))
        Assert.Contains("ID7~Allarme Ventilatore Mandata", oUta.Element("Info").Element("ListIO").Value)
        Assert.Equal({"F", "W", "VF"}, oUta.Elements("section").Select(Function(x) x.Element("TypeCO").Value))
    End Sub

    <Fact>
    Public Sub DownloadedConfigurationUploadsBack()
        Dim sFile As String = Path.Combine(Path.GetTempPath, "msr-config.txt")
        File.Delete(sFile)
        Dim aSupply As New List(Of Integer)
        OpenMsr(
            Sub(oForm)
                Using New DialogAnswer(sFile)
                    Click(oForm, "btnDownloadConfig")
                End Using
                Find(Of RadioButton)(oForm, "radioBtn1").PerformClick()
                aSupply.Add(oForm.MSR.WhichAnswerChecked(0))
                Using New DialogAnswer(sFile)
                    Click(oForm, "btnUploadConfig")
                End Using
                aSupply.Add(oForm.MSR.WhichAnswerChecked(0))
            End Sub)
        Assert.Equal("0|0|SUP|REG§1|1|BRAND|CAREL§2|2|PROT|BACIP§3|0|AQ|NO§4|0|MAT|PLT§5|0|FAN|BASE§6|1|TERM|TOUCH§8|0|DOC|IO", File.ReadAllLines(sFile).Single)
        Assert.Equal({1, 0}, aSupply)
    End Sub

    <Fact>
    Public Sub PreviousConfigurationIsWrittenAsText()
        Dim sFile As String = Path.Combine(Root, "C:\configurator\aircalc2\DAT10041\RES\MSR\QuestionsAnswered.txt")
        File.Delete(sFile)
        OpenMsr(Sub(oForm) Click(oForm, "btnPreviousConfig"))
        Dim aLines() As String = File.ReadAllLines(sFile)
        Assert.Equal({"DOMANDA:    ID0000: Tipo di fornitura", "RISPOSTA:    Quadro con regolazione"}, aLines.Take(2))
        Assert.Equal(8, aLines.Count(Function(l) l.StartsWith("RISPOSTA:")))
        Assert.Contains("RISPOSTA:    BACnet IP", aLines)
        Assert.Contains("RISPOSTA:    Terminale touch", aLines)
    End Sub

    <Fact>
    Public Sub PreviousConfigurationOfASingleRecord()
        Dim sData As String = Path.Combine(Path.GetTempPath, "msr-one.txt")
        File.WriteAllLines(sData, File.ReadAllLines(HostRun.DataPath("msr.txt")).Select(Function(l) If(l.StartsWith("GD.MSR.opts = "), "GD.MSR.opts = ""ID;S|Srt;I|Ref;S|Tp;S|Sel;I|Qta;D|Meh;S|Txt;S|Inf;S|LKey;S§|1|GD|T|0|||ID0000: Tipo di fornitura|""", l)))
        Dim sFile As String = Path.Combine(Root, "C:\configurator\aircalc2\DAT10041\RES\MSR\QuestionsAnswered.txt")
        File.Delete(sFile)
        Dim oError As Exception = Nothing
        OpenMsr(Sub(oForm)
                    Try
                        Click(oForm, "btnPreviousConfig")
                    Catch ex As Exception
                        oError = ex
                    End Try
                End Sub, sData)
        Assert.Null(oError)
        Assert.Equal({""}, File.ReadAllLines(sFile))
    End Sub

    <Fact>
    Public Sub ResetStartsAFreshConfiguration()
        Dim sPrice As String = Nothing, iProtocol As Integer = -1
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Click(oForm, "btnReset")
                sPrice = Find(Of Control)(oForm, "lblQePrice").Text
                iProtocol = oForm.MSR.WhichAnswerChecked(2)
            End Sub)
        Assert.Equal("0", sPrice)
        Assert.Equal(0, iProtocol)
        Assert.Equal({0, 0}, {"GD.MSR.valid", "GD.MSR.calc"}.Select(Function(k) CInt(h.Host.GetValue(k))))
    End Sub

    <Fact>
    Public Sub RecoverTakesTheRg2Configuration()
        ' msr.txt's RG2 block: key RG2, no cfg, the options as RG2 wrote them.
        Dim sData As String = Path.Combine(Path.GetTempPath, "msr-rg2.txt")
        File.WriteAllText(sData, File.ReadAllText(HostRun.DataPath("msr.txt")).Replace(vbLf & "#RG2 ", vbLf))
        Dim aAnswers() As Integer = Nothing
        Dim h As HostRun = OpenMsr(
            Sub(oForm)
                Click(oForm, "btnRecover")
                aAnswers = Enumerable.Range(0, 9).Select(Function(q) oForm.MSR.WhichAnswerChecked(q)).ToArray
                Click(oForm, "btnSave")
            End Sub, sData)
        Assert.Equal({0, 1, 1, 1, 3, 1, 1, -1, 0}, aAnswers)
        Assert.Equal("0|0|SUP|REG§1|1|BRAND|CAREL§2|1|PROT|MBTCP§3|1|AQ|QCO2§4|3|MAT|MEC§5|1|FAN|CAF§6|1|TERM|TOUCH§8|0|DOC|IO", h.Host.GetValue("GD.MSR.cfg"))
    End Sub

    <Fact>
    Public Sub RecoverTakesAShortRg2ConfigurationAndItsLastRecord()
        Dim aAnswers() As Integer = Nothing, iTerminal As Integer = -1
        ' Three old questions only: fewer than five chosen options.
        OpenMsr(Sub(oForm)
                    Click(oForm, "btnRecover")
                    aAnswers = Enumerable.Range(0, 3).Select(Function(q) oForm.MSR.WhichAnswerChecked(q)).ToArray
                End Sub, Rg2Cut("Id0003-Opz3|11|GD|O|0|0|||"))
        Assert.Equal({0, 1, 1}, aAnswers)
        ' The options end on the terminal's chosen option (Id0007-Opz2, the touch terminal).
        OpenMsr(Sub(oForm)
                    Click(oForm, "btnRecover")
                    iTerminal = oForm.MSR.WhichAnswerChecked(6)
                End Sub, Rg2Cut("Id0007-Opz2|27|GD|O|1|0|||"))
        Assert.Equal(1, iTerminal)
    End Sub

    ''' <summary>msr.txt's RG2 block with its options cut after the record that ends with the text.</summary>
    Private Shared Function Rg2Cut(ByVal sLast As String) As String
        Dim sData As String = Path.Combine(Path.GetTempPath, "msr-rg2-cut.txt")
        Dim sText As String = File.ReadAllText(HostRun.DataPath("msr.txt")).Replace(vbLf & "#RG2 ", vbLf)
        Dim iCut As Integer = sText.IndexOf(sLast, sText.LastIndexOf("GD.MSR.opts = ")) + sLast.Length
        File.WriteAllText(sData, sText.Substring(0, iCut) & """" & sText.Substring(sText.IndexOf(vbLf, iCut)))
        Return sData
    End Function
End Class
