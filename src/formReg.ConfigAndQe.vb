' Handles the form's configuration, comparison, export, pricing and controller-brand buttons, plus
' its keyboard shortcuts, by driving the shared MSR object and the O value store. Recover and
' upload first clear the answers to every question, then let MSR reload a selection, and finally
' bring the Sauter and Carel toggles, the status, the error list and the tree back in line. The
' Sauter and Carel handlers keep those two toggles mutually exclusive through their Tag values
' "ON"/"OFF" and the checkbox symbols 90 and 86, and the checkbox clicks route into these
' handlers. Compare and the QE export read "§"-separated records of "|"-separated fields and write
' them into Excel sheets through CXls, then open the file. The price controls show MSR.myQE's
' forecast price and, when the switch is on, a manual price that is stored through SavePriceQE.
Partial Public Class formReg
    Inherits System.Windows.Forms.Form

#Region "button and menu"

    Private Sub btnRecover_Click(sender As Object, e As EventArgs) Handles btnRecover.Click

        ' Recovery works only when the stored key is exactly "RG4" or "RG2"; any other value,
        ' including an empty one, shows the message and returns before any answer is touched.
        If O.GetValue("GD.MSR.key") = "RG4" Or O.GetValue("GD.MSR.key") = "RG2" Then
        Else
            MsgBox("Missing MSR RG2 or RG4", vbInformation, "MSR") : Exit Sub
        End If

        ' Every question is reset before RecoverRg2Rg4Selection runs, so no earlier answer carries over.
        For k As Integer = 0 To MSR.CountQuestion() - 1
            MSR.ManualCheckQuestions(k)
            MSR.UncheckAllAnswers(k)
        Next

        MSR.RecoverRg2Rg4Selection()
        ' When bSauter is active but bSauterQ is not, the Carel side is forced. The Tag is set to
        ' "OFF" first because btnCarel_Click does nothing while its Tag is "ON", so PerformClick
        ' runs its switching branch, and answer 1 of question 2 is checked afterwards.
        If Not xActivateFields("bSauterQ") And xActivateFields("bSauter") Then
            btnCarel.Tag = "OFF"
            btnCarel.PerformClick()
            MSR.CheckAnswer(2, 1)
        End If

        ' The remaining calls rebuild the view after MSR has changed: status, errors, tree, form
        ' repaint and brand image.
        MSR.Refresh()
        changeStatus(1)
        showErrors()
        showOnTree()
        Refresh()
        BrandImageChange()
        backPanel.Focus()

    End Sub

    Private Sub btnUploadConfig_Click(sender As Object, e As EventArgs) Handles btnUploadConfig.Click

        ' Every question is cleared before loading, as in recovery, so the uploaded configuration
        ' starts from empty answers.
        For k As Integer = 0 To MSR.CountQuestion() - 1
            MSR.ManualCheckQuestions(k)
            MSR.UncheckAllAnswers(k)
        Next

        ' The default-answer flag is turned off before UploadConfig runs, so the flag is already
        ' false while the upload happens.
        MSR.changeAnswerDefault = False
        MSR.UploadConfig()

        ' The toggles are matched to the loaded flags. bSauter is tested first, so when both flags
        ' are set, Sauter wins; when neither is set, the toggles keep their current state.
        If xActivateFields("bSauter") Then
            btnSauter.Tag = "ON"
            btnSauter.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\LogoSauter.png")
            checkBoxSauter.Symbol = 90
            checkBoxSauter.ForeColor = Color.SteelBlue
            btnCarel.Tag = "OFF"
            btnCarel.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\carelStandBy2.png")
            checkBoxCarel.Symbol = 86
        ElseIf xActivateFields("bCarel") Then
            btnSauter.Tag = "OFF"
            checkBoxSauter.Symbol = 86
            btnCarel.Tag = "ON"
            checkBoxCarel.Symbol = 90
        End If

        MSR.Refresh()
        changeStatus(1)
        showErrors()
        showOnTree()
        ' Runs both navigation handlers in turn, forward first and then back.
        btnForward.PerformClick()
        btnPrevious.PerformClick()
        backPanel.Focus()

    End Sub

    Private Sub btnDownloadConfig_Click(sender As Object, e As EventArgs) Handles btnDownloadConfig.Click

        MSR.DownloadConfig()
        backPanel.Focus()
        backPanel.Focus()

    End Sub


    Private Sub btnCompare_Click(sender As Object, e As EventArgs) Handles btnCompare.Click

        Dim arrayOld As New Collections.ArrayList()
        Dim arrayNew As New Collections.ArrayList()
        Dim sOldPrice As Double = 0, sNOwPRice As Double = 0
        Dim sOldParts As String = String.Empty, sNowParts As String = String.Empty
        ' The old parts come from the stored value and the current parts are rebuilt by MSR; both
        ' use the same record layout.
        sOldParts = O.GetValue("GD.MSR.parts")
        sNowParts = MSR.DefinitivelyStringParts()

        If sOldParts = String.Empty Then MsgBox("Nessuna configurazione precedente" & vbCrLf, vbInformation, "MSR") : Exit Sub

        ' Record 0 before the first "§" is skipped. Each later record contributes fields 1, 4, 5
        ' and 7 joined by "~", and it is kept only when field 2 equals 1.
        Dim dime() As String = Split(sOldParts, "§")
        For i As Integer = 1 To dime.Length - 1
            Dim dime2() As String = Split(dime(i), "|")

            ' Only the old list drops records whose field 4 contains "MsrVer" or "RG "; the new
            ' list below has no such filter.
            If dime2(4).Contains("MsrVer") Or dime2(4).Contains("RG ") Then Continue For

            Dim s1 As String = dime2(1) & "~" & dime2(4) & "~" & dime2(5) & "~" & dime2(7)

            Select Case dime2(4)
                ' For these Avviso_Qe codes, the price is the integer part of field 27 before the
                ' first "."; for example "1520.75" gives 1520. When several records match, the
                ' last one wins.
                Case "Avviso_Qe_16", "Avviso_Qe_23", "Avviso_Qe_15", "Avviso_Qe_14", "Avviso_Qe_13", "Avviso_Qe_12"
                    Dim dime3() As String = Split(dime2(27), ".")
                    sOldPrice = CDbl(dime3(0))
            End Select

            If CDbl(dime2(2)) = 1 Then arrayOld.Add(s1)
        Next

        dime = Split(sNowParts, "§")
        For i As Integer = 1 To dime.Length - 1
            Dim dime2() As String = Split(dime(i), "|")
            Dim s1 As String = dime2(1) & "~" & dime2(4) & "~" & dime2(5) & "~" & dime2(7)

            Select Case dime2(4)
                Case "Avviso_Qe_16", "Avviso_Qe_23", "Avviso_Qe_15", "Avviso_Qe_14", "Avviso_Qe_13", "Avviso_Qe_12"
                    Dim dime3() As String = Split(dime2(27), ".")
                    sNOwPRice = CDbl(dime3(0))
            End Select


            If CDbl(dime2(2)) = 1 Then arrayNew.Add(s1)
        Next

        ' Both lists are sorted as strings, so the two columns line up alphabetically rather than
        ' in record order.
        arrayOld.Sort()
        arrayNew.Sort()
        ' Removes the new list's first entry after sorting, so the new column has one row fewer
        ' than the number of kept records.
        arrayNew.RemoveAt(0)
        Dim [iS] As New iscxlsvb6.CXls

        [iS].OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\CompareCode.xlsx", "sheetCompare")
        ' Columns A-D and F-I are cleared, then row 1 gets the OLD and NEW headers.
        [iS].Cell("A:D") = ""
        [iS].Cell("F:I") = ""
        [iS].Cell("A1:D1") = "OLD"
        [iS].Cell("F1:I1") = "NEW"

        ' The old entries fill columns 1-4 and the new entries fill columns 6-9, both starting at
        ' row 2; with 10 old entries, rows 2 to 11 are used.
        For xp As Integer = 0 To arrayOld.Count - 1

            Dim sp = Split(arrayOld(xp), "~")
            [iS].CellIndex(xp + 2, 1) = sp(0)
            [iS].CellIndex(xp + 2, 2) = sp(1)
            [iS].CellIndex(xp + 2, 3) = sp(2)
            [iS].CellIndex(xp + 2, 4) = sp(3)

        Next

        For xp As Integer = 0 To arrayNew.Count - 1
            Dim sp = Split(arrayNew(xp), "~")
            [iS].CellIndex(xp + 2, 6) = sp(0)
            [iS].CellIndex(xp + 2, 7) = sp(1)
            [iS].CellIndex(xp + 2, 8) = sp(2)
            [iS].CellIndex(xp + 2, 9) = sp(3)
        Next

        ' The footer sits two rows below the last old entry: with 10 old entries, "old price"
        ' lands on row 14 and the dimensions on row 15.
        [iS].CellIndex(arrayOld.Count + 4, 2) = "old price"
        [iS].CellIndex(arrayOld.Count + 4, 3) = sOldPrice

        [iS].CellIndex(arrayOld.Count + 5, 2) = "dimension"
        [iS].CellIndex(arrayOld.Count + 5, 3) = "H:" & O.GetValue("GD.MSR.elpheight") & " L:" & O.GetValue("GD.MSR.elpwidth") & " P:" & O.GetValue("GD.MSR.elpdepth")

        ' When SaveSheet returns False, the sheet is closed and the method stops before opening the
        ' file.
        If Not [iS].SaveSheet() Then MsgBox("Chiudi il file Excel prima del confronto", vbInformation, "MSR") : [iS].CloseSheet() : Exit Sub
        [iS].CloseSheet()

        '24)Investire l’utente della possibilità di confrontare la configurazione definitiva (a 
        'provvigioniamento raggiunto) con la configurazione preesistente (salvata in 
        'precedenza). Evidentemente sarà necessario confrontare tutte le caselle check e quindi 


        Process.Start("C:\configurator\aircalc2\DAT10041\RES\MSR\CompareCode.xlsx")

        backPanel.Focus()

    End Sub

    Private Sub btnQeStamp_Click(sender As Object, e As EventArgs) Handles btnQeStamp.Click

        ' Both values start at defaults; the processor flag and the language are filled in further
        ' down.
        Dim noProcessore As Boolean = False ' da recuperare
        Dim cUser As String = String.Empty ' da recuperare
        Dim cProject As String = O.GetValue("HDR.PRO.oid").ToString.Trim()

        ' Runs twice. Each pass cuts the text to the 7 characters that start at the first "83"
        ' (or, failing that, "85"), but only when at least 7 characters remain; for example
        ' "PRJ8312345X" becomes "8312345". When neither pair is present, the text is blanked, and
        ' on the first pass the position id is put in for the second pass to trim. The second pass
        ' leaves an already trimmed 7-character code unchanged.
        For i = 0 To 1
            If cProject.Contains("83") Then
                Dim cont As String = cProject.IndexOf("83")
                If cProject <> "" And cProject.Length >= 5 And cont > -1 Then
                    If cProject.Length - cont > 6 Then
                        cProject = cProject.Substring(cont, 7)
                    End If
                End If
            ElseIf cProject.Contains("85") Then
                Dim cont As String = cProject.IndexOf("85")
                If cProject <> "" And cProject.Length >= 5 And cont > -1 Then
                    If cProject.Length - cont > 6 Then
                        cProject = cProject.Substring(cont, 7)
                    End If
                End If
            Else
                cProject = ""
            End If

            If cProject = "" And i = 0 Then
                cProject = O.GetValue("HDR.POS.posid")
            End If
        Next

        If Not cProject.IndexOf("*") Then

            cProject = cProject.Replace("*", " ")

        End If


        If xActivateFields("bNoProcessore") Then noProcessore = True

        ' An empty project code stops the export before MSR's QE state is reset.
        If cProject = "" Then MsgBox("Codice progetto non trovato", vbInformation, "MSR") : Exit Sub

        ' The tests run in order from 401 to 411 and the first one that passes picks the language.
        ' Codes 407-411 repeat the languages of 401-405, 406 alone gives "Spagnolo", and if none
        ' passes the language stays empty.
        If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;401}") Then
            cUser = "Italiano"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;402}") Then
            cUser = "Inglese"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;403}") Then
            cUser = "Francese"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;404}") Then
            cUser = "Tedesco"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;405}") Then
            cUser = "Russo"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;406}") Then
            cUser = "Spagnolo"

        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;407}") Then
            cUser = "Italiano"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;408}") Then
            cUser = "Inglese"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;409}") Then
            cUser = "Francese"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;410}") Then
            cUser = "Tedesco"
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.id0;411}") Then
            cUser = "Russo"
        End If

        ' The QE state is reset, the required codes are computed, and only then is the QE stamped,
        ' in that order.
        MSR.myQE.ResetQE()
        MSR.RequiredCode()
        MSR.myQE.StampExcelQE(cProject, noProcessore, cUser)

        Dim [iS] As New iscxlsvb6.CXls
        ' The timestamp has minute resolution, so two exports in the same minute for the same
        ' project and version build the same file name.
        Dim now As DateTime = DateTime.Now
        Dim format As String = "yyyyMMdd_HHmm"
        Dim myDate = now.ToString(format)

        Dim xSavedOne As Boolean = True
        Dim xLastQuestion As String = String.Empty

        ' The sheet path is built from the same timestamp, project and version as the file opened
        ' at the end.
        [iS].OpenSheet("C:\Temp\Aqe_" & myDate & "_" & cProject & "_" & MSR.sVersion & ".xlsm", "QuestionsAnswer")
        Dim sRESULT = O.GetValue("GD.MSR.opts")
        If sRESULT = "" Then MsgBox("MSR NOT EXIST") : [iS].CloseSheet() : Exit Sub

        ' The records are read as a small state machine. While xSavedOne is True, a "T" record
        ' followed directly by an "O" record writes "Q" and the question text from field 7, then
        ' moves down one row. While it is False, the first "O" record whose field 4 equals 1
        ' writes its field 7 below and moves down two rows, leaving a blank row. Output starts at
        ' row 3.
        Dim rigaQA As Integer = 3
        Dim Tsplit() As String = Split(sRESULT, "§")
        ' The loop stops one record early because each step also reads the next record; the final
        ' record is handled by the end-of-list check below.
        For i As Integer = 1 To Tsplit.Length - 2
            Dim Tsplit_f() As String = Split(Tsplit(i), "|")
            Dim Tsplit_f1() As String = Split(Tsplit(i + 1), "|")

            If xSavedOne Then
                If Tsplit_f(3) = "T" And Tsplit_f1(3) = "O" Then
                    xLastQuestion = Tsplit_f(7)
                    xSavedOne = False
                    [iS].CellIndex(rigaQA, 1) = "Q"
                    [iS].CellIndex(rigaQA, 2) = xLastQuestion
                    rigaQA += 1

                    ' When a question is directly followed by the last record, that record's text
                    ' is written as the answer without checking its field 4.
                    If i + 1 = Tsplit.Length - 1 Then
                        [iS].CellIndex(rigaQA, 2) = Tsplit_f1(7)
                    End If

                End If
            Else
                If Tsplit_f(3) = "O" And CInt(Tsplit_f(4)) = 1 Then
                    xLastQuestion = Tsplit_f(7)
                    xSavedOne = True
                    [iS].CellIndex(rigaQA, 2) = xLastQuestion
                    rigaQA += 2
                End If
            End If

            If i + 1 = Tsplit.Length - 1 Then
                If Not xSavedOne Then
                    If Tsplit_f1(3) = "O" And CInt(Tsplit_f1(4)) = 1 Then
                        xLastQuestion = Tsplit_f1(7)
                        xSavedOne = True
                        [iS].CellIndex(rigaQA, 2) = xLastQuestion

                    End If
                End If
                Exit For
            End If
        Next

        [iS].SaveSheet()
        [iS].CloseSheet()

        Process.Start("C:\Temp\Aqe_" & myDate & "_" & cProject & "_" & MSR.sVersion & ".xlsm")
        backPanel.Focus()

    End Sub

    Private Sub btnQePrice_Click(sender As Object, e As EventArgs) Handles btnQePrice.Click
        ' The visibility of lblQePrice decides whether the price panel is hidden or shown. The
        ' manual price box and its euro label are shown only while the switch is checked.
        If lblQePrice.Visible Then
            lblQePrice.Visible = False
            lblManPrice.Visible = False
            iSwitchManPrice.Visible = False
            txtBoxManPrice.Visible = False
            lblEuroTxtBox.Visible = False
            labelDetailsQE.Visible = False
        Else
            lblQePrice.Visible = True
            lblManPrice.Visible = True
            iSwitchManPrice.Visible = True
            labelDetailsQE.Visible = True

            If iSwitchManPrice.Checked Then
                txtBoxManPrice.Visible = True
                lblEuroTxtBox.Visible = True
            Else
                txtBoxManPrice.Visible = False
                lblEuroTxtBox.Visible = False
            End If

            If uploadAllData Then
                ' A price of 0 is taken as not yet calculated, so DefinitivelyStringParts runs
                ' before the label is filled, as in the Carel/Sauter handlers.
                If MSR.myQE.previsionPrice = 0 Then
                    MSR.DefinitivelyStringParts()
                End If

                lblQePrice.Text = MSR.myQE.previsionPrice
            End If

        End If

        backPanel.Focus()
    End Sub


    Private Sub iSwitchManPrice_CheckChanged(sender As Object, e As EventArgs) Handles iSwitchManPrice.CheckChanged
        ' Manual mode takes effect only when the price label is visible. It turns the label red
        ' and the button text yellow, and it saves the manual price only while uploadAllData is
        ' set.
        If iSwitchManPrice.Checked And lblQePrice.Visible Then

            txtBoxManPrice.Visible = True
            lblEuroTxtBox.Visible = True
            lblQePrice.ForeColor = Color.Red
            btnQePrice.ForeColor = Color.Yellow
            If uploadAllData Then
                MSR.SavePriceQE(True)
            End If
            ' Status 1 is set only when the status symbol is not already red, so a red state is
            ' never overwritten here.
            If lblStateConfig.SymbolColor <> Color.Red Then changeStatus(1)

        Else
            txtBoxManPrice.Visible = False
            lblEuroTxtBox.Visible = False
            If lblManPrice.Visible Then
                lblQePrice.ForeColor = Color.PaleGreen
                btnQePrice.ForeColor = Color.White
            End If
            If uploadAllData Then
                MSR.SavePriceQE(False)
            End If
            If lblStateConfig.SymbolColor <> Color.Red Then changeStatus(1)
        End If

        ' While the price label is visible, this can call changeStatus(1) a second time in the
        ' same event.
        If lblQePrice.Visible = True Then If lblStateConfig.SymbolColor <> Color.Red Then changeStatus(1)
        backPanel.Focus()
    End Sub

    Private Sub txtBoxManPriceLeave(sender As Object, e As EventArgs) Handles txtBoxManPrice.Leave
        Dim c As Integer = 0
        ' Empty or non-numeric input shows a message and keeps the previous manual price.
        If txtBoxManPrice.Text = "" Or txtBoxManPrice.Text = String.Empty Or Not IsNumeric(txtBoxManPrice.Text) Then MsgBox("Write correct price") : Exit Sub
        ' CInt rounds halves to even and the result is then raised to at least 245. For example,
        ' "199.6" becomes 200 and then 245, while "300.5" becomes 300.
        c = CInt(txtBoxManPrice.Text)
        If c < 245 Then c = 245 ' Prezzo minimo
        MSR.myQE.manualPrice = c
        If uploadAllData Then
            MSR.SavePriceQE(True)
        End If
        If lblStateConfig.SymbolColor <> Color.Red Then changeStatus(1)

    End Sub

    Private Sub labelDetailsQE_MouseHover(sender As Object, e As EventArgs) Handles labelDetailsQE.MouseHover
        labelElementsQE.Visible = True
        ' The tooltip-like label shows MSR.myQE.previewComponent while the pointer hovers and is
        ' hidden again on leave.
        labelElementsQE.Text = MSR.myQE.previewComponent
    End Sub

    Private Sub labelDetailsQE_MouseLeave(sender As Object, e As EventArgs) Handles labelDetailsQE.MouseLeave
        labelElementsQE.Visible = False
        backPanel.Focus()
    End Sub

    Private Sub btnCarel_Click(sender As Object, e As EventArgs) Handles btnCarel.Click

        ' Clicking Carel while it is already "ON" changes nothing except focus.
        If btnCarel.Tag = "ON" Then
        Else

            btnSauter.Tag = "OFF"
            checkBoxSauter.Symbol = 86
            btnCarel.Tag = "ON"
            checkBoxCarel.Symbol = 90
            Me.Refresh()

            MSR.CheckAnswer(1, 1) 'Force Carel

            ' The flag is set before ManualCheckQuestions and the refresh, so MSR already knows
            ' the chosen brand when it rechecks the answers.
            MSR.lastSelectionIsCarel = True
            MSR.ManualCheckQuestions(1)
            MSR.Refresh() 'Must be in this sequence
            MSR.RecheckAnswer()
            changeStatus(1)
            MSR.DefinitivelyStringParts()

            ' Navigation restarts at the first question, and the tree selection is moved to its
            ' first node.
            indiceQ = 0
            labelQ_TextChanged(Nothing, Nothing)
            ShowQuestionAndAnswers()
            showErrors()
            showOnTree() ' Mostra albero in fondo al pannello

            lblQePrice.Text = MSR.myQE.previsionPrice
            treeV.SelectedNode = treeV.Nodes(0)
        End If
        backPanel.Focus()

    End Sub

    Private Sub btnSauter_Click(sender As Object, e As EventArgs) Handles btnSauter.Click

        ' Sauter can be chosen only when bSauterQ is active; otherwise the click is ignored
        ' entirely, including the focus reset.
        If Not xActivateFields("bSauterQ") Then Exit Sub

        If btnSauter.Tag = "ON" Then
        Else

            btnSauter.Tag = "ON"
            checkBoxSauter.Symbol = 90
            checkBoxSauter.ForeColor = Color.SteelBlue

            btnCarel.Tag = "OFF"
            checkBoxCarel.Symbol = 86
            Me.Refresh()

            MSR.CheckAnswer(1, 2)  'Force Sauter

            MSR.lastSelectionIsCarel = False
            MSR.ManualCheckQuestions(1)
            MSR.Refresh() 'Must be in this sequence
            MSR.RecheckAnswer()

            changeStatus(1)
            MSR.DefinitivelyStringParts()

            indiceQ = 0
            labelQ_TextChanged(Nothing, Nothing)
            ShowQuestionAndAnswers()
            showErrors()
            showOnTree() ' Mostra albero in fondo al pannello

            lblQePrice.Text = MSR.myQE.previsionPrice
            treeV.SelectedNode = treeV.Nodes(0)
        End If
        backPanel.Focus()

    End Sub


    Private Sub checkBoxSauter_Click(sender As Object, e As EventArgs) Handles checkBoxSauter.Click

        ' Each checkbox reacts only while it shows symbol 86, the state the opposite handler gives
        ' it, so clicking the side that is already selected does nothing.
        If checkBoxSauter.Symbol = 86 And xActivateFields("bSauterQ") = True Then btnSauter_Click(Nothing, Nothing)
        backPanel.Focus()

    End Sub

    Private Sub checkBoxCarel_Click(sender As Object, e As EventArgs) Handles checkBoxCarel.Click

        If checkBoxCarel.Symbol = 86 Then btnCarel_Click(Nothing, Nothing)
        backPanel.Focus()

    End Sub

#End Region


#Region "Key events"

    Private Sub FormReg_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Right and Left are marked handled and move forward or back, while Up and Down move the
        ' radio selection.
        If e.KeyCode = Keys.Right Then
            e.Handled = True
            btnAvanti_Click(Nothing, Nothing)
            backPanel.Focus()

        ElseIf e.KeyCode = Keys.Left Then
            e.Handled = True
            btnIndietro_Click(Nothing, Nothing)
            backPanel.Focus()

        ElseIf e.KeyCode = Keys.Up Then
            CheckNextRadioBtn("up")
            backPanel.Focus()

        ElseIf e.KeyCode = Keys.Down Then
            CheckNextRadioBtn("down")
            backPanel.Focus()

        ElseIf e.KeyCode = Keys.E Then
            If glow0.Visible Then glow0_mDClick(Nothing, Nothing)
            backPanel.Focus()

        ElseIf e.Control = True And e.KeyCode = Keys.S Then
            ' Ctrl+S saves only while the Save button is visible.
            If btnSave.Visible Then btnSalva_Click(Nothing, Nothing)
            backPanel.Focus()

        ElseIf e.Control = True And e.KeyCode = Keys.Q Then
            btnExit_Click(Nothing, Nothing)
            backPanel.Focus()

        ElseIf e.KeyCode = Keys.Enter Then
            backPanel.Focus() 'This line is like "do nothing"

        ElseIf e.Control = True And e.KeyCode = Keys.J Then
            ' Ctrl+J moves the form to the screen origin and scales it to 90%, so 1000x800 becomes
            ' 900x720; Ctrl+K scales it to 110% instead, giving 1100x880.
            Me.Location = New Point(0, 0)
            Me.Height = Me.Height * 0.9
            Me.Width = Me.Width * 0.9
            Me.Refresh()
            backPanel.Focus()

        ElseIf e.Control = True And e.KeyCode = Keys.K Then
            Me.Location = New Point(0, 0)
            Me.Height = Me.Height * 1.1
            Me.Width = Me.Width * 1.1
            Me.Refresh()
            backPanel.Focus()

        End If
    End Sub
#End Region


End Class
