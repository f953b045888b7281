' Loads a list of questions, each with its answers, from the Questions sheet of a workbook, then
' acts as an index-based front over them. The constructor stores the activation dictionary and
' reads the sheet at once, and every question and answer built is handed that same dictionary.
' Callers address a question by its position in the list; right after loading this equals its IdQ,
' because ids are given in load order starting at 0. Selection, defaults and activation are handed
' on to SingleQuestion, while Refresh, RecheckAnswer, the power-only pass and MSRopts walk the
' whole list.
Imports iscxlsvb6
Public Class Questions

    Public Property QuestionsList As ArrayList
    ''' <summary>
    ''' Flags keyed by variable name. Loading reads a flag for each answer default,
    ''' DisableQuestionForOnlyPower writes flags, and every question and answer built here receives
    ''' this same dictionary.
    ''' </summary>
    Public Property xActivateFields As Dictionary(Of String, Boolean)

    ''' <summary>
    ''' The dictionary must be assigned before UploadAllQuestions runs, because loading reads it for
    ''' answer defaults and passes it to each new question and answer.
    ''' </summary>
    Public Sub New(ByRef _dizionarioActivate As Dictionary(Of String, Boolean))
        QuestionsList = New ArrayList
        xActivateFields = _dizionarioActivate
        UploadAllQuestions()
    End Sub

    ''' <summary>
    ''' The order matters: when changeDefaultAnswer is True, defaults are first reapplied to
    ''' questions the user has not set by hand, and only then are the variables of inactive
    ''' questions disabled.
    ''' </summary>
    Public Sub Refresh(changeDefaultAnswer As Boolean)
        If changeDefaultAnswer = True Then
            For i = 0 To QuestionsList.Count - 1
                If Not IsManualChecked(i) Then
                    SetDefaultAnswer(i)
                End If
            Next
        End If
        ' This loop ends at Count - 2, so the last question in the list is not visited by the
        ' disabling pass.
        For i = 0 To QuestionsList.Count - 2
            If Not IsActiveQuestion(i) Then
                DisableVarNotActive(i)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Each question block is a header row followed by answer rows, which run until a row whose
    ''' column 3 is empty. Columns 12 to 16 hold the texts for language indexes 1 to 5, and column 3
    ''' holds index 0.
    ''' </summary>
    Public Sub UploadAllQuestions()

        Dim xls As New CXls
        xls.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\NewMSR.xlsx", "Questions")

        Dim counter As Integer = 0
        For j = 2 To xls.LastRow

            ' A row starts a question when column 1 holds a value. Row 2 is also accepted when
            ' that cell compares equal to 0, so the first question may have a zero in its first
            ' column.
            If xls.CellIndex(j, 1) <> Nothing Or (xls.CellIndex(j, 1) = 0 And j = 2) Then
                Dim mQ As New SingleQuestion(xActivateFields)
                mQ.Qtext(0) = xls.CellIndex(j, 3)
                mQ.Qtext(1) = xls.CellIndex(j, 12)
                mQ.Qtext(2) = xls.CellIndex(j, 13)
                mQ.Qtext(3) = xls.CellIndex(j, 14)
                mQ.Qtext(4) = xls.CellIndex(j, 15)
                mQ.Qtext(5) = xls.CellIndex(j, 16)
                ' Question ids are consecutive from 0 in load order, which keeps IdQ equal to the
                ' list index used by every accessor below.
                mQ.IdQ = counter
                If xls.CellIndex(j, 4) <> Nothing Then
                    mQ.sBoolVariable = xls.CellIndex(j, 4)
                End If
                If xls.CellIndex(j, 5) <> Nothing Then
                    mQ.bVarActivate.Add(xls.CellIndex(j, 5))
                End If
                If xls.CellIndex(j, 6) <> Nothing Then
                    mQ.bVarActivate.Add(xls.CellIndex(j, 6))
                End If
                If xls.CellIndex(j, 9) <> Nothing Then
                    mQ.sError2 = xls.CellIndex(j, 9)
                End If
                If xls.CellIndex(j, 17) <> Nothing Then
                    ' Column 17 is a comma-separated list of whole numbers, for example "1,3" adds
                    ' levels 1 and 3. CInt throws on a piece that is not numeric.
                    Dim xStringS As String = xls.CellIndex(j, 17)
                    Dim xS() As String = Split(xStringS, ",")
                    For i = 0 To xS.Count - 1
                        mQ.AddLevelsAccess(CInt(xS(i)))
                    Next
                End If

                If xls.CellIndex(j, 25) <> Nothing Then
                    mQ.tag = xls.CellIndex(j, 25)
                End If

                If xls.CellIndex(j, 26) <> Nothing Then
                    mQ.oldID = xls.CellIndex(j, 26)
                End If

                If xls.CellIndex(j, 28) <> Nothing Then
                    ' Any value in column 28 sets the flag; DisableQuestionForOnlyPower reads it.
                    mQ.activeForOnlyPower = True
                End If
                Dim indexAnswer As Integer = 0
                ' j is moved past the header by hand. When the answer loop ends, j sits on the
                ' first row with an empty column 3, and the For's Next then steps over that row,
                ' so it is never tested as a question header.
                j = j + 1
                Do While xls.CellIndex(j, 3) <> Nothing
                    Dim mA As New Answer(xActivateFields)

                    mA.Atext(0) = xls.CellIndex(j, 3)
                    mA.Atext(1) = xls.CellIndex(j, 12)
                    mA.Atext(2) = xls.CellIndex(j, 13)
                    mA.Atext(3) = xls.CellIndex(j, 14)
                    mA.Atext(4) = xls.CellIndex(j, 15)
                    mA.Atext(5) = xls.CellIndex(j, 16)
                    mA.IdA = indexAnswer

                    If xls.CellIndex(j, 4) <> Nothing Then
                        mA.sBoolVariable = xls.CellIndex(j, 4)
                    End If
                    If xls.CellIndex(j, 5) <> Nothing Then
                        mA.bVarActivate.Add(xls.CellIndex(j, 5))
                    End If
                    If xls.CellIndex(j, 6) <> Nothing Then
                        mA.bVarActivate.Add(xls.CellIndex(j, 6))
                    End If

                    If xls.CellIndex(j, 7) <> Nothing Then
                        mA.sDefault = xls.CellIndex(j, 7)
                        ' The value in column 7 must be a key of the dictionary, because the
                        ' Dictionary indexer throws KeyNotFoundException for a missing key. The
                        ' answer starts checked only when that flag is True.
                        If xActivateFields(mA.sDefault) = True Then
                            mA.checked = True
                        End If
                        mA.SetBoolVar()
                    End If

                    If xls.CellIndex(j, 8) <> Nothing Then
                        mA.sError = xls.CellIndex(j, 8)
                    End If
                    If xls.CellIndex(j, 9) <> Nothing Then
                        mA.sError2 = xls.CellIndex(j, 9)
                    End If

                    ' Up to three error messages are collected, from columns 10, 42 and 43, in
                    ' that order.
                    If xls.CellIndex(j, 10) <> Nothing Then
                        mA.messageErrorVector.Add(xls.CellIndex(j, 10))
                    End If
                    If xls.CellIndex(j, 42) <> Nothing Then
                        mA.messageErrorVector.Add(xls.CellIndex(j, 42))
                    End If
                    If xls.CellIndex(j, 43) <> Nothing Then
                        mA.messageErrorVector.Add(xls.CellIndex(j, 43))
                    End If
                    If xls.CellIndex(j, 17) <> Nothing Then
                        Dim xStringS As String = xls.CellIndex(j, 17)
                        Dim xS() As String = Split(xStringS, ",")
                        For i = 0 To xS.Count - 1
                            mA.AddLevelAccess(CInt(xS(i)))
                        Next
                    End If

                    If xls.CellIndex(j, 25) <> Nothing Then
                        mA.tag = xls.CellIndex(j, 25)
                    End If

                    If xls.CellIndex(j, 26) <> Nothing Then
                        mA.oldID = xls.CellIndex(j, 26)
                    End If

                    ' Answer ids restart at 0 for each question and follow the order of the rows.
                    mQ.UploadAnswer(mA)
                    indexAnswer = indexAnswer + 1
                    j = j + 1
                Loop

                QuestionsList.Add(mQ)
                counter = counter + 1
            End If
        Next
        xls.CloseSheet()
    End Sub

    Public Function GetQuestion(_idQ As Integer) As SingleQuestion
        Return QuestionsList(_idQ)
    End Function

    Public Function GetIdQuestion(_idQ As Integer) As Integer
        Return QuestionsList(_idQ).idQ
    End Function

    Public Function CountQuestions() As Integer
        Return QuestionsList.Count
    End Function

    Public Function CountAnswerQ(_idQ As Integer) As Integer
        Return QuestionsList(_idQ).countAnswer
    End Function

    Public Function GetQuestionText(_idQ As Integer) As String
        ' The language index selects one of the six texts read from columns 3 and 12 to 16.
        Return QuestionsList(_idQ).Qtext(SistemaAircalc.idLanguage)
    End Function

    Public Function GetAnswerText(_idQ As Integer, _idA As Integer) As String
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        Dim Atext As String = _Q.GetIdAnswerText(_idA)
        Return Atext
    End Function

    Public Function GetAnswerVarAct(_idQ As Integer, _idA As Integer) As ArrayList
        Return QuestionsList(_idQ).GetAnswerVarActivate(_idA)
    End Function

    Public Function GetQuestionVarAct(_idQ As Integer) As ArrayList
        Return QuestionsList(_idQ).bVarActivate
    End Function

    Public Sub AddQuestion(_question As SingleQuestion)

        ' The question is appended as is and its IdQ is left unchanged, so it lines up with its
        ' list position only if the caller set it that way.
        QuestionsList.Add(_question)

    End Sub

    Public Sub CheckAnswerQ(_idQ As Integer, _idA As Integer)
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        _Q.CheckAnswer(_idA)
        ' The question is marked checked after the answer is selected, so IsCheckedQ reports True
        ' from then on.
        _Q.checked = True
    End Sub

    Public Function IsCheckedQ(_idQ As Integer) As Boolean
        Dim val As Boolean = False
        If QuestionsList(_idQ).IsCheckedQuestion Then
            val = True
        End If
        Return val
    End Function

    Public Function WhichAnswer(_idQ As Integer) As Integer
        Dim val As Integer = -1
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        val = _Q.WhichAnswerIsChecked
        Return val
    End Function

    Public Function IsCheckedAnswerQ(_idQ As Integer, _idA As Integer) As Boolean
        Dim val As Boolean = False
        If QuestionsList(_idQ).isCheckedAnswer(_idA) Then
            val = True
        End If

        Return val
    End Function

    ''' <summary>
    ''' Selection is reapplied only to active questions that already have a checked answer;
    ''' WhichAnswerIsChecked returns -1 when none is checked. Like Refresh, this loop stops before
    ''' the last question.
    ''' </summary>
    Public Sub RecheckAnswer()
        For i = 0 To QuestionsList.Count - 2
            Dim _q As SingleQuestion = QuestionsList(i)
            If _q.IsActiveQuestion Then
                Dim indexAnswer As Integer = _q.WhichAnswerIsChecked
                If indexAnswer <> -1 Then
                    _q.CheckAnswer(indexAnswer)
                End If
            End If
        Next
    End Sub

    Public Sub Clear()
        QuestionsList.Clear()
    End Sub

    Public Function GetAnswerCodeQ(_idQ As Integer, _idA As Integer) As String
        Dim val As String = String.Empty

        val = QuestionsList(_idQ).GetAnswerCode(_idA)

        Return val
    End Function

    Public Function AnswerError(_idQ As Integer, _idA As Integer) As String
        Dim val As String = String.Empty

        val = QuestionsList(_idQ).AnswerErrorQ(_idA)

        Return val
    End Function

    Public Function AnswerIsVisible(_idQ As Integer, _idA As Integer) As Boolean
        Dim val As Boolean = False

        val = QuestionsList(_idQ).AnswerIsVisibleQ(_idA)

        Return val
    End Function

    Public Function QuestionHasError(_idQ As Integer) As Boolean
        Dim val As Boolean = False
        val = QuestionsList(_idQ).QuestionHasError
        Return val
    End Function

    Public Function WhichDefaultAnswer(_idQ As Integer) As Integer
        Dim val As Integer = -1
        val = QuestionsList(_idQ).WhichDefaultAnswer
        Return val
    End Function

    Public Sub ManualCheck(_idQ As Integer)
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        _Q.ManualCheckQ()
    End Sub

    Public Sub UncheckAllAnswers(_idQ As Integer)
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        _Q.UncheckAllAnswers()
    End Sub

    Public Function IsManualChecked(_idQ As Integer) As Boolean
        Return QuestionsList(_idQ).IsManualChecked
    End Function

    Public Sub SetDefaultAnswer(_idQ As Integer)
        QuestionsList(_idQ).SetDefaultAnswer()
    End Sub

    Public Function IndexOfDefaultAnswer(_idQ As Integer) As Integer
        Dim val As Integer = -1
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        val = _Q.IndexOfDefaultAnswer
        Return val
    End Function

    Public Function IsActiveQuestion(_idQ As Integer) As Boolean
        Dim val As Boolean = False
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        val = _Q.IsActiveQuestion
        Return val
    End Function

    Public Function ActiveAnswerText(_idQ As Integer) As String
        Return QuestionsList(_idQ).ActiveAnswerText
    End Function

    Public Sub AddCodeOutput(_array As ArrayList, _idQ As Integer, _idA As Integer)
        QuestionsList(_idQ).AddCodeOutput(_array, _idA)
    End Sub

    Public Function ListAnswerParts(_idQ As Integer, _idA As Integer) As ArrayList
        Dim val As ArrayList
        val = QuestionsList(_idQ).ListAnswerParts(_idA)
        Return val
    End Function

    Public Sub DisableVarNotActive(_idQ As Integer)
        Dim _Q As SingleQuestion = QuestionsList(_idQ)
        _Q.DisableVarNotActive()
    End Sub

    ''' <summary>
    ''' A fixed header is followed by one fragment for each active question, in list order. Each
    ''' question's MsrOpts(i) returns its fragment in element 0 and the next running value of i in
    ''' element 1, which is passed on to the next active question.
    ''' </summary>
    Public Function MSRopts() As String

        Dim val As String = "ID;s|Srt;I|Ref;S|Tp;S|Sel;I|Qta;D|Meh;S|Txt;S|Inf;S|LKey;S§"
        Dim i As Integer = 1
        Dim count As Integer = 0
        For Each __q As SingleQuestion In QuestionsList
            If __q.IsActiveQuestion Then
                val += __q.MsrOpts(i)(0)
                i = __q.MsrOpts(i)(1)
                count = count + 1
            End If
        Next
        ' Drops the last character of the assembled string. With no active questions, this removes
        ' the trailing "§" of the header.
        val = val.Substring(0, val.Length - 1)

        Return val

    End Function

    ''' <summary>
    ''' For every question without the power-only flag, each of its activation variables is set to
    ''' False in the shared dictionary. Setting a key through the indexer adds it if it is missing.
    ''' </summary>
    Public Sub DisableQuestionForOnlyPower()
        For Each q As SingleQuestion In QuestionsList
            If q.activeForOnlyPower = False Then

                For i = 0 To q.bVarActivate.Count - 1
                    xActivateFields(q.bVarActivate(i)) = False
                Next

            End If
        Next
    End Sub

    Public Sub ActivateQuestionForOnlyPower()

    End Sub

    ''' <summary>
    ''' Returns False at the first active question that has no answer; inactive questions are
    ''' ignored, so an empty list gives True.
    ''' </summary>
    Public Function AllQuestionHaveAnswer() As Boolean
        Dim val = True
        For Each q As SingleQuestion In QuestionsList
            If q.IsActiveQuestion Then
                If q.QuestionHaveAnswer() = False Then
                    val = False
                    Return val
                End If
            End If
        Next
        Return val
    End Function

    Public Function WhichQuestionNotHaveAnswer() As ArrayList
        Dim val As New ArrayList
        For Each q As SingleQuestion In QuestionsList
            If q.IsActiveQuestion Then
                If q.QuestionHaveAnswer() = False Then
                    ' Each reported item is the first six characters of the index-0 question text.
                    ' Substring throws if that text is shorter than six characters.
                    val.Add(q.Qtext(0).Substring(0, 6))
                End If
            End If
        Next
        Return val
    End Function

    Public Function AnswerTag(_idQ As Integer, _idA As Integer) As String
        Dim _q As SingleQuestion = QuestionsList(_idQ)
        Return _q.AnswerTag(_idA)
    End Function

    Public Function QuestionTag(_idQ As Integer) As String


        Dim _q As SingleQuestion = QuestionsList(_idQ)
        ' The list index is passed on as the question's own argument.
        Return _q.QuestionTag(_idQ)

    End Function

    Public Function GetAnswerIdFromTag(_idQ As Integer, _tag As String) As Integer
        Dim val As Integer = -1
        Dim _q As SingleQuestion = QuestionsList(_idQ)
        val = _q.GetAnswerIdFromTag(_tag)
        Return val
    End Function

    ''' <summary>
    ''' Returns the IdQ of the first question, in list order, whose tag equals the given tag, or -1
    ''' when none matches. With no As clause the function returns Object.
    ''' </summary>
    Public Function GetQuestionIdFromTag(_tag As String)
        Dim val As Integer = -1


        For i = 0 To QuestionsList.Count - 1
            Dim _Q As SingleQuestion = QuestionsList(i)
            If _Q.QuestionTag(i) = _tag Then
                val = _Q.idQ
                Exit For
            End If
        Next

        Return val
    End Function

End Class
