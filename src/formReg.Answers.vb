' Drives the question-and-answer part of formReg: it validates and loads the stored selection,
' moves between questions with the forward, back and tree controls, shows each question's answers
' on eight fixed radio buttons, records the picks in MSR and saves them. The current question
' index indiceQ and the previous one, lastIndexQ, are shared by every handler. ControlDataItsOk
' resets indiceQ to 0 and loads the data before any navigation. Each move sets indiceQ and then
' calls ShowQuestionAndAnswers, whose change to labelQ.Text fires labelQ_TextChanged, which sets
' button visibility and tree colours. The savedSelection flag goes False on each answer click and
' True again on save.
Imports Microsoft.VisualBasic.ApplicationServices
Imports MagicUI
Imports DrakeUI
Imports DrakeUI.Framework

Partial Public Class formReg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These three public entry points only forward to MSR and add no logic of their own.
    ''' </summary>
    Public Sub UploadMechanicCO()
        MSR.UploadMechanicComponentUTA()
    End Sub
    Public Sub UploadAllPartsSync()
        MSR.UploadAllPartsMSR()
    End Sub
    Public Sub UploadIdraulicsSync()
        MSR.UploadIdraulics()
    End Sub
    ''' <summary>
    ''' Returns True only when the stored selection is calculated and valid, the data loads, and the
    ''' question set is unchanged. On the way it fixes idLanguage and resets the per-session state
    ''' that the navigation handlers depend on.
    ''' </summary>
    Function ControlDataItsOk() As Boolean
        Dim bIsOk As Boolean
        bIsOk = True

        Dim msrId As String
        msrId = CStr(O.GetValue("GD.MSR.id"))
        ' The language comes from GD.MSR.id minus one only when the id is non-empty, not "0", and
        ' the key contains "RG ". For example, id "2" gives idLanguage 1. A non-empty id of "0"
        ' with an "RG " key leaves idLanguage unchanged. Any other case falls back to
        ' SetLanguageAir.
        If msrId <> "" And O.GetValue("GD.MSR.key").Contains("RG ") Then
            If O.GetValue("GD.MSR.id").ToString().Trim() <> "0" And O.GetValue("GD.MSR.key").Contains("RG ") Then
                idLanguage = O.GetValue("GD.MSR.id") - 1
            End If
        Else
            SetLanguageAir()
        End If

        SetUserLevel()
        ' Whatever source set it, idLanguage is clamped so that only Italiano, English or French
        ' survive, and any other value becomes Italiano.
        If (idLanguage = LanguageSelection.Italiano Or idLanguage = LanguageSelection.English Or idLanguage = LanguageSelection.French) = False Then
            idLanguage = LanguageSelection.Italiano
        End If

        ' The navigation state is reset here, before any early return, so even a failed check
        ' leaves indiceQ at 0 and uploadAllData False.
        savedSelection = True

        xActivateFields = New Dictionary(Of String, Boolean)

        'indice delle question
        uploadAllData = False
        indiceQ = 0

        ' The stored values are compared as strings, so calc must be exactly "2" and valid exactly
        ' "1".
        If O.GetValue("GD.MSR.calc") <> "2" Or O.GetValue("GD.MSR.valid") <> "1" Then
            bIsOk = False
            Return bIsOk
        End If
        If Not UploadAllDataSync() Then
            bIsOk = False
            Return bIsOk
        End If

        If MSR.IsChangedQuestions Then
            Return False
        End If

        Dim stringParts = CStr(O.GetValue("GD.MSR.parts"))
        Dim definitiveParts = MSR.DefinitivelyStringParts()

        ' When the stored parts string differs from the freshly computed one, only the portions
        ' returned by SplitBeforeLast on "§" decide whether to re-save. A mismatch in those
        ' portions triggers SaveSelection, but the result still stays True.
        If stringParts <> definitiveParts Then

            Dim firstPart = StringEx.SplitBeforeLast(stringParts, "§")
            Dim secondPart = StringEx.SplitBeforeLast(definitiveParts, "§")

            If firstPart <> secondPart Then
                MSR.SaveSelection()
            End If
        ElseIf MSR.criticalError And O.GetValue("GD.MSR.FAB.namea") <> "bypassIndustriaFast" Then
            Return False
        End If
        Return bIsOk
    End Function

    ''' <summary>
    ''' Maps HDR.PRO.lngid to a language: 2 gives Italiano, 3 gives English and 4 gives French. Any
    ''' other value, including a missing one, gives English.
    ''' </summary>
    Public Sub SetLanguageAir()

        Select Case O.GetValue("HDR.PRO.lngid")
            Case 2
                idLanguage = LanguageSelection.Italiano
            Case 3
                idLanguage = LanguageSelection.English
            Case 4
                idLanguage = LanguageSelection.French
            Case Else
                idLanguage = LanguageSelection.English
        End Select
    End Sub

    Private Sub btnAvanti_Click(sender As Object, e As EventArgs) Handles btnForward.Click
        ' The index being left is kept so labelQ_TextChanged can recolour that question's tree
        ' node after the move.
        lastIndexQ = Me.indiceQ
        ' For example, with CountQuestions() = 10 a forward step is only taken while indiceQ is 7
        ' or less.
        If indiceQ < MSR.AllQuestions.CountQuestions() - 2 Then 'ultimo è p.ridimensionabile , -1, traduzione controlli -1
            Dim indiceCopy As Integer = indiceQ
            ' Index 0 always jumps straight to 2, so forward navigation never lands on question 1.
            If indiceQ = 0 Then
                indiceQ += 2
            Else
                indiceQ += 1
            End If
            If MSR.IsActiveQuestion(indiceQ) Then
                ShowQuestionAndAnswers()
            Else
                ' Inactive questions are skipped one by one. With 10 questions, starting at 5 with
                ' 6 and 7 inactive, the scan stops at 8. If it reaches index 9, the move is
                ' abandoned and indiceQ returns to the starting value, even when 9 is itself
                ' active.
                Dim yesIs As Boolean
                yesIs = True
                While yesIs
                    indiceQ += 1
                    If MSR.IsActiveQuestion(indiceQ) Then
                        yesIs = False
                    End If
                    If indiceQ = MSR.AllQuestions.CountQuestions() - 1 Then 'in caso superi n questions
                        indiceQ = indiceCopy
                        Exit Sub
                    End If
                End While
                ShowQuestionAndAnswers()
            End If
        End If
        backPanel.Focus()
    End Sub
    Private Sub btnIndietro_Click(sender As Object, e As EventArgs) Handles btnPrevious.Click
        lastIndexQ = Me.indiceQ
        ' Mirrors the forward step: index 2 drops straight to 0, otherwise the index goes back by
        ' one. Inactive questions are then skipped downward until an active one is found.
        If Me.indiceQ > 0 Then
            If indiceQ = 2 Then
                indiceQ -= 2
            Else
                indiceQ -= 1
            End If
            If MSR.IsActiveQuestion(indiceQ) Then
                ShowQuestionAndAnswers()
            Else
                Dim yesIs As Boolean
                yesIs = True
                While yesIs
                    indiceQ -= 1
                    If MSR.IsActiveQuestion(indiceQ) Then
                        yesIs = False
                    End If
                End While
                ShowQuestionAndAnswers()
            End If
        End If
        backPanel.Focus()
    End Sub

    Private Sub treeV_NodeClick(sender As Object, e As EventArgs) Handles treeV.Click
        lastIndexQ = Me.indiceQ
        Dim node As TreeNode = Nothing
        ' The click position is hit-tested because Click carries no node. Clicking a child node
        ' exits at once without moving the focus.
        Dim treeHit As TreeViewHitTestInfo = treeV.HitTest(treeV.PointToClient(Cursor.Position))
        If treeHit.Node IsNot Nothing Then
            node = treeHit.Node
            If node.Level <> 0 Then
                Exit Sub
            End If
        End If
        ' A top-level node is matched to a question by the first six characters of its text. The
        ' first question whose text starts the same way becomes current.
        If node IsNot Nothing AndAlso node.Level = 0 Then
            For x = 0 To MSR.AllQuestions.CountQuestions() - 1
                If MSR.AllQuestions.GetQuestionText(x).Substring(0, 6) = node.Text.Substring(0, 6) Then
                    indiceQ = x
                    ShowQuestionAndAnswers()
                    Exit Sub
                End If
            Next
        End If
        backPanel.Focus()
    End Sub
    Private Sub treeV_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeV.AfterSelect
        ' Any selection is cleared as soon as it happens, so the tree acts only as a clickable
        ' list. The highlight comes from node colours set elsewhere.
        treeV.SelectedNode = Nothing
        backPanel.Focus()
    End Sub
    ''' <summary>
    ''' The label is set first, so labelQ_TextChanged runs with the new indiceQ before the radio
    ''' texts are filled. All buttons are unchecked first; their CheckedChanged handlers ignore an
    ''' uncheck.
    ''' </summary>
    Public Sub ShowQuestionAndAnswers()
        labelQ.Text = MSR.GetQuestionText(indiceQ)
        radioBtn0.Checked = False
        radioBtn1.Checked = False
        RadioBtn2.Checked = False
        radioBtn3.Checked = False
        radioBtn4.Checked = False
        radioBtn5.Checked = False
        radioBtn6.Checked = False
        radioBtn7.Checked = False
        Dim answersList As ArrayList = New ArrayList
        answersList = MSR.GetAnswersQ(indiceQ)
        ' Only the first eight answers have a button; later entries are skipped. Buttons past the
        ' answer count keep their old text, and labelQ_TextChanged hides them.
        For x As Integer = 0 To answersList.Count - 1
            Select Case x
                Case 0
                    radioBtn0.Text = answersList(0)
                Case 1
                    radioBtn1.Text = answersList(1)
                Case 2
                    RadioBtn2.Text = answersList(2)
                Case 3
                    radioBtn3.Text = answersList(3)
                Case 4
                    radioBtn4.Text = answersList(4)
                Case 5
                    radioBtn5.Text = answersList(5)
                Case 6
                    radioBtn6.Text = answersList(6)
                Case 7
                    radioBtn7.Text = answersList(7)
            End Select
        Next
        ' Checking the stored answer here fires that button's CheckedChanged handler. That handler
        ' passes the same answer to MSR.CheckAnswer again.
        If MSR.IsActiveQuestion(indiceQ) Then
            Select Case MSR.WhichAnswerChecked(indiceQ)
                Case 0
                    radioBtn0.Checked = True
                Case 1
                    radioBtn1.Checked = True
                Case 2
                    RadioBtn2.Checked = True
                Case 3
                    radioBtn3.Checked = True
                Case 4
                    radioBtn4.Checked = True
                Case 5
                    radioBtn5.Checked = True
                Case 6
                    radioBtn6.Checked = True
                Case 7
                    radioBtn7.Checked = True
            End Select
        End If
        backPanel.Focus()
    End Sub
    Private Sub labelQ_TextChanged(sender As Object, e As EventArgs) Handles labelQ.TextChanged
        ' The answer count stays 0 until uploadAllData is set. In that case the Select below
        ' matches Case 0 and every radio button keeps its current visibility.
        Dim numberOfAnswers As Integer = 0
        If uploadAllData Then
            numberOfAnswers = MSR.CountAnswer(indiceQ) 'contare le risposte della domanda corrente
        End If
        If indiceQ = 0 Then
            btnPrevious.Visible = False
            arrowL.Visible = False
        Else
            btnPrevious.Visible = True
            arrowL.Visible = True
        End If
        If uploadAllData Then
            ' Forward is shown if any question after indiceQ is active. With CountQuestion() = 10
            ' and indiceQ = 5, indices 6 to 9 are tested, and the buttons are hidden only when the
            ' loop reaches i = 8 with none active. If indiceQ is above 8, the loop does not run
            ' and visibility is left as it was.
            For i = indiceQ To MSR.CountQuestion() - 2
                If MSR.IsActiveQuestion(i + 1) Then
                    btnForward.Visible = True
                    arrowR.Visible = True
                    Exit For
                ElseIf (i) = MSR.CountQuestion() - 2 Then
                    btnForward.Visible = False
                    arrowR.Visible = False
                End If
            Next
        End If
        ' For n answers, buttons 0 to n-1 are shown or hidden according to AnswerIsVisible, and
        ' the buttons from n up to 7 are hidden. A count above 8 matches no case and changes
        ' nothing.
        Select Case numberOfAnswers
            Case 0
            Case 1
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                radioBtn1.Visible = False
                RadioBtn2.Visible = False
                radioBtn3.Visible = False
                radioBtn4.Visible = False
                radioBtn5.Visible = False
                radioBtn6.Visible = False
                radioBtn7.Visible = False
            Case 2
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 1) Then
                    radioBtn1.Visible = True
                Else
                    radioBtn1.Visible = False
                End If
                RadioBtn2.Visible = False
                radioBtn3.Visible = False
                radioBtn4.Visible = False
                radioBtn5.Visible = False
                radioBtn6.Visible = False
                radioBtn7.Visible = False
            Case 3
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 1) Then
                    radioBtn1.Visible = True
                Else
                    radioBtn1.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 2) Then
                    RadioBtn2.Visible = True
                Else
                    RadioBtn2.Visible = False
                End If
                radioBtn3.Visible = False
                radioBtn4.Visible = False
                radioBtn5.Visible = False
                radioBtn6.Visible = False
                radioBtn7.Visible = False
            Case 4
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 1) Then
                    radioBtn1.Visible = True
                Else
                    radioBtn1.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 2) Then
                    RadioBtn2.Visible = True
                Else
                    RadioBtn2.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 3) Then
                    radioBtn3.Visible = True
                Else
                    radioBtn3.Visible = False
                End If
                radioBtn4.Visible = False
                radioBtn5.Visible = False
                radioBtn6.Visible = False
                radioBtn7.Visible = False
            Case 5
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 1) Then
                    radioBtn1.Visible = True
                Else
                    radioBtn1.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 2) Then
                    RadioBtn2.Visible = True
                Else
                    RadioBtn2.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 3) Then
                    radioBtn3.Visible = True
                Else
                    radioBtn3.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 4) Then
                    radioBtn4.Visible = True
                Else
                    radioBtn4.Visible = False
                End If
                radioBtn5.Visible = False
                radioBtn6.Visible = False
                radioBtn7.Visible = False
            Case 6
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 1) Then
                    radioBtn1.Visible = True
                Else
                    radioBtn1.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 2) Then
                    RadioBtn2.Visible = True
                Else
                    RadioBtn2.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 3) Then
                    radioBtn3.Visible = True
                Else
                    radioBtn3.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 4) Then
                    radioBtn4.Visible = True
                Else
                    radioBtn4.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 5) Then
                    radioBtn5.Visible = True
                Else
                    radioBtn5.Visible = False
                End If
                radioBtn6.Visible = False
                radioBtn7.Visible = False
            Case 7
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 1) Then
                    radioBtn1.Visible = True
                Else
                    radioBtn1.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 2) Then
                    RadioBtn2.Visible = True
                Else
                    RadioBtn2.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 3) Then
                    radioBtn3.Visible = True
                Else
                    radioBtn3.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 4) Then
                    radioBtn4.Visible = True
                Else
                    radioBtn4.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 5) Then
                    radioBtn5.Visible = True
                Else
                    radioBtn5.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 6) Then
                    radioBtn6.Visible = True
                Else
                    radioBtn6.Visible = False
                End If
                radioBtn7.Visible = False
            Case 8
                If MSR.AnswerIsVisible(indiceQ, 0) Then
                    radioBtn0.Visible = True
                Else
                    radioBtn0.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 1) Then
                    radioBtn1.Visible = True
                Else
                    radioBtn1.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 2) Then
                    RadioBtn2.Visible = True
                Else
                    RadioBtn2.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 3) Then
                    radioBtn3.Visible = True
                Else
                    radioBtn3.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 4) Then
                    radioBtn4.Visible = True
                Else
                    radioBtn4.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 5) Then
                    radioBtn5.Visible = True
                Else
                    radioBtn5.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 6) Then
                    radioBtn6.Visible = True
                Else
                    radioBtn6.Visible = False
                End If
                If MSR.AnswerIsVisible(indiceQ, 7) Then
                    radioBtn7.Visible = True
                Else
                    radioBtn7.Visible = False
                End If
        End Select
        ' Nodes are matched by the first six characters of their text. The current question's node
        ' turns DeepPink. The node of the question just left turns Red if that question has an
        ' error, Salmon if it has no child nodes, and White otherwise.
        For x = 0 To treeV.Nodes.Count - 1
            If treeV.Nodes(x).Text.Substring(0, 6) = labelQ.Text.Substring(0, 6) Then
                treeV.Nodes(x).ForeColor = Color.DeepPink
                treeV.SelectedNode = treeV.Nodes(x)
            ElseIf treeV.Nodes(x).Text.Substring(0, 6) = MSR.GetQuestionText(lastIndexQ).Substring(0, 6) Then
                If MSR.QuestionHasError(lastIndexQ) Then
                    treeV.Nodes(x).ForeColor = Color.Red
                ElseIf treeV.Nodes(x).Nodes.Count = 0 Then
                    treeV.Nodes(x).ForeColor = Color.Salmon
                Else
                    treeV.Nodes(x).ForeColor = Color.White
                End If
            End If
        Next
        backPanel.Focus()
    End Sub
    ' ---------------------------------------- CHECK RADIO BUTTON ----------------------------------------------------
    Private Sub radioBtn0_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtn0.CheckedChanged
        ' CheckedChanged also fires when a button is unchecked, so the answer is recorded only on
        ' the transition to checked.
        If radioBtn0.Checked Then
            MSR.CheckAnswer(indiceQ, 0)
        End If
        backPanel.Focus()
    End Sub
    Private Sub radioBtn1_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtn1.CheckedChanged
        If radioBtn1.Checked Then
            MSR.CheckAnswer(indiceQ, 1)
            ' Only on question index 1 do answers 1 and 2 also set a flag on MSR, True for answer
            ' 1 and False for answer 2.
            If indiceQ = 1 Then
                MSR.lastSelectionIsCarel = True
            End If
        End If
        backPanel.Focus()
    End Sub
    Private Sub RadioBtn2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioBtn2.CheckedChanged
        If RadioBtn2.Checked Then
            MSR.CheckAnswer(indiceQ, 2)
            If indiceQ = 1 Then
                MSR.lastSelectionIsCarel = False
            End If
        End If
        backPanel.Focus()
    End Sub
    Private Sub radioBtn3_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtn3.CheckedChanged
        If radioBtn3.Checked Then
            MSR.CheckAnswer(indiceQ, 3)
        End If
        backPanel.Focus()
    End Sub
    Private Sub radioBtn4_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtn4.CheckedChanged
        If radioBtn4.Checked Then
            MSR.CheckAnswer(indiceQ, 4)
        End If
        backPanel.Focus()
    End Sub
    Private Sub radioBtn5_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtn5.CheckedChanged
        If radioBtn5.Checked Then
            MSR.CheckAnswer(indiceQ, 5)
        End If
        backPanel.Focus()
    End Sub
    Private Sub radioBtn6_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtn6.CheckedChanged
        If radioBtn6.Checked Then
            MSR.CheckAnswer(indiceQ, 6)
        End If
        backPanel.Focus()
    End Sub
    Private Sub radioBtn7_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtn7.CheckedChanged
        If radioBtn7.Checked Then
            MSR.CheckAnswer(indiceQ, 7)
        End If
        backPanel.Focus()
    End Sub
    ''' <summary>
    ''' A radio button raises Click after its Checked state has changed, so the answer is already in
    ''' MSR when this runs. The handler then runs MSR.Refresh twice, rechecks the answers and marks
    ''' the selection unsaved.
    ''' </summary>
    Private Sub radioBtn_click(sender As Object, e As EventArgs) Handles radioBtn0.Click, radioBtn1.Click, RadioBtn2.Click, radioBtn3.Click, radioBtn4.Click, radioBtn5.Click, radioBtn6.Click, radioBtn7.Click
        MSR.ManualCheckQuestions(indiceQ)
        Dim x As Integer = 0
        While x < 2
            MSR.Refresh()
            x = x + 1
        End While
        MSR.RecheckAnswer()
        savedSelection = False
        ' The status goes to 1 here; only a save that ends calculated and valid sets it back to 0.
        changeStatus(1)
        ' The return value is discarded; the call is made for its effect before errors, tree and
        ' price are shown.
        MSR.DefinitivelyStringParts()
        showErrors()
        showOnTree()
        lblQePrice.Text = MSR.myQE.previsionPrice

        ' Reselects the current question's node after showOnTree, matching on the same
        ' six-character prefix used by the other tree lookups.
        For x = 0 To treeV.Nodes.Count - 1
            If treeV.Nodes(x).Text.Substring(0, 6) = MSR.GetQuestionText(indiceQ).Substring(0, 6) Then
                treeV.SelectedNode = treeV.Nodes(x)
                Exit For
            End If
        Next
        backPanel.Focus()
    End Sub
    ' -----------------------------------------------------------------------------------------------------------------
    Private Sub btnSalva_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' The parts string is rebuilt and the answers rechecked before SaveSelection, so the saved
        ' data reflects the latest picks. If the write fails, the handler stops and savedSelection
        ' keeps its old value.
        MSR.DefinitivelyStringParts()
        MSR.RecheckAnswer()
        Dim okWrite = MSR.SaveSelection()
        If Not okWrite Then
            Exit Sub
        End If
        If O.GetValue("GD.MSR.calc") <> 2 Or O.GetValue("GD.MSR.valid") <> 1 Then
            ' Only users at level 0 or 1 may force an invalid selection through. Answering Yes
            ' marks it calculated and valid and writes the bypass marker that ControlDataItsOk
            ' checks.
            If userLevel = 0 Or userLevel = 1 Then
                Dim resposta As MsgBoxResult
                resposta = MsgBox("Attenzione, regolazione con errori !!" & vbCrLf & "Vuoi salvare la selezione per industrializzare?", MsgBoxStyle.YesNo, "WARNING")
                If resposta = MsgBoxResult.Yes Then 'OCCHIO AL YES
                    O.SetValue("GD.MSR.calc") = 2
                    O.SetValue("GD.MSR.valid") = 1
                    MsgBox("La distinta della regolazione potrebbe essere sbagliata!" & vbCrLf & "Controllare BENE la distinta !", MsgBoxStyle.Information, "INFO")
                    O.SetValue("GD.MSR.FAB.namea") = "bypassIndustriaFast"
                End If
            End If
        End If
        ' The selection counts as saved even when it is still invalid. changeStatus(0) follows
        ' only when the stored values read valid "1" and calc "2".
        savedSelection = True
        If O.GetValue("GD.MSR.valid") = "1" And O.GetValue("GD.MSR.calc") = "2" Then
            changeStatus(0)
        End If
        showErrors()
        ' Flags the form to recalculate after every successful write.
        Me.toRecalculate = True
        backPanel.Focus()
    End Sub

End Class
