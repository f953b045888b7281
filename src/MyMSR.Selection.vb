' Saves the user's current answer selection into option keys on O, restores it, checks whether the
' active question set has changed since the save, and exports or imports the selection as a text
' file. SaveSelection writes each answered active question as
' "questionIndex|answerIndex|questionTag|answerTag", joined by "§", under GD.MSR.cfg, and the
' active question indexes plus tags under GD.MSR.msgs. PreviousSelection parses GD.MSR.cfg back
' and re-checks answers, preferring tags over indexes. For entries without tags it uses text pairs
' from QuestionAnswerSaved and, when the texts differ, RecoverQA. IsChangedQuestions reads
' GD.MSR.msgs, and DownloadConfig and UploadConfig move the same cfg format to and from the first
' line of a file.
Imports System.IO
Imports DrakeUI.Framework


Partial Public Class MyMSR

    ''' <summary>
    ''' Passes both indexes straight to AllQuestions.GetAnswerCodeQ and returns its code unchanged.
    ''' </summary>
    Public Function GetAnswerCode(_idQ As Integer, _idA As Integer) As String
        Dim output As String = String.Empty
        output = AllQuestions.GetAnswerCodeQ(_idQ, _idA)

        Return output
    End Function


    ''' <summary>
    ''' Returns False only when DefinitivelyStringParts gives an empty string on a path that needs
    ''' parts; the invalid-config path saves anyway and still returns True.
    ''' </summary>
    Public Function SaveSelection() As Boolean
        Dim lista As ArrayList = AnswersControlAndErrors()
        Dim cfgString As String = String.Empty
        Dim currCfgString As String = String.Empty
        Dim definitiveCfgStringParts As String = String.Empty
        Dim sepStyle As Boolean = False
        Dim lenCfg As Integer = -1
        Dim lenCurrCfg As Integer = -1
        Dim T1 As String = String.Empty
        Dim T2 As String = String.Empty

        Dim msgs As String = String.Empty
        Dim currMsgs As String = String.Empty
        Dim bulkString As String = String.Empty

        Dim q As Integer = 0
        Dim i As Integer = 0

        ' For example, if active question 0 has answer 1 checked and active question 2 has answer
        ' 0, cfgString becomes "0|1|tA|aB§2|0|tC|aD§", currCfgString "0§2§" and currMsgs "tA|tC|".
        ' Unanswered active questions (index -1) add nothing.
        For q = 0 To AllQuestions.CountQuestions - 1
            If IsActiveQuestion(q) Then
                i = WhichAnswerChecked(q)
                If (i >= 0) Then
                    currCfgString += q & "§"
                    currMsgs += AllQuestions.QuestionTag(q) & "|"
                    Dim T1tag As String = AllQuestions.QuestionTag(q)
                    Dim T2tag As String = AllQuestions.AnswerTag(q, i)
                    Dim myAnswer As String = q & "|" & i & "|" & T1tag & "|" & T2tag
                    cfgString = cfgString & myAnswer & "§"
                End If
            End If
        Next

        ' Dropping one character removes the trailing "§". With no answered active question the
        ' length is held at 0 and both strings stay empty.
        lenCfg = Math.Max(cfgString.Length - 1, 0)
        lenCurrCfg = Math.Max(currCfgString.Length - 1, 0)
        currMsgs = StringEx.RemoveRight(currMsgs, 1)

        ' With length 0 Substring returns an empty string, so an empty selection stores an empty
        ' GD.MSR.cfg, which PreviousSelection treats as nothing to restore.
        T1 = cfgString.Substring(0, lenCfg)
        T2 = currCfgString.Substring(0, lenCurrCfg)
        currCfgString = StringEx.RemoveRight(currCfgString, 1)


        ' Each UTA group's components are joined with "~" into one flat string; group boundaries
        ' are not marked.
        bulkString = String.Empty
        For i = 0 To UTA.Count - 1
            For compIndex As Object = 0 To UTA(i).count - 1
                'Recupera le domande e qe
                bulkString &= UTA(i).ComponentAt(compIndex) & "~"
            Next
        Next


        ' The bypass path skips the AnswersControlAndErrors result and the valid and criticalError
        ' checks, and marks the config calculated and valid as long as parts exist.
        If ((SistemaAircalc.userLevel = 1) Or (SistemaAircalc.userLevel = 0)) And O.GetValue("GD.MSR.FAB.namea") = "bypassIndustriaFast" Then
            definitiveCfgStringParts = DefinitivelyStringParts()
            ' Returning here leaves every GD.MSR key below untouched, so the previously saved cfg,
            ' msgs and schema stay in place.
            If definitiveCfgStringParts = "" Then
                SaveSelection = False
                Exit Function
            End If

            O.SetValue("GD.MSR.parts") = definitiveCfgStringParts

            previousVersion = sVersion

            O.SetValue("GD.MSR.calc") = 2
            O.SetValue("GD.MSR.valid") = 1
            WriteOpts()
        Else

            ' Any error entry, a false valid flag or criticalError stores valid=0 and calc=1 but
            ' still continues to the writes below and returns True, and parts are stored even if
            ' empty.
            If (lista.Count <> 0) Or Not valid Or criticalError Then
                O.SetValue("GD.MSR.valid") = 0
                O.SetValue("GD.MSR.calc") = 1

                MsgBox("Config saved but not valid!", vbInformation, "MSR")

                definitiveCfgStringParts = DefinitivelyStringParts()
                O.SetValue("GD.MSR.parts") = definitiveCfgStringParts

                WriteOpts()

            Else

                ' ManualCheck runs on every question before the parts string is built, so the
                ' parts reflect the checked state.
                For q = 0 To AllQuestions.CountQuestions - 1
                    AllQuestions.ManualCheck(q)
                Next
                definitiveCfgStringParts = DefinitivelyStringParts()

                If definitiveCfgStringParts = "" Then
                    SaveSelection = False
                    Exit Function
                End If

                O.SetValue("GD.MSR.parts") = definitiveCfgStringParts
                previousVersion = sVersion
                O.SetValue("GD.MSR.calc") = 2
                O.SetValue("GD.MSR.valid") = 1
                WriteOpts()

            End If

        End If


        ' These keys are set after WriteOpts has already run in each branch. GD.MSR.keys is always
        ' cleared, so PreviousSelection falls back to GD.MSR.price for the manual price.
        O.SetValue("GD.MSR.key") = sVersion
        O.SetValue("GD.MSR.keys") = ""
        O.SetValue("GD.MSR.text") = "New MSR Unit Control " & sVersion
        O.SetValue("GD.MSR.id") = SistemaAircalc.idLanguage + 1

        O.SetValue("GD.MSR.cfg") = T1
        O.SetValue("GD.MSR.schema") = bulkString
        ' Continuing the example, msgs becomes "0§2~tA|tC"; IsChangedQuestions splits on "§" and
        ' cuts the last part at "~" to get the ids 0 and 2.
        O.SetValue("GD.MSR.msgs") = T2 & "~" & currMsgs

        ' This overwrites GD.MSR.FAB.namea, so a "bypassIndustriaFast" value is replaced by "1" or
        ' "0" after any successful save.
        If escludiElementiInCampo Then
            O.SetValue("GD.MSR.FAB.namea") = "1"
        Else
            O.SetValue("GD.MSR.FAB.namea") = "0"
        End If

        changeAnswerDefault = False
        SaveSelection = True
        Exit Function


    End Function


    ''' <summary>
    ''' Returns False only when GD.MSR.cfg is empty; otherwise every parsable entry is applied with
    ''' CheckAnswerQ and Refresh, one at a time in stored order.
    ''' </summary>
    Public Function PreviousSelection() As Boolean
        Dim result As Boolean = False
        Dim T2 As String = String.Empty

        'Recovery previousVersion
        previousVersion = O.GetValue("GD.MSR.key")

        'End recovery
        T2 = O.GetValue("GD.MSR.cfg")

        If T2 = String.Empty Then
            PreviousSelection = result
            Exit Function
        End If
        If previousVersion.Contains("RG4") Or previousVersion.Contains("RG2") Or previousVersion = "" Then
        Else
            If previousVersion <> sVersion Then
            End If
        End If
        changeAnswerDefault = False
        Dim listSelection As ArrayList = QuestionAnswerSaved()

        Dim appArr() As String = {"", ""}
        Dim q As String = String.Empty
        Dim stringAns As String = String.Empty
        Dim idQ As String = String.Empty
        Dim a As String = String.Empty
        Dim last As Integer = 0
        Dim lista As New ArrayList
        Dim changedQuestion As Boolean = False

        ' Empty parts, such as one after a trailing "§", are skipped. Non-numeric index fields
        ' fail the implicit Integer conversion.
        Dim ris() As String = Split(T2, "§")
        For Each estratto As String In ris
            If estratto <> "" Then
                Dim cfgArray() As String = Split(estratto, "|")
                Dim keyQA As Integer = cfgArray(0)
                Dim keyAA As Integer = cfgArray(1)
                ' An entry for question 1 sets lastSelectionIsCarel from the saved index before
                ' any tag remapping; answers other than 1 and 2 leave it unchanged.
                If keyQA = 1 Then
                    If keyAA = 1 Then
                        lastSelectionIsCarel = True
                    ElseIf keyAA = 2 Then
                        lastSelectionIsCarel = False
                    End If
                End If
                ' Tagged entries are resolved by tag, so a saved selection survives questions or
                ' answers being reordered.
                If cfgArray.Length > 2 AndAlso cfgArray(2) <> String.Empty AndAlso cfgArray(3) <> String.Empty Then

                    Dim T1tag As String = cfgArray(2)
                    Dim T2tag As String = cfgArray(3)


                    ' Entries indexed beyond CountQuestions - 2 are dropped before any tag lookup;
                    ' the tag search below also stops at that index.
                    If keyQA > AllQuestions.CountQuestions - 2 Then
                        Continue For
                    End If

                    Dim candidateKeyAA As Integer

                    'Recover new question and answer id (because the id may be inverted)
                    If T1tag = AllQuestions.QuestionTag(keyQA) Then
                    Else
                        ' If several questions share the tag, the loop keeps the last match.
                        Dim find As Boolean = False
                        For z As Integer = 0 To AllQuestions.CountQuestions - 2
                            If T1tag = AllQuestions.QuestionTag(z) Then
                                keyQA = z
                                find = True
                            End If
                        Next
                        If Not find Then
                            Continue For
                        End If
                    End If

                    ' An answer tag that no longer exists on the resolved question drops the entry
                    ' instead of checking a wrong answer.
                    candidateKeyAA = AllQuestions.GetAnswerIdFromTag(keyQA, T2tag)

                    If candidateKeyAA = -1 Then
                        Continue For
                    End If
                    keyAA = candidateKeyAA

                Else

                    ' Untagged entries consume the saved text pairs strictly in order through
                    ' last, so the pairs from QuestionAnswerSaved must line up one to one with
                    ' untagged cfg entries.
                    appArr = listSelection(last)
                    q = appArr(0)
                    ' The id is the two characters at positions 4 and 5 of the saved question
                    ' text, with one leading zero removed: "07" becomes "7". The text used for
                    ' lookup starts at position 8.
                    idQ = q.Substring(4, 2)
                    stringAns = q.Substring(8)
                    If idQ.StartsWith("0") Then idQ = idQ.Substring(1, 1)
                    a = appArr(1)

                    last += 1

                    If CDbl(idQ) = keyQA Then

                        Dim q2 As String = AllQuestions.GetQuestionText(keyQA)
                        Dim a2 As String


                        ' Question texts count as changed only when their second space-separated
                        ' word differs; answers below compare the first word.
                        If q <> q2 Then
                            Dim r1 As String = StringEx.SplitIndex(q, " ", 1, False)
                            Dim r2 As String = StringEx.SplitIndex(q2, " ", 1, False)
                            If r1 <> r2 Then
                                changedQuestion = True
                            End If
                        End If

                        a2 = GetAnswerText(keyQA, keyAA)

                        If a2 <> "" Then
                            If a <> a2 Then
                                Dim r1 As String = StringEx.SplitIndex(a, " ", 0, False)
                                Dim r2 As String = StringEx.SplitIndex(a2, " ", 0, False)
                                If r1 <> r2 Then
                                    changedQuestion = True
                                End If
                            End If
                        End If

                        ' When RecoverQA finds nothing, the original indexes are kept and still
                        ' checked; only user levels 0 and 1 see the message.
                        If changedQuestion Then
                            lista = RecoverQA(stringAns, a)

                            If lista.Count > 0 Then
                                keyQA = lista(0)
                                keyAA = lista(1)
                            Else
                                If (SistemaAircalc.userLevel = 0) Or (SistemaAircalc.userLevel = 1) Then
                                    MsgBox("Question or answer not found" & vbNewLine & "Contact IT DEPARTMENT" & vbNewLine & "ID : " & idQ, vbInformation, "MSR")
                                End If
                            End If

                        End If
                        ' Resetting here keeps one changed entry from forcing recovery on the
                        ' following entries.
                        changedQuestion = False

                    End If
                End If
                AllQuestions.CheckAnswerQ(keyQA, keyAA)

                Refresh()


            End If

        Next
        ' A keys value beginning with "1" holds the manual price after that first character, so
        ' "1250" gives 250.
        If O.GetValue("GD.MSR.keys") <> "" Then
            If O.GetValue("GD.MSR.keys").substring(0, 1) = 1 Then
                myQE.manualPrice = CInt(O.GetValue("GD.MSR.keys").substring(1))
            End If
        Else

            Dim currentQEPrice As String = O.GetValue("GD.MSR.price")

            ' The price flags a manual price with a "1111" suffix: "2501111" activates bManPriceQE
            ' and sets the price to 250, while a bare "1111" only activates the field.
            If StringEx.Right(currentQEPrice, 4) = "1111" Then
                xActivateFields("bManPriceQE") = True
                currentQEPrice = StringEx.RemoveRight(currentQEPrice, 4)

                If currentQEPrice <> "" Then
                    myQE.manualPrice = CInt(currentQEPrice)
                End If
            End If
        End If
        result = True
        PreviousSelection = result

    End Function

    ''' <summary>
    ''' Pairs each saved question text with the text of its selected option, in the order they
    ''' appear in GD.MSR.opts.
    ''' </summary>
    Public Function QuestionAnswerSaved() As ArrayList
        Dim out As New ArrayList
        Dim appArr() As String = {"", ""}
        Dim qs As String = O.GetValue("GD.MSR.opts")
        Dim arr() As String = Split(qs, "§")
        Dim len As Integer = arr.Length - 1


        ' Index 0 of the split is never read. Every part read needs at least five "|" fields, and
        ' eight when it is a question or a selected option.
        For i = 1 To len
            Dim s As String() = Split(arr(i), "|")
            If s(3) = "T" Then
                appArr(0) = s(7)
            End If
            ' VB's And evaluates both sides, so s(4) is read even when s(3) is not "O". A selected
            ' option closes a pair with the most recent "T" text, or with an empty question if
            ' none came before it.
            If s(3) = "O" And s(4) = 1 Then
                appArr(1) = s(7)

                out.Add(appArr)
                ' A new array is needed because out holds a reference to the one just added;
                ' refilling it would change the stored pair.
                appArr = {"", ""}
            End If
            If i = arr.Length - 1 Then
                Exit For
            End If
        Next


        QuestionAnswerSaved = out

    End Function

    ''' <summary>
    ''' Looks for the first question whose text from position 8 on equals _questionText, then for an
    ''' answer whose full text matches; the result is {questionIndex, answerIndex} or an empty list.
    ''' </summary>
    Public Function RecoverQA(_questionText As String, _answerText As String) As ArrayList
        Dim RecoverResult As New ArrayList
        Dim QIdTmp As Integer = -1
        Dim AIdTmp As Integer = -1
        Dim aSingleQuestion As SingleQuestion
        Dim QuestionStringTmp As String = String.Empty
        Dim AnswerStringTmp As String = String.Empty

        For Q As Integer = 0 To AllQuestions.CountQuestions - 1
            ' Every question text must be at least 8 characters long, or Substring throws.
            QuestionStringTmp = GetQuestionText(Q).Substring(8)

            If QuestionStringTmp = _questionText Then
                QIdTmp = Q
                aSingleQuestion = AllQuestions.QuestionsList(Q)
                For A As Integer = 0 To aSingleQuestion.AnswerList.Count - 1
                    AnswerStringTmp = GetAnswerText(Q, A)
                    If AnswerStringTmp = _answerText Then
                        AIdTmp = A
                        RecoverResult.Add(Q)
                        RecoverResult.Add(A)
                        Exit For
                    End If
                Next
                ' The search ends at the first question whose text matches, even if none of its
                ' answers match, so later questions with the same text are never tried.
                Exit For
            End If
        Next

        If (QIdTmp = -1) Or (AIdTmp = -1) Then

            RecoverResult = New ArrayList
            RecoverQA = RecoverResult
            Exit Function
        End If
        RecoverQA = RecoverResult
        Exit Function
    End Function

    ''' <summary>
    ''' Returns True and sets valid and calc to 0 when the active questions no longer match, in
    ''' order, the ids saved in GD.MSR.msgs.
    ''' </summary>
    Public Function IsChangedQuestions() As Boolean
        Dim result As Boolean = False
        Dim msgs As String = String.Empty
        Dim bulkString As String = String.Empty
        Dim helpArr() As String = {}

        msgs = O.GetValue("GD.MSR.msgs")
        ' An empty msgs returns True without changing valid or calc.
        If msgs = String.Empty Then
            IsChangedQuestions = True
            Exit Function
        End If

        ' For "0§2~tA|tC" this gives {"0", "2~tA|tC"}, and the last element is cut to "2".
        helpArr = Split(msgs, "§")
        Dim lastStr As String = helpArr(helpArr.Count - 1)
        If lastStr.Contains("~") Then
            Dim len As Integer = lastStr.IndexOf("~")
            lastStr = lastStr.Substring(0, len)
            helpArr(helpArr.Count - 1) = lastStr
        End If

        Dim indexArray As Integer = 0
        Dim indexQuesiton As Integer = 0
        Dim currQIdInSaved As Integer = 0
        Dim trovato As Boolean = False

        ' The last question is never compared, matching the CountQuestions - 2 limit that
        ' PreviousSelection uses.
        For q = 0 To AllQuestions.CountQuestions - 2
            indexQuesiton = AllQuestions.GetIdQuestion(q)

            ' After all saved ids are consumed, currQIdInSaved keeps the last one, so each further
            ' active question is compared against that id.
            If Not trovato Then
                currQIdInSaved = helpArr(indexArray)
            End If


            If IsActiveQuestion(q) Then
                bulkString = bulkString & indexQuesiton & "§"

                ' The saved ids are question positions from SaveSelection, while the current value
                ' comes from GetIdQuestion.
                If indexQuesiton <> currQIdInSaved Then
                    O.SetValue("GD.MSR.valid") = 0
                    O.SetValue("GD.MSR.calc") = 0
                    result = True
                    IsChangedQuestions = result
                    Exit Function
                End If

                indexArray += 1

                If indexArray = helpArr.Length Then
                    trovato = True
                End If
            End If

        Next


        IsChangedQuestions = result

        Exit Function

    End Function

    ''' <summary>
    ''' Builds the same cfg string as SaveSelection and writes it without the trailing "§" as the
    ''' only line of a user-chosen text file; bulkString is built but not written.
    ''' </summary>
    Public Sub DownloadConfig()

        Dim fileWriter As StreamWriter
        Dim saveFileDialog1 As New SaveFileDialog()

        Dim bulkString As String = String.Empty
        Dim cfgString As String = String.Empty
        Dim myFileName As String = String.Empty
        Dim definitiveCfgStringParts As String = String.Empty

        Dim lenCfg As Integer = -1
        Dim curr As Integer = -1

        Dim T1 As String = String.Empty
        Dim T2 As String = String.Empty

        For q = 0 To AllQuestions.CountQuestions - 1
            If IsActiveQuestion(q) Then
                bulkString += q & "§"
                curr = WhichAnswerChecked(q)
                T1 = AllQuestions.QuestionTag(q)
                T2 = AllQuestions.AnswerTag(q, curr)
                If (curr >= 0) Then
                    Dim myAnswer As String = q & "|" & curr & "|" & T1 & "|" & T2
                    cfgString = cfgString & myAnswer & "§"

                End If
            End If
        Next

        ' An empty cfgString gives -1 here, so nothing answered means no dialog is shown.
        lenCfg = cfgString.Length - 1
        If lenCfg < 1 Then
            MsgBox("It's impossible save this config")
            Exit Sub
        End If
        definitiveCfgStringParts = cfgString.Substring(0, lenCfg)

        saveFileDialog1.Filter = "txt files (*.txt)|*.txt"
        saveFileDialog1.FilterIndex = 2
        saveFileDialog1.RestoreDirectory = True

        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            myFileName = saveFileDialog1.FileName

            fileWriter = New StreamWriter(myFileName)
            ' UploadConfig reads only this first line. With a single entry there is no "§", so
            ' that file fails the upload check.
            fileWriter.WriteLine(definitiveCfgStringParts)
            fileWriter.Close()
        End If


        Exit Sub

    End Sub

    ''' <summary>
    ''' Reapplies the answers from the file's first line one entry at a time through CheckAnswerQ
    ''' and Refresh.
    ''' </summary>
    Public Sub UploadConfig()
        Dim OpenFileDialog1 As New OpenFileDialog()
        Dim result As DialogResult
        Dim fileReader As StreamReader
        Dim path As String = ""
        Dim firstLine As String = ""
        Dim cfgArray(-1) As String
        Dim appArray(-1) As String
        Dim Q As Integer = -1
        Dim A As Integer = -1
        Dim T1 As String = String.Empty
        Dim T2 As String = String.Empty

        ' Sets some options.
        OpenFileDialog1.DefaultExt = "txt"
        OpenFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        OpenFileDialog1.Filter = "All files|*.*|Text files|*.txt"
        OpenFileDialog1.Title = "Select file"

        result = OpenFileDialog1.ShowDialog()

        If result = DialogResult.OK Then
            path = OpenFileDialog1.FileName
        End If

        If path = "" Then
            Exit Sub
        End If

        fileReader = New StreamReader(path)

        ' Only the first line is read, and the reader is closed before parsing.
        firstLine = fileReader.ReadLine()
        fileReader.Close()

        ' The line must begin with an entry for question 0 and contain "§", so the file needs at
        ' least two entries.
        If firstLine Is Nothing OrElse (Not firstLine.StartsWith("0|") Or Not firstLine.Contains("|") Or Not firstLine.Contains("§")) Then

            MsgBox("File corrupt or incorrect configuration!", vbCritical, "MSR")
            Exit Sub
        End If


        cfgArray = Split(firstLine, "§")

        For Each estratto As String In cfgArray
            If estratto <> "" Then
                appArray = Split(estratto, "|")
                ' A bad entry aborts the rest of the file, but answers already applied by earlier
                ' entries stay checked.
                Try
                    Q = appArray(0)
                    A = appArray(1)
                    If appArray.Length > 2 Then
                        T1 = appArray(2)
                        T2 = appArray(3)
                    End If
                Catch ex As Exception
                    MsgBox("Something is wrong in upload file")
                    Exit Sub
                End Try
                ' The Carel flag is set from the raw indexes before any tag lookup, as in
                ' PreviousSelection.
                If Q = 1 Then
                    If A = 1 Then
                        lastSelectionIsCarel = True
                    ElseIf A = 2 Then
                        lastSelectionIsCarel = False
                    End If
                End If
                ' When tags are present they replace the numeric indexes, so files stay usable
                ' after questions are reordered.
                If appArray.Length > 2 Then
                    Q = AllQuestions.GetQuestionIdFromTag(T1)
                    A = AllQuestions.GetAnswerIdFromTag(Q, T2)
                End If


                ' Activity is tested after earlier entries have been applied and refreshed;
                ' entries for inactive questions are ignored.
                If IsActiveQuestion(Q) Then
                    AllQuestions.CheckAnswerQ(Q, A)
                    Refresh()
                End If
            End If
        Next
        Exit Sub

    End Sub

End Class
