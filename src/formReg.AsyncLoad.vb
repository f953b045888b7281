' Builds the MSR model in the background, then sets the form's controls from stored GD.MSR values
' held in O. UploadAllDataAsync creates MyMSR on a worker thread from xActivateFields and O, and
' then continues on the form's thread to set flags, prices, status and the tree. It starts
' UploadIdraulicsAsync and UploadAllPartsAsync without awaiting them, so its later steps run while
' those two background calls may still be working.
Imports AclMkWrp
Imports DrakeUI.Framework
Imports SaaUI
Partial Public Class formReg
    Inherits Form
    ' ******************************************************************
    Public Async Sub UploadAllDataAsync()
        ' Await resumes on the form's context, so the control updates that follow run on the UI
        ' thread.
        MSR = Await Task.Run(Function()
                                 Return New MyMSR(xActivateFields, O)
                             End Function)
        UploadMechanicCO()
        ' When not all elements are calculated, the form closes and none of the later setup runs.
        If Not MSR.AllUtaElementsCalculated Then
            MsgBox("Calculate all elements before start MSR", vbCritical, "MSR")
            Me.Close()
            Exit Sub
        End If
        MSR.CoSet()
        If xActivateFields("bSauterQ") Then
            btnSauter.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\LogoSauter.png")
            checkBoxSauter.ForeColor = Color.SteelBlue
            Refresh()
        End If
        If MSR.PreviousSelection Then
            ' Rechecks every question index from 0 to CountQuestion - 1; with a count of 0 the
            ' loop does nothing.
            For i As Integer = 0 To MSR.CountQuestion - 1
                MSR.ManualCheckQuestions(i)
            Next
            changeStatus(0)
        End If
        loadingBar.Visible = False
        MSR.UpdateChangeBool()
        If O.GetValue("GD.MSR.calc") <> 0 And Not forceNewRG Then
            If MSR.IsChangeMechanicaParts() Then
                ' The empty Then branch means status 1 and the Save button apply only when the key
                ' is none of "?", "", "RG2" or "RG4".
                If O.GetValue("GD.MSR.key") = "?" Or O.GetValue("GD.MSR.key") = "" Or O.GetValue("GD.MSR.key") = "RG2" Or O.GetValue("GD.MSR.key") = "RG4" Then
                Else
                    changeStatus(1)
                    savedSelection = False
                    btnSave.Visible = True
                End If
            End If
        End If
        MSR.Refresh()
        If MSR.ready Then
            uploadAllData = True
            radioBtn0.Checked = True
            If O.GetValue("GD.MSR.cfg") <> "" Then
                ' Takes the third character of cfg, so "AB1X" gives "1" and selects radioBtn1; any
                ' other character leaves radioBtn0 selected.
                Dim index As String = O.GetValue("GD.MSR.cfg").substring(2, 1)
                If index = 1 Then
                    radioBtn1.Checked = True
                End If
            End If
        End If
        UploadIdraulicsAsync()
        UploadAllPartsAsync()
        '------------------------------------------------------------------ sauter plus
        If xActivateFields("bSauter") Then
            btnSauter.Tag = "ON"
            checkBoxSauter.Symbol = 90
            checkBoxSauter.ForeColor = Color.SteelBlue
            btnCarel.Tag = "OFF"
            checkBoxCarel.Symbol = 86
            Refresh()
        End If
        '----------------------------------------------------------------- Manual Panel
        If O.GetValue("GD.MSR.keys") <> "" Then
            ' A leading "1" marks a manual price, and the rest of the string is the price: "1250"
            ' sets the text box to "250".
            If O.GetValue("GD.MSR.keys").substring(0, 1) = 1 Then
                iSwitchManPrice.Checked = True
                txtBoxManPrice.Text = O.GetValue("GD.MSR.keys").substring(1)
                lblQePrice.ForeColor = Color.Red
                btnQePrice.ForeColor = Color.Yellow
                ' Levels 0, 1, 2 and 11 may keep a manual price; any other level records a
                ' critical error.
                Select Case SistemaAircalc.userLevel
                    Case 0, 1, 2, 11
                    Case Else
                        MSR.criticalError = True
                        MSR.criticalErrorString = "Project Error: Electrical panel is set to manual price. Contact your sales manager."
                End Select
            End If
        Else
            Dim myPrice As String = O.GetValue("GD.MSR.price")
            ' A price ending in "1111" marks a manual price: "4801111" becomes "480". If nothing
            ' is left after the cut, manualPrice keeps its current value.
            If myPrice.Right(4) = "1111" Then
                xActivateFields("bManPriceQE") = True
                myPrice = myPrice.RemoveRight(4)
                If myPrice <> "" Then MSR.myQE.manualPrice = myPrice
                iSwitchManPrice.Checked = True
                txtBoxManPrice.Text = MSR.myQE.manualPrice
                lblQePrice.ForeColor = Color.Red
                btnQePrice.ForeColor = Color.Yellow
                Select Case SistemaAircalc.userLevel
                    Case 0, 1, 2, 11
                    Case Else
                        MSR.criticalError = True
                        MSR.criticalErrorString = "Project Error: Electrical panel is set to manual price. Contact your sales manager."
                End Select
            End If
        End If
        '--------------------------------------------------------------------------------
        If O.GetValue("GD.MSR.FAB.namea") = "1" Then
            iSwitchEsclEleInCampo.Checked = True
            MSR.escludiElementiInCampo = True
        End If
        ' This overrides the earlier changeStatus calls: status 0 only when valid is "1" and calc
        ' is "2", otherwise 1.
        If O.GetValue("GD.MSR.valid") = "1" And O.GetValue("GD.MSR.calc") = "2" Then
            changeStatus(0)
        Else
            changeStatus(1)
        End If
        showErrors()
        showOnTree()
        treeV.SelectedNode = treeV.Nodes(0)
        indiceQ = 0
        backPanel.Focus()
        If forceNewRG Then
            ' Recovery is clicked only for these two keys, and the button is hidden again in every
            ' forceNewRG case.
            If O.GetValue("GD.MSR.key") = "RG2" Or O.GetValue("GD.MSR.key") = "RG4" Then
                btnRecover.Visible = True
                btnRecover.PerformClick()
            End If
            btnRecover.Visible = False
        End If
        btnForward.PerformClick()
        btnPrevious.PerformClick()
    End Sub
    Public Async Sub UploadAllPartsAsync()
        ' The result replaces the uploadAllData value that was set earlier when MSR.ready was
        ' true.
        uploadAllData = Await Task.Run(Function()
                                           Return MSR.UploadAllPartsMSR()
                                       End Function)
    End Sub
    Public Async Sub UploadIdraulicsAsync()
        Await Task.Run(Sub()
                           MSR.UploadIdraulics()
                       End Sub)
    End Sub
    ' ******************************************************************

End Class
