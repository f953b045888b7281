' Switches the form's language and keeps its layout in step with it. A language choice in the
' combo box sets SistemaAircalc.idLanguage and swaps the flag icon. It then retranslates the
' button captions, resizes the right-aligned toolbar buttons and reloads the question, tree, error
' and status texts. Every text routine here reads idLanguage, so it must be set before they run.
' The file also moves the selection through eight answer radio buttons by TabIndex, shows a saved,
' unsaved or error status, chooses brand images from activation flags, exports an XML file for an
' external program and toggles an MSR flag.
Imports SaaUI
Imports DrakeUI
Imports System.IO
Partial Public Class formReg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves the answer selection one step "up" or, for any other argument, down among the visible
    ''' radio buttons in backPanel. The buttons radioBtn0 to radioBtn7 are identified by TabIndex 40
    ''' to 47. If nothing is checked yet, the first visible button is clicked. PerformClick goes
    ''' through each button's normal click handling.
    ''' </summary>
    Public Sub CheckNextRadioBtn(_upOrDown As String)

        ' -1 means no radio button is checked. It also starts the "up" search below every real
        ' TabIndex.
        Dim lastChecked As Integer = -1
        Dim firstCand As Integer = -1

        ' Exit For keeps the first checked button found in control order, so only one checked
        ' answer is expected.
        For Each x As Control In backPanel.Controls       'Seleziona ultima risposta data alla domanda corrente
            If x.GetType().ToString = "MagicUI.MagicControl.MagicRadioButton" Then
                Dim MIB As MagicUI.MagicControl.MagicRadioButton = DirectCast(x, MagicUI.MagicControl.MagicRadioButton)
                If MIB.Checked Then
                    lastChecked = MIB.TabIndex
                    Exit For
                End If
            End If
        Next

        ' With no answer yet, the direction is ignored and the lowest visible button is clicked.
        ' If none is visible, nothing happens.
        If lastChecked = -1 Then  'se non hai fatto nessun clic prima..
            If radioBtn0.Visible = True Then
                radioBtn0.PerformClick()
                Exit Sub
            End If
            If radioBtn1.Visible = True Then
                radioBtn1.PerformClick()
                Exit Sub
            End If
            If RadioBtn2.Visible = True Then
                RadioBtn2.PerformClick()
                Exit Sub
            End If
            If radioBtn3.Visible = True Then
                radioBtn3.PerformClick()
                Exit Sub
            End If
            If radioBtn4.Visible = True Then
                radioBtn4.PerformClick()
                Exit Sub
            End If
            If radioBtn5.Visible = True Then
                radioBtn5.PerformClick()
                Exit Sub
            End If
            If radioBtn6.Visible = True Then
                radioBtn6.PerformClick()
                Exit Sub
            End If
            If radioBtn7.Visible = True Then
                radioBtn7.PerformClick()
                Exit Sub
            End If

        Else   'se hai fatto clic. In upOrDown hai la direzione 

            If _upOrDown = "up" Then       'verso l alto

                ' 40 is the topmost answer, so there is nothing above it to move to.
                If lastChecked = 40 Then   'primo in alto, non devi fare nulla
                    Exit Sub
                Else
                    ' Keeps the largest visible TabIndex below the checked one. For example, with
                    ' 43 checked and only 40 and 42 visible above it, firstCand ends at 42 and
                    ' RadioBtn2 is clicked.
                    For Each x As Control In backPanel.Controls       'verifica tutte le risposte posizionate più in alto
                        If x.GetType().ToString = "MagicUI.MagicControl.MagicRadioButton" Then
                            Dim MIB As MagicUI.MagicControl.MagicRadioButton = DirectCast(x, MagicUI.MagicControl.MagicRadioButton)
                            If MIB.Visible = True And MIB.TabIndex < lastChecked And MIB.TabIndex > firstCand Then      'le risposte possibili (visibili e non già state risposte) più vicine all ultima risposta
                                firstCand = MIB.TabIndex
                            End If
                        End If
                    Next
                End If
            Else                     ' verso il basso

                ' 48 is one past the highest answer TabIndex and acts as the upper bound, so the loop keeps
                ' the nearest visible button below the last answer.
                firstCand = 48
                ' Keeps the smallest visible TabIndex above the checked one. For example, with 44
                ' checked, 45 hidden and 46 visible, firstCand becomes 46. If 47 is checked,
                ' firstCand stays 48.
                For Each x As Control In backPanel.Controls       'verifica tutte le risposte posizionate più in basso
                    If x.GetType().ToString = "MagicUI.MagicControl.MagicRadioButton" Then
                        Dim MIB As MagicUI.MagicControl.MagicRadioButton = DirectCast(x, MagicUI.MagicControl.MagicRadioButton)
                        If MIB.Visible = True And MIB.TabIndex > lastChecked And MIB.TabIndex < firstCand Then      'le risposte possibili (visibili e non già state risposte) più vicine all ultima risposta
                            firstCand = MIB.TabIndex
                        End If
                    End If
                Next

            End If


            ' Maps the chosen TabIndex back to its button. -1 or 48 match no Case, so the
            ' selection stays put at either end.
            Select Case firstCand

                Case 40
                    radioBtn0.PerformClick()                 'clicca la risposta migliore
                Case 41
                    radioBtn1.PerformClick()
                Case 42
                    RadioBtn2.PerformClick()
                Case 43
                    radioBtn3.PerformClick()
                Case 44
                    radioBtn4.PerformClick()
                Case 45
                    radioBtn5.PerformClick()
                Case 46
                    radioBtn6.PerformClick()
                Case 47
                    radioBtn7.PerformClick()
            End Select
        End If


    End Sub

    ''' <summary>
    ''' Returns early when the chosen language is already active, so no work is repeated. An item
    ''' outside the three cases leaves the language unchanged but still runs the full refresh below.
    ''' </summary>
    Private Sub languageComboBox_OnSelectedIndexChanged(sender As Object, e As EventArgs) Handles languageComboBox.OnSelectedIndexChanged
        Select Case languageComboBox.SelectedItem.ToString
            Case Is = "Italian"
                If SistemaAircalc.idLanguage = LanguageSelection.Italiano Then Exit Sub
                SetLanguageIcon("C:\configurator\aircalc2\DAT10041\RES\MSR\iconItalian.png")
                SistemaAircalc.idLanguage = LanguageSelection.Italiano
            Case Is = "English"
                If SistemaAircalc.idLanguage = LanguageSelection.English Then Exit Sub
                SetLanguageIcon("C:\configurator\aircalc2\DAT10041\RES\MSR\iconEnglish.png")
                SistemaAircalc.idLanguage = LanguageSelection.English
            Case Is = "French"
                If SistemaAircalc.idLanguage = LanguageSelection.French Then Exit Sub
                SetLanguageIcon("C:\configurator\aircalc2\DAT10041\RES\MSR\iconFrance.png")
                SistemaAircalc.idLanguage = LanguageSelection.French
        End Select
        ' Captions are set first because ChangeSizeAndPositionButton sizes the buttons for the new
        ' texts. The reload then marks the configuration as not saved.
        ChangeButtonsLang()

        Me.Refresh()
        ShowQuestionAndAnswers()
        ChangeLanguageOnTree()
        showOnTree()
        showErrors()
        changeStatus(1)
        backPanel.Focus()
    End Sub

    ''' <summary>
    ''' The new image is assigned before the old one is disposed, so the control never shows a
    ''' disposed image. Disposing also releases the file that Image.FromFile keeps open.
    ''' </summary>
    Private Sub SetLanguageIcon(_path As String)
        Dim oldImage As Image = languageIcon.Image
        languageIcon.Image = Image.FromFile(_path)
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub


    ''' <summary>
    ''' Each top-level node's Tag is the key for its question text. Only the first child node is
    ''' retranslated, using the parent and child Tags as question and answer keys.
    ''' </summary>
    Private Sub ChangeLanguageOnTree()
        ' Scorri tutti i nodi di primo livello
        For i = 0 To treeV.Nodes.Count - 1
            treeV.Nodes(i).Text() = MSR.GetQuestionText(treeV.Nodes(i).Tag)
            If treeV.Nodes(i).Nodes.Count > 0 Then
                treeV.Nodes(i).Nodes(0).Text() = MSR.GetAnswerText(treeV.Nodes(i).Tag, treeV.Nodes(i).Nodes(0).Tag)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Status 0 means saved, 1 not saved and 2 with errors. Any other value changes nothing. Each
    ''' text array is indexed by the numeric value of idLanguage, so it needs an entry for every
    ''' value that can reach it. The Tag string records the state on the label.
    ''' </summary>
    Private Sub changeStatus(_status As Integer)
        Dim VetSal() As String = {"Config Salvata", "Config Saved", "Config Saved", "Sauvegarder configuration", "Config Saved", "Config Saved"}
        Dim VetNotSal() As String = {"Config non salvata", "Config Not Saved", "Config Not Saved", "Configuration pas sauvegardée", "Config Not Saved", "Config Not Saved"}
        Dim VetWitErr() As String = {"Config Con Errori", "Config With Errors", "Config With Errors", "Configuration avec erreurs", "Config With Errors", "Config With Errors"}

        Select Case _status
            Case 0 'config saved
                lblStateConfig.Text = VetSal(SistemaAircalc.idLanguage)
                lblStateConfig.ForeColor = Color.Lime
                lblStateConfig.Visible = True
                lblStateConfig.Symbol = 61510
                lblStateConfig.SymbolColor = Color.Lime
                lblStateConfig.Tag = "Saved"
                btnSave.Visible = False
                ' Saving also clears MSR.changeAnswerDefault and hides the save button and its
                ' shortcut hint ctrlS.
                MSR.changeAnswerDefault = False
                ctrlS.Visible = False
            Case 1 'config not saved
                lblStateConfig.Text = VetNotSal(SistemaAircalc.idLanguage)
                lblStateConfig.ForeColor = Color.Orange
                lblStateConfig.Visible = True
                lblStateConfig.Symbol = 61553
                lblStateConfig.SymbolColor = Color.Yellow
                lblStateConfig.Tag = "NotSaved"
                btnSave.Visible = True
                ' Only the not-saved state resets savedSelection. The error state leaves it as it
                ' was.
                savedSelection = False
                btnSave.Visible = True
                ctrlS.Visible = True
            Case 2 'config with error
                lblStateConfig.Text = VetWitErr(SistemaAircalc.idLanguage)
                lblStateConfig.ForeColor = Color.Red
                lblStateConfig.Visible = True
                lblStateConfig.Symbol = 61546
                lblStateConfig.SymbolColor = Color.Red
                lblStateConfig.Tag = "withError"
                btnSave.Visible = True
                ctrlS.Visible = True
        End Select
    End Sub
    ''' <summary>
    ''' Italian and French have their own caption vectors, and every other language falls back to
    ''' English. Each vector must hold at least 16 entries in the fixed order used below.
    ''' </summary>
    Public Sub ChangeButtonsLang()
        Select Case SistemaAircalc.idLanguage
            Case LanguageSelection.Italiano
                translateVector = languageButtonTextIta
            Case LanguageSelection.French
                translateVector = languageButtonTextFRA
            Case Else
                translateVector = languageButtonTextENG
        End Select
        labelBrand.Text = translateVector(0)  'brand label
        btnForward.Text = translateVector(1) 'btnAvanti
        btnPrevious.Text = translateVector(2)  'btnIndietro
        btnQePrice.Text = translateVector(3) 'btnCalcola
        labelDetailsQE.Text = translateVector(4) 'Details QE
        lblManPrice.Text = translateVector(5)
        labelGestErrori.Text = translateVector(6) 'gestione errori label
        btnSave.Text = translateVector(7) 'btnSalva
        btnExit.Text = translateVector(8)  'btnEsci
        btnCompare.Text = translateVector(9)  'btnIdraulico
        btnQeStamp.Text = translateVector(10) 'btnComponenti
        btnRecover.Text = translateVector(11) 'btnRecupera from DB
        btnPreviousConfig.Text = translateVector(12) 'btnPrevConfig
        btnReset.Text = translateVector(13) 'btnReset
        btnDownloadConfig.Text = translateVector(14) 'btn Download Config
        btnUploadConfig.Text = translateVector(15) 'btn Upload Config

        ChangeSizeAndPositionButton()
    End Sub
    ''' <summary>
    ''' Keeps the toolbar buttons right-aligned while their widths change per language. Each button
    ''' keeps its right margin and grows or shrinks to the left.
    ''' </summary>
    Public Sub ChangeSizeAndPositionButton()


        ' The right margin is measured before any resize. For example, with Width 1200 and
        ' btnReset at X 1000 and 131 wide, DW is 69.
        Dim DW As Integer = Me.Width - (btnReset.Location.X + btnReset.Width)    'distanza tra Width del form e il pulsante reset
        Dim DW2 As Integer = 0

        Select Case SistemaAircalc.idLanguage
            Case LanguageSelection.Italiano
                btnReset.Size = New Size(131, 30)
                btnPreviousConfig.Size = New Size(158, 30)
                btnRecover.Size = New Size(215, 30)
                btnDownloadConfig.Size = New Size(131, 30)
                btnUploadConfig.Size = New Size(134, 30)
                btnQeStamp.Size = New Size(122, 30)
                btnCompare.Size = New Size(154, 30)
                btnExit.Size = New Size(70, 30)
                btnSave.Size = New Size(80, 30)
            Case LanguageSelection.English
                btnReset.Size = New Size(115, 30)
                btnPreviousConfig.Size = New Size(170, 30)
                btnRecover.Size = New Size(201, 30)
                btnDownloadConfig.Size = New Size(145, 30)
                btnUploadConfig.Size = New Size(127, 30)
                btnQeStamp.Size = New Size(100, 30)
                btnCompare.Size = New Size(154, 30)
                btnExit.Size = New Size(70, 30)
                btnSave.Size = New Size(80, 30)

            Case LanguageSelection.French
                btnReset.Size = New Size(164, 30)
                btnPreviousConfig.Size = New Size(233, 30)
                btnRecover.Size = New Size(267, 30)
                btnDownloadConfig.Size = New Size(148, 30)
                btnUploadConfig.Size = New Size(131, 30)
                btnQeStamp.Size = New Size(105, 30)
                btnCompare.Size = New Size(160, 30)
                btnExit.Size = New Size(90, 30)
                btnSave.Size = New Size(160, 30)
        End Select

        ' Continuing the example, English width 115 gives X = 1200 - 69 - 115 = 1016, so the right
        ' edge stays at 1131. The same margin applies to every button in this block.
        btnReset.Location = New Point(Me.Width - DW - btnReset.Width, btnReset.Location.Y)
        btnPreviousConfig.Location = New Point(Me.Width - DW - btnPreviousConfig.Width, btnPreviousConfig.Location.Y)
        btnRecover.Location = New Point(Me.Width - DW - btnRecover.Width, btnRecover.Location.Y)
        btnDownloadConfig.Location = New Point(Me.Width - DW - btnDownloadConfig.Width, btnDownloadConfig.Location.Y)
        btnUploadConfig.Location = New Point(Me.Width - DW - btnUploadConfig.Width, btnUploadConfig.Location.Y)
        btnQeStamp.Location = New Point(Me.Width - DW - btnQeStamp.Width, btnQeStamp.Location.Y)
        btnCompare.Location = New Point(Me.Width - DW - btnCompare.Width, btnCompare.Location.Y)
        btnExit.Location = New Point(Me.Width - DW - btnExit.Width, btnExit.Location.Y)


        ' The shortcut hint ctrlQ sits partway across the exit button, offset by its width divided
        ' by 1.3.
        ctrlQ.Location = New Point(Me.Width - DW - btnExit.Width / 1.3, ctrlQ.Location.Y)

        ' DW2 is the distance from the form's right edge to the exit button's left edge, so the
        ' save button can be placed just left of it.
        DW2 = Me.Width - btnExit.Location.X

        ' For example, exit width 70 gives exit X = 1200 - 69 - 70 = 1061 and DW2 = 139. A save
        ' width of 80 then gives X 981, ending at the exit button's left edge.
        btnSave.Location = New Point(Me.Width - DW2 - btnSave.Width, btnSave.Location.Y)
        ctrlS.Location = New Point(Me.Width - DW2 - btnSave.Width / 1.3, ctrlS.Location.Y)

        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Sets the two brand buttons' ON/OFF Tags, images and checkbox symbols from the
    ''' xActivateFields flags. If "bSauterQ" is set but "bSauter" is not, nothing changes.
    ''' </summary>
    Public Sub BrandImageChange()
        If xActivateFields("bSauterQ") Then
            If xActivateFields("bSauter") Then
                btnSauter.Tag = "ON"
                btnSauter.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\LogoSauter.png")
                checkBoxSauter.Symbol = 90
                checkBoxSauter.ForeColor = Color.SteelBlue
                btnCarel.Tag = "OFF"
                btnCarel.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\carelStandBy2.png")
                checkBoxCarel.Symbol = 86
            End If
        Else
            ' If "bCarel" is set, the second brand is marked ON and the first OFF. Only the Tags
            ' and symbols change, not the second button's image.
            If xActivateFields("bCarel") Then
                btnSauter.Tag = "OFF"
                checkBoxSauter.Symbol = 86
                btnCarel.Tag = "ON"
                checkBoxCarel.Symbol = 90
            End If

            If xActivateFields("bSauterQ") Then
                btnSauter.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\LogoSauter.png")
                checkBoxSauter.ForeColor = Color.SteelBlue
            Else
                ' Shows the disabled logo and grays the first checkbox's text.
                btnSauter.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\LogoDisabledSauter.png")
                checkBoxSauter.ForeColor = Color.DarkGray '$A9A9A9
            End If

        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Makes sure the output folder exists and deletes any previous XML first. That way, if GetPID
    ''' returns Nothing, no earlier file is left there and the external program is not started.
    ''' </summary>
    Private Sub btnPID_Click(sender As Object, e As EventArgs) Handles btnPID.Click
        If Not Directory.Exists("C:\PDF") Then Directory.CreateDirectory("C:\PDF")

        If File.Exists("C:\PDF\UTA.xml") Then File.Delete("C:\PDF\UTA.xml")

        ' Runs before GetPID on the same MSR object.
        MSR.DefinitivelyStringParts()
        Dim x As XDocument = MSR.GetPID
        If x Is Nothing Then Exit Sub
        x.Save("C:\PDF\UTA.xml")

        ' The program is started with no arguments, so the XML reaches it only through its fixed
        ' file path.
        Process.Start("C:\configurator\aircalc2\DAT10041\RES\MSR\Utility\PID\drawPI.exe")

    End Sub


    Private Sub iSwitchEsclEleInCampo_CheckChanged(sender As Object, e As EventArgs) Handles iSwitchEsclEleInCampo.CheckChanged

        ' If MSR is Nothing, neither the flag nor the status is changed.
        If MSR Is Nothing Then Exit Sub

        If iSwitchEsclEleInCampo.Checked Then

            ' The flag mirrors the switch, and any toggle marks the configuration as not saved.
            MSR.escludiElementiInCampo = True
        Else
            MSR.escludiElementiInCampo = False
        End If


        changeStatus(1)
    End Sub

End Class
