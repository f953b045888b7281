' Keeps the form's question tree and error panel in step with the MSR object, and handles closing,
' resetting, exporting the stored answers and jumping to a question from an error message.
' showOnTree walks MSR's questions in index order and edits treeV in place. It uses each root
' node's Tag, which holds the question index, and each child's Tag, which holds the answer index,
' to decide whether to insert, update or remove a node. showErrors copies
' MSR.AnswersControlAndErrors into arrayError and fills up to six fixed glow/label pairs from it.
' The error-label click handlers then set indiceQ, which showOnTree reads, by matching
' six-character question prefixes, and call ShowQuestionAndAnswers.
Imports System.Data.OleDb
Imports AclMkWrp
Imports ADODB
Imports System.IO
Partial Public Class formReg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Updates the tree in place instead of rebuilding it. vIndexTreeView is the root position
    ''' where the current active question's node is expected, and it advances only for active
    ''' questions, so root nodes stay in question order. For example, if questions 0, 2 and 3 are
    ''' active and the tree holds nodes tagged 0 and 3, then at i=2 position 1 holds Tag 3, so a
    ''' node tagged 2 is inserted there. At i=3 the node tagged 3 is at position 2 and is updated.
    ''' </summary>
    Sub showOnTree()

        MSR.RecheckAnswer()
        MSR.Refresh()
        Dim vIndexTreeView As Integer = 0

        ' The bound CountQuestion - 2 leaves out the last question index, and index 1 is skipped
        ' below, so neither ever gets a node.
        For i As Integer = 0 To MSR.CountQuestion - 2

            If i = 1 Then Continue For

            If MSR.IsActiveQuestion(i) Then
                ' A node is reused only when the node at the cursor position carries this
                ' question's index; otherwise the question is treated as missing and a new node is
                ' inserted at the cursor.
                If treeV.Nodes.Count > vIndexTreeView AndAlso treeV.Nodes.Item(vIndexTreeView).Tag = i Then
                    Dim ans As Integer = MSR.WhichAnswerChecked(i)
                    ' -1 means no answer has been chosen yet. Removing the child makes the node
                    ' fall into the Salmon "unanswered" colour below.
                    If ans = -1 Then
                        treeV.Nodes.Item(vIndexTreeView).Nodes.Clear()
                    Else
                        If treeV.Nodes.Item(vIndexTreeView).Nodes.Count > 0 Then
                            ' The child's Tag holds the chosen answer index, so its text is
                            ' rewritten only when the answer changed. An unchanged answer keeps
                            ' its already shortened text.
                            If treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Tag = ans Then
                                'nothing
                            Else
                                treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Text = MSR.GetAnswerText(i, ans)
                                treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Tag = ans
                            End If
                        Else
                            Dim node As New TreeNode
                            node.Tag = ans
                            node.Text = MSR.GetAnswerText(i, ans)
                            treeV.Nodes.Item(vIndexTreeView).Nodes.Add(node)
                        End If

                        ' Answers longer than 59 characters are cut to 56 plus "...", so a
                        ' 70-character answer becomes 59 characters and does not trigger this
                        ' check again on the next pass.
                        If treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Text.Length > 59 Then
                            Dim ss As String = treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Text
                            ss = ss.Substring(0, 56) + "..."
                            treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Text = ss
                        End If
                    End If
                Else 'se qui la domanda non è presente

                    ' The node is inserted at the cursor rather than appended, so it lands before
                    ' any node belonging to a later question.
                    Dim Dnode As New TreeNode
                    Dnode.Tag = i
                    Dnode.Text = MSR.GetQuestionText(i)
                    treeV.Nodes.Insert(vIndexTreeView, Dnode)

                    Dim a As Integer = MSR.WhichAnswerChecked(i)
                    If a > -1 Then ' non significa che non ci siano risposte ma che nessuna è ancora stata scelta
                        Dim Anode As New TreeNode
                        Anode.Tag = a
                        Anode.Text = MSR.GetAnswerText(i, a)

                        treeV.Nodes.Item(vIndexTreeView).Nodes.Add(Anode)
                        If treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Text.Length > 59 Then
                            Dim ss As String = treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Text
                            ss = ss.Substring(0, 56) + "..."
                            treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).Text = ss
                        End If
                    End If

                End If

                ' Colour rules: no answer child gives Salmon; an answer with an error turns both
                ' nodes Red; a valid answer gives white text on the dark background with a
                ' LimeGreen answer.
                If treeV.Nodes.Item(vIndexTreeView).Nodes.Count = 0 Then
                    treeV.Nodes.Item(vIndexTreeView).ForeColor = Color.Salmon
                Else
                    If MSR.QuestionHasError(i) Then
                        treeV.Nodes.Item(vIndexTreeView).ForeColor = Color.Red
                        treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).ForeColor = Color.Red

                    Else
                        treeV.Nodes.Item(vIndexTreeView).ForeColor = Color.White
                        treeV.Nodes.Item(vIndexTreeView).BackColor = Color.FromArgb(25, 22, 26)
                        treeV.ItemHeight = 20
                        treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).BackColor = Color.FromArgb(25, 22, 26)
                        treeV.Nodes.Item(vIndexTreeView).Nodes.Item(0).ForeColor = Color.LimeGreen
                    End If
                End If

                ' The node whose first six characters match the question at indiceQ is painted
                ' DeepPink, overriding the colour set above. Both texts need at least six
                ' characters for Substring(0, 6).
                If treeV.Nodes.Item(vIndexTreeView).Text.Substring(0, 6) = MSR.GetQuestionText(indiceQ).Substring(0, 6) Then
                    treeV.Nodes.Item(vIndexTreeView).ForeColor = Color.DeepPink
                End If

                ' Question texts over 62 characters become 59 characters plus "...", which is 62.
                ' This runs after the prefix test, which only looks at the first six characters.
                If treeV.Nodes.Item(vIndexTreeView).Text.Length > 62 Then
                    Dim s As String = treeV.Nodes.Item(vIndexTreeView).Text
                    s = s.Substring(0, 59) + "..."
                    treeV.Nodes.Item(vIndexTreeView).Text = s
                End If
                vIndexTreeView += 1
            Else ' Question not active
                ' An inactive question's node is removed only if it sits at the cursor. The cursor
                ' is not advanced, so the next active question is compared against the node that
                ' moved up into this position.
                If treeV.Nodes.Count > vIndexTreeView AndAlso treeV.Nodes.Item(vIndexTreeView).Tag = i Then
                    treeV.Nodes.RemoveAt(vIndexTreeView)
                End If
            End If
        Next
        ' ExpandAll keeps every answer child visible after the update; focus then goes back to
        ' backPanel.
        treeV.ExpandAll()
        treeV.Refresh()
        backPanel.Focus()
    End Sub


    ''' <summary>
    ''' Clears and rebuilds the whole tree on each call, with the same skipped indexes, truncation
    ''' lengths and colours as showOnTree, but without the DeepPink highlight. Its nodes are added
    ''' by text alone, with no Tag, so showOnTree's Tag matching would not reuse them. Unanswered
    ''' nodes here also get the dark background.
    ''' </summary>
    Sub ShowOnTreeOLD()
        Dim f As Boolean = False
        Dim index As Integer = 0
        treeV.Nodes.Clear()
        For i As Integer = 0 To MSR.CountQuestion - 2
            If i = 1 Then Continue For
            If MSR.IsActiveQuestion(i) Then
                treeV.Nodes.Add(MSR.GetQuestionText(i))

                Dim a As Integer = MSR.WhichAnswerChecked(i)
                If a <> -1 Then ' non significa che non ci siano risposte ma che nessuna è ancora stata scelta
                    treeV.Nodes.Item(index).Nodes.Add(MSR.GetAnswerText(i, a))
                    If treeV.Nodes.Item(index).Nodes.Item(0).Text.Length > 59 Then
                        Dim ss As String = treeV.Nodes.Item(index).Nodes.Item(0).Text
                        ss = ss.Substring(0, 56) + "..."
                        treeV.Nodes.Item(index).Nodes.Item(0).Text = ss
                    End If
                    treeV.Nodes.Item(index).Expand()
                End If

                If treeV.Nodes.Item(index).Text.Length > 62 Then
                    Dim s As String = treeV.Nodes.Item(index).Text
                    s = s.Substring(0, 59) + "..."
                    treeV.Nodes.Item(index).Text = s
                End If

                If treeV.Nodes.Item(index).Nodes.Count = 0 Then
                    treeV.Nodes.Item(index).ForeColor = Color.Salmon
                    treeV.Nodes.Item(index).BackColor = Color.FromArgb(25, 22, 26)
                Else
                    If MSR.QuestionHasError(i) Then
                        treeV.Nodes.Item(index).ForeColor = Color.Red
                        treeV.Nodes.Item(index).Nodes.Item(0).ForeColor = Color.Red
                    Else
                        treeV.Nodes.Item(index).ForeColor = Color.White
                        treeV.Nodes.Item(index).BackColor = Color.FromArgb(25, 22, 26)
                        treeV.ItemHeight = 20
                        treeV.Nodes.Item(index).Nodes.Item(0).BackColor = Color.FromArgb(25, 22, 26)
                        treeV.Nodes.Item(index).Nodes.Item(0).ForeColor = Color.LimeGreen
                    End If
                End If
                index += 1
            End If
        Next
    End Sub


    ''' <summary>
    ''' The manual price is saved first, whatever the user chooses afterwards. With a critical error
    ''' the form closes without asking. Otherwise the user is asked to save only when
    ''' lblStateConfig.Tag is not "Saved".
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnExit.Click

        If iSwitchManPrice.Checked = True Then MSR.SavePriceQE(True)

        If MSR.HasCriticalError Then
            Me.Close()
        Else
            If lblStateConfig.Tag <> "Saved" Then
                Dim vResult As MsgBoxResult = MsgBox("Save before close MSR?", MsgBoxStyle.YesNoCancel, "MSR")
                If vResult = MsgBoxResult.Yes Then

                    ' The form closes only if SaveSelection returns True; a failed save leaves the
                    ' form open. toRecalculate is read by formReg_FormClosed.
                    If MSR.SaveSelection Then
                        savedSelection = True
                        toRecalculate = True
                        Me.Close()
                    End If

                ElseIf vResult = MsgBoxResult.No Then
                    Me.Close()
                Else
                    Exit Sub 'aborda
                End If
            Else
                Me.Close()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Acts only after a successful save through btnExit_Click has set toRecalculate. A
    ''' numbScElectricalPanel of -1 skips the SetCalcFlagToCalc call with "SC".
    ''' </summary>
    Private Sub formReg_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If toRecalculate Then
            If MSR.numbScElectricalPanel > -1 Then O.SetCalcFlagToCalc("SC", MSR.numbScElectricalPanel)
        End If
    End Sub

    ''' <summary>
    ''' arrayError is replaced with MSR.AnswersControlAndErrors on each call. The warning label
    ''' gives MSR.warningAllert priority over the version check. A version mismatch counts only when
    ''' previousVersion is non-empty and differs from sVersion, and it also shows btnSave.
    ''' </summary>
    Sub showErrors()
        arrayError = MSR.AnswersControlAndErrors
        Dim minusErr As Integer = -1
        If MSR.warningAllert Then
            labelWarning.Visible = True
            labelWarning.Text = MSR.warningString
            labelWarning.Symbol = 57441
            labelWarning.AutoSize = True
        Else
            If MSR.previousVersion <> String.Empty And MSR.sVersion <> MSR.previousVersion Then
                labelWarning.Visible = True
                labelWarning.Symbol = 57441
                labelWarning.AutoSize = True
                If idLanguage = LanguageSelection.Italiano Then labelWarning.Text = "Versione RG differente!"
                If idLanguage = LanguageSelection.English Then labelWarning.Text = "Different RG Version!"
                If idLanguage = LanguageSelection.French Then labelWarning.Text = "Version RG différente!"
                btnSave.Visible = True
            Else
                labelWarning.Visible = False
                labelWarning.Text = "Warning"
            End If
        End If

        ' Any error or critical error calls changeStatus(2). Nothing here changes the status when
        ' there are no errors.
        If arrayError.Count > 0 Or MSR.HasCriticalError Then changeStatus(2)

        ' A critical error uses slot 0 only and leaves the other slots and the error-management
        ' controls as they were. The "Project Error" prefix is what glow0_mDClick checks to ignore
        ' the click.
        If MSR.HasCriticalError Then
            glow0.Visible = True
            labelError0.Visible = True
            labelError0.Text = "Project Error: " & MSR.criticalErrorString
        Else
            ' Shows the first min(count, 6) messages in slots 0 to 5 and hides the rest. For
            ' example, with 3 errors slots 0 to 2 are shown and slots 3 to 5 are hidden. Case Else
            ' covers six or more errors, and items after index 5 are not displayed.
            Select Case arrayError.Count
                Case 0
                    glow0.Visible = False
                    labelError0.Visible = False
                    glow1.Visible = False
                    labelError1.Visible = False
                    glow2.Visible = False
                    labelError2.Visible = False
                    glow3.Visible = False
                    labelError3.Visible = False
                    glow4.Visible = False
                    labelError4.Visible = False
                    glow5.Visible = False
                    labelError5.Visible = False

                Case 1
                    glow0.Visible = True
                    labelError0.Visible = True
                    labelError0.Text = arrayError.Item(0)
                    glow1.Visible = False
                    labelError1.Visible = False
                    glow2.Visible = False
                    labelError2.Visible = False
                    glow3.Visible = False
                    labelError3.Visible = False
                    glow4.Visible = False
                    labelError4.Visible = False
                    glow5.Visible = False
                    labelError5.Visible = False

                Case 2
                    glow0.Visible = True
                    labelError0.Visible = True
                    labelError0.Text = arrayError.Item(0)
                    glow1.Visible = True
                    labelError1.Visible = True
                    labelError1.Text = arrayError.Item(1)
                    glow2.Visible = False
                    labelError2.Visible = False
                    glow3.Visible = False
                    labelError3.Visible = False
                    glow4.Visible = False
                    labelError4.Visible = False
                    glow5.Visible = False
                    labelError5.Visible = False

                Case 3
                    glow0.Visible = True
                    labelError0.Visible = True
                    labelError0.Text = arrayError.Item(0)
                    glow1.Visible = True
                    labelError1.Visible = True
                    labelError1.Text = arrayError.Item(1)
                    glow2.Visible = True
                    labelError2.Visible = True
                    labelError2.Text = arrayError.Item(2)
                    glow3.Visible = False
                    labelError3.Visible = False
                    glow4.Visible = False
                    labelError4.Visible = False
                    glow5.Visible = False
                    labelError5.Visible = False

                Case 4
                    glow0.Visible = True
                    labelError0.Visible = True
                    labelError0.Text = arrayError.Item(0)
                    glow1.Visible = True
                    labelError1.Visible = True
                    labelError1.Text = arrayError.Item(1)
                    glow2.Visible = True
                    labelError2.Visible = True
                    labelError2.Text = arrayError.Item(2)
                    glow3.Visible = True
                    labelError3.Visible = True
                    labelError3.Text = arrayError.Item(3)
                    glow4.Visible = False
                    labelError4.Visible = False
                    glow5.Visible = False
                    labelError5.Visible = False

                Case 5
                    glow0.Visible = True
                    labelError0.Visible = True
                    labelError0.Text = arrayError.Item(0)
                    glow1.Visible = True
                    labelError1.Visible = True
                    labelError1.Text = arrayError.Item(1)
                    glow2.Visible = True
                    labelError2.Visible = True
                    labelError2.Text = arrayError.Item(2)
                    glow3.Visible = True
                    labelError3.Visible = True
                    labelError3.Text = arrayError.Item(3)
                    glow4.Visible = True
                    labelError4.Visible = True
                    labelError4.Text = arrayError.Item(4)
                    glow5.Visible = False
                    labelError5.Visible = False

                Case Else
                    glow0.Visible = True
                    labelError0.Visible = True
                    labelError0.Text = arrayError.Item(0)
                    glow1.Visible = True
                    labelError1.Visible = True
                    labelError1.Text = arrayError.Item(1)
                    glow2.Visible = True
                    labelError2.Visible = True
                    labelError2.Text = arrayError.Item(2)
                    glow3.Visible = True
                    labelError3.Visible = True
                    labelError3.Text = arrayError.Item(3)
                    glow4.Visible = True
                    labelError4.Visible = True
                    labelError4.Text = arrayError.Item(4)
                    glow5.Visible = True
                    labelError5.Visible = True
                    labelError5.Text = arrayError.Item(5)

            End Select

            ' A slot whose text equals its placeholder "Error N" is hidden even when the Select
            ' above made it visible.
            If labelError0.Text = "Error 1" Then
                glow0.Visible = False
                labelError0.Visible = False
            End If
            If labelError1.Text = "Error 2" Then
                glow1.Visible = False
                labelError1.Visible = False
            End If
            If labelError2.Text = "Error 3" Then
                glow2.Visible = False
                labelError2.Visible = False
            End If
            If labelError3.Text = "Error 4" Then
                glow3.Visible = False
                labelError3.Visible = False
            End If
            If labelError4.Text = "Error 5" Then
                glow4.Visible = False
                labelError4.Visible = False
            End If
            If labelError5.Text = "Error 6" Then
                glow5.Visible = False
                labelError5.Visible = False
            End If

            ' The error-management label, PictureBox1 and keyE are visible only when there is at
            ' least one error.
            If arrayError.Count > 0 Then
                labelGestErrori.Visible = True
                PictureBox1.Visible = True
                keyE.Visible = True
            Else
                labelGestErrori.Visible = False
                PictureBox1.Visible = False
                keyE.Visible = False
            End If

            backPanel.Focus()

        End If
    End Sub


    ''' <summary>
    ''' Writes the stored selection as a readable question/answer list to a text file, then opens
    ''' that file. The option string is split on "§" into records and each record on "|". Field 3
    ''' marks the record kind ("T" or "O"), field 4 is 1 for a chosen option, and field 7 is the
    ''' text. Element 0 is skipped, and each record is read together with the next one.
    ''' </summary>
    Private Sub btnPreviousConfig_Click(sender As Object, e As EventArgs) Handles btnPreviousConfig.Click

        Dim filePath As String = "C:\configurator\aircalc2\DAT10041\RES\MSR\QuestionsAnswered.txt"
        Dim fileWriter As StreamWriter
        ' The second argument False truncates any existing file. The writer is opened before Try,
        ' so the Finally block closes it on every path.
        fileWriter = My.Computer.FileSystem.OpenTextFileWriter(filePath, False)
        Try
        Dim firstTime As Boolean = True
        Dim domanda As String = String.Empty

        Dim msrString As String = O.GetValue("GD.MSR.opts")
        Dim i As Integer
        ' An empty stored string produces only the message box, and the file is left empty.
        If msrString = "" Then
            fileWriter.Close()
            MsgBox("MSR NOT EXIST")
        Else
            Dim splitted() As String
            Dim splitOne() As String 'msr opt splitted with |
            Dim splitTwo() As String
            splitted = Split(msrString, "§")

            For i = 1 To splitted.Length - 2

                splitOne = Split(splitted(i), "|")
                splitTwo = Split(splitted(i + 1), "|")

                If firstTime Then
                    If splitOne(3) = "T" And splitTwo(3) = "O" Then
                        domanda = splitOne(7)
                        firstTime = False
                        fileWriter.WriteLine("DOMANDA:    " & domanda)

                        ' When the option is the last element, it is never read as splitOne, so it
                        ' is written here. Its field 4 is not checked.
                        If i + 1 = splitted.Length - 1 Then
                            fileWriter.WriteLine("RISPOSTA:    " & splitTwo(7))
                        End If
                    End If

                Else

                    ' Field 4 is a string compared with the number 1, which relies on VB's
                    ' implicit conversion. A chosen option ends the question, writes the separator
                    ' and returns to waiting for the next question.
                    If splitOne(3) = "O" And splitOne(4) = 1 Then
                        domanda = splitOne(7)
                        firstTime = True
                        fileWriter.WriteLine("RISPOSTA:    " & domanda)
                        fileWriter.WriteLine("")
                        fileWriter.WriteLine("--------------------------------------------------------------------------------")
                        fileWriter.WriteLine("")
                    End If
                End If
                ' The loop reads element i + 1, so it stops once that is the last element; a
                ' chosen option there is the last answer.
                If i + 1 = splitted.Length - 1 Then
                    If Not firstTime AndAlso splitOne(3) <> "T" AndAlso splitTwo(3) = "O" AndAlso splitTwo(4) = 1 Then fileWriter.WriteLine("RISPOSTA:    " & splitTwo(7))
                    Exit For
                End If
            Next
            fileWriter.WriteLine("")
            fileWriter.Close()

            ' Process.Start on a .txt path opens the file in whatever program the shell associates
            ' with it.
            Process.Start(filePath)
            backPanel.Focus()

        End If
        Finally
            fileWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' userLevel is always set from iLvl at the end. In the slcid = 10000 branch iLvl is still 0,
    ''' so the earlier assignment there gives the same result. Otherwise the level returned for
    ''' "{MI:GETUSERLEVEL}" is used and then forced to 1 when the user id is 11001. Both strings are
    ''' implicitly converted to Integer.
    ''' </summary>
    Public Sub SetUserLevel()

        Dim iLvl As Integer = 0
        Dim iUser As Integer = 0

        If O.GetValue("HDR.SLC.slcid") = 10000 Then
            userLevel = 0
        Else
            iLvl = O.ExecuteString("{MI:GETUSERLEVEL}")
            iUser = O.ExecuteString("{MI:GETUSERID}")
            If iUser = 11001 Then iLvl = 1
        End If
        userLevel = iLvl
    End Sub

    ''' <summary>
    ''' On Yes, resets the two toggle buttons to OFF and ON with their symbols, then replaces MSR
    ''' with a fresh MyMSR built on a new xActivateFields dictionary. Every later call in this form
    ''' uses the new object.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click

        Dim result As MsgBoxResult = MsgBox("Are you sure you want to reconfigure MSR ?", MsgBoxStyle.YesNo, "MSR")
        If result = MsgBoxResult.Yes Then
            btnSauter.Tag = "OFF"
            checkBoxSauter.Symbol = 86
            btnCarel.Tag = "ON"
            checkBoxCarel.Symbol = 90
            Refresh()
            xActivateFields = New Dictionary(Of String, Boolean)
            MSR = New MyMSR(xActivateFields, O)
            ' The redraw order is mechanics upload, MSR.Refresh, then questions, tree and errors,
            ' so each display step reads the new MSR. The two upload calls follow.
            UploadMechanicCO()
            MSR.Refresh()
            ShowQuestionAndAnswers()
            showOnTree()
            showErrors()
            UploadIdraulicsAsync()
            UploadAllPartsAsync()

            ' Clears the valid and calc values stored under GD.MSR, so the stored configuration is
            ' no longer marked as valid or calculated.
            O.SetValue("GD.MSR.valid") = 0
            O.SetValue("GD.MSR.calc") = 0

            ' Resets the price display to 0, switches manual pricing off and puts the manual price
            ' box back to 500.
            Me.lblQePrice.Text = 0.0
            Me.iSwitchManPrice.Checked = False
            txtBoxManPrice.Text = 500

        ElseIf result = MsgBoxResult.No Then
            ' A No answer returns before the focus call, so only the Yes path gives focus back to
            ' backPanel.
            Exit Sub
        End If
        backPanel.Focus()
    End Sub


    ''' <summary>
    ''' Jumps to the question named in error slot 0. lastIndexQ keeps the previous index. The
    ''' message is expected to carry a six-character question code at position 0 and another at
    ''' positions 9 to 14. The first question whose text starts with either code sets indiceQ; with
    ''' no match, indiceQ stays unchanged but the display is still refreshed. Slot 0 also ignores
    ''' critical-error text and any message containing ID0001.
    ''' </summary>
    Private Sub glow0_mDClick(sender As Object, e As EventArgs) Handles labelError0.MouseClick, glow0.MouseClick

        'LAST INDICE ERRORE
        lastIndexQ = indiceQ

        ' Substring(0, 13) and, below, Substring(9, 6) need the label text to be at least 13 and
        ' 15 characters long.
        If labelError0.Text.Substring(0, 13) = "Project Error" Then Exit Sub
        Dim QIndex0 As String = labelError0.Text.Substring(0, 6)
        Dim QIndex1 As String = labelError0.Text.Substring(9, 6)

        Dim vIsError As Boolean = QIndex0.Contains("ID0001") Or QIndex1.Contains("ID0001")

        If vIsError Then Exit Sub
        Dim numberOfQuestion As Integer = MSR.AllQuestions.CountQuestions - 1
        For k As Integer = 0 To numberOfQuestion
            Dim QIndexI As String = MSR.AllQuestions.GetQuestionText(k).Substring(0, 6)
            If QIndexI = QIndex0 Or QIndexI = QIndex1 Then
                indiceQ = k
                Exit For
            End If
        Next

        ShowQuestionAndAnswers()
    End Sub

    ''' <summary>
    ''' Same lookup as slot 0 for error slot 1, but without the "Project Error" and ID0001 checks.
    ''' </summary>
    Private Sub glow1_mDClick(sender As Object, e As EventArgs) Handles labelError1.MouseClick, glow1.MouseClick

        'LAST INDICE ERRORE
        lastIndexQ = indiceQ

        Dim QIndex0 As String = labelError1.Text.Substring(0, 6)
        Dim QIndex1 As String = labelError1.Text.Substring(9, 6)

        Dim numberOfQuestion As Integer = MSR.AllQuestions.CountQuestions - 1
        For k As Integer = 0 To numberOfQuestion
            Dim QIndexI As String = MSR.AllQuestions.GetQuestionText(k).Substring(0, 6)
            If QIndexI = QIndex0 Or QIndexI = QIndex1 Then
                indiceQ = k
                Exit For
            End If
        Next

        ShowQuestionAndAnswers()

    End Sub

    ''' <summary>
    ''' Same lookup for error slot 2: the message's two six-character codes select indiceQ before
    ''' the question is redrawn.
    ''' </summary>
    Private Sub glow2_mDClick(sender As Object, e As EventArgs) Handles labelError2.MouseClick, glow2.MouseClick
        'LAST INDICE ERRORE
        lastIndexQ = indiceQ

        Dim QIndex0 As String = labelError2.Text.Substring(0, 6)
        Dim QIndex1 As String = labelError2.Text.Substring(9, 6)

        Dim numberOfQuestion As Integer = MSR.AllQuestions.CountQuestions - 1
        For k As Integer = 0 To numberOfQuestion
            Dim QIndexI As String = MSR.AllQuestions.GetQuestionText(k).Substring(0, 6)
            If QIndexI = QIndex0 Or QIndexI = QIndex1 Then
                indiceQ = k
                Exit For
            End If
        Next

        ShowQuestionAndAnswers()
    End Sub

    ''' <summary>
    ''' Same lookup for error slot 3; the label text must be at least 15 characters for Substring(9,
    ''' 6).
    ''' </summary>
    Private Sub glow3_mDClick(sender As Object, e As EventArgs) Handles labelError3.MouseClick, glow3.MouseClick
        'LAST INDICE ERRORE
        lastIndexQ = indiceQ

        Dim QIndex0 As String = labelError3.Text.Substring(0, 6)
        Dim QIndex1 As String = labelError3.Text.Substring(9, 6)

        Dim numberOfQuestion As Integer = MSR.AllQuestions.CountQuestions - 1
        For k As Integer = 0 To numberOfQuestion
            Dim QIndexI As String = MSR.AllQuestions.GetQuestionText(k).Substring(0, 6)
            If QIndexI = QIndex0 Or QIndexI = QIndex1 Then
                indiceQ = k
                Exit For
            End If
        Next

        ShowQuestionAndAnswers()
    End Sub

    ''' <summary>
    ''' Same lookup for error slot 4; lastIndexQ is saved before indiceQ can change.
    ''' </summary>
    Private Sub glow4_mDClick(sender As Object, e As EventArgs) Handles labelError4.MouseClick, glow4.MouseClick
        'LAST INDICE ERRORE
        lastIndexQ = indiceQ

        Dim QIndex0 As String = labelError4.Text.Substring(0, 6)
        Dim QIndex1 As String = labelError4.Text.Substring(9, 6)

        Dim numberOfQuestion As Integer = MSR.AllQuestions.CountQuestions - 1
        For k As Integer = 0 To numberOfQuestion
            Dim QIndexI As String = MSR.AllQuestions.GetQuestionText(k).Substring(0, 6)
            If QIndexI = QIndex0 Or QIndexI = QIndex1 Then
                indiceQ = k
                Exit For
            End If
        Next

        ShowQuestionAndAnswers()
    End Sub

    ''' <summary>
    ''' Same lookup for error slot 5, the last slot showErrors fills, which shows the sixth error
    ''' when there are six or more.
    ''' </summary>
    Private Sub glow5_mDClick(sender As Object, e As EventArgs) Handles labelError5.MouseClick, glow5.MouseClick

        'LAST INDICE ERRORE
        lastIndexQ = indiceQ

        Dim QIndex0 As String = labelError5.Text.Substring(0, 6)
        Dim QIndex1 As String = labelError5.Text.Substring(9, 6)

        Dim numberOfQuestion As Integer = MSR.AllQuestions.CountQuestions - 1
        For k As Integer = 0 To numberOfQuestion
            Dim QIndexI As String = MSR.AllQuestions.GetQuestionText(k).Substring(0, 6)
            If QIndexI = QIndex0 Or QIndexI = QIndex1 Then
                indiceQ = k
                Exit For
            End If
        Next

        ShowQuestionAndAnswers()
    End Sub

End Class
