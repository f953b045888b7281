''' <summary>
''' Models one question: its answers sit in AnswerList, and a dictionary of named boolean flags
''' (xActivateFields), shared by reference with the caller, drives which answers and questions
''' count. CheckAnswer marks one answer checked, unchecks the rest and calls SetBoolVar on them.
''' WhichAnswerIsChecked and IsActiveQuestion later read the same dictionary to decide whether the
''' selection and the question still apply. MsrOpts turns the question and its checked answer into
''' pipe-separated records through MiniString, each ended by "§". Answers are addressed by
''' zero-based position in AnswerList throughout.
''' </summary>
Public Class SingleQuestion
    Public Property IdQ As Integer = 0
    ''' <summary>
    ''' Six text slots, one per language; callers pick one with idLanguage.
    ''' </summary>
    Public Property Qtext() As String() = {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}
    Public Property bVarActivate As New Collections.ArrayList
    Public Property AnswerList As New Collections.ArrayList
    Public Property checked As Boolean = False
    Public Property sBoolVariable As String = String.Empty
    Public Property sError2 As String = String.Empty
    ''' <summary>
    ''' Keys are read without a presence check, so every name found in bVarActivate or an answer's
    ''' sDefault must exist here, or the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Property xActivateFields As Generic.Dictionary(Of String, Boolean)
    Public Property manualCheck As Boolean
    Public Property aLevelUserAccess As New Collections.ArrayList
    Public Property oldID As String = String.Empty
    Public Property activeForOnlyPower As Boolean = False
    Public Property tag As String = String.Empty

    ''' <summary>
    ''' Only the flag dictionary is set; the lists keep their empty defaults.
    ''' </summary>
    Public Sub New(ByRef _dizionarioActivate As Generic.Dictionary(Of String, Boolean))
        xActivateFields = _dizionarioActivate
    End Sub

    ''' <summary>
    ''' The dictionary is stored as the same instance the caller holds, so flag changes made through
    ''' any question are seen by all. AnswerList always starts empty and is filled later through
    ''' UploadAnswer.
    ''' </summary>
    Public Sub New(ByVal _idQ As Integer, _Qtext As String(), _bVarActivate As Collections.ArrayList, _cCheck As Boolean, _sString As String, _code As String, ByRef _dizionarioActivate As Generic.Dictionary(Of String, Boolean))

        IdQ = _idQ
        Qtext = _Qtext
        'Devo sia ridichiarare l'arraylist, sia fare una for perchè se faccio semplicemente = me lo rimetti nella stessa locazione.
        '. lo stesso vale per AnswerList
        bVarActivate = New Collections.ArrayList
        For i = 0 To _bVarActivate.Count - 1
            bVarActivate.Add(_bVarActivate(i))
        Next
        AnswerList = New Collections.ArrayList
        checked = _cCheck
        sBoolVariable = _sString
        xActivateFields = _dizionarioActivate
        sError2 = _code
    End Sub



    Public Sub UploadAnswer(ByVal _ans As Answer)

        AnswerList.Add(_ans)

    End Sub
    Public Function CountAnswer() As Integer

        Return AnswerList.Count

    End Function

    Public Function GetIdAnswerText(_idA As Integer) As String

        ' Indexes past the end give an empty string, but a negative index is not caught here and
        ' must be avoided by the caller.
        If _idA > AnswerList.Count - 1 Then Return ""
        Return AnswerList(_idA).Atext(idLanguage)

    End Function

    Public Function GetAnswerVarActivate(_idA As Integer) As Collections.ArrayList

        Return AnswerList(_idA).bVarActivate

    End Function

    Public Sub CheckAnswer(_idA As Integer)

        'Questa function seta come true la possibilità di aprire su true una variabile, la functionSetBoolVar() controlla infatti se devo aprire o meno la variabile con dentro le conditions

        If _idA > AnswerList.Count - 1 Then Return
        ' The chosen answer's variable name decides which siblings still get SetBoolVar below.
        Dim xString As String = AnswerList(_idA).sBoolVariable
        ' Answers sharing the chosen answer's sBoolVariable are unchecked without calling
        ' SetBoolVar, so only the chosen one acts on that variable. Example: answers 0 and 1 use
        ' "A" and answer 2 uses "B". CheckAnswer(0) calls SetBoolVar on 0 and 2 but not on 1.
        For i = 0 To AnswerList.Count - 1
            If i = _idA Then
                AnswerList(i).checked = True
                AnswerList(i).SetBoolVar()
            Else
                AnswerList(i).checked = False
                If xString <> AnswerList(i).sBoolVariable Then AnswerList(i).SetBoolVar()
            End If
        Next

    End Sub

    Public Function IsCheckedQuestion() As Boolean

        Dim value As Boolean = False

        For i = 0 To AnswerList.Count - 1
            If AnswerList(i).checked Then value = True
        Next
        Return value

    End Function

    ''' <summary>
    ''' Returns the checked answer's index only if one or two of its activation flags are true. For
    ''' a checked answer with zero or more than two names, no case matches. Example: answer 1 is
    ''' checked and its single flag is false. Value becomes 1, activeQuestion stays false, and the
    ''' method returns -1.
    ''' </summary>
    Public Function WhichAnswerIsChecked() As Integer

        Dim value As Integer = -1
        Dim activeQuestion As Boolean = False
        For i = 0 To AnswerList.Count - 1
            Dim MyAnswer As Answer = AnswerList(i)
            If MyAnswer.checked Then
                value = i
                Select Case MyAnswer.bVarActivate.Count
                    Case = 1
                        If xActivateFields(MyAnswer.bVarActivate(0)) = True Then
                            activeQuestion = True
                            Exit For
                        End If
                    Case = 2
                        If xActivateFields(MyAnswer.bVarActivate(0)) = True _
                        Or xActivateFields(MyAnswer.bVarActivate(1)) = True Then
                            activeQuestion = True
                            Exit For
                        End If
                End Select
            End If
        Next

        ' As a side effect, every answer is unchecked whenever -1 is returned, so a caller that
        ' reads the selection afterwards sees none.
        If Not activeQuestion Then
            'Questo codice l'ho messo perchè se vado indietro la risposta precedentemente data non mi viene considerata
            ' (serviva in una domanda TEST)
            For i = 0 To AnswerList.Count - 1
                Dim MyAnswer As Answer = AnswerList(i)
                MyAnswer.checked = False
            Next
            Return -1
        End If

        Return value

    End Function


    Public Function WhichDefaultAnswer() As Integer

        Dim value As Integer = -1
        For i = 0 To AnswerList.Count - 1
            ' No early exit, so the last answer with DefaultAnswer set wins.
            If AnswerList(i).DefaultAnswer Then value = i
        Next

        Return value

    End Function

    Public Function IsCheckedAnswer(_idA As Integer) As Boolean

        Dim value As Boolean = False
        If AnswerList(_idA).checked Then value = True
        Return value

    End Function

    Public Function GetAnswerCode(_idA As Integer) As String

        Dim value As String = String.Empty
        ' A negative index, such as -1 from WhichAnswerIsChecked, yields an empty code instead of
        ' throwing.
        If _idA >= 0 Then value = AnswerList(_idA).sCode
        Return value

    End Function

    Public Function AnswerErrorQ(_ida As Integer) As String

        Dim value As String = String.Empty
        value = AnswerList(_ida).AnswerError

        Return value
    End Function

    Public Function AnswerIsVisibleQ(_idA As Integer) As Boolean

        Dim value As Boolean = False
        value = AnswerList(_idA).AnswerIsVisible

        Return value
    End Function


    Public Function QuestionHasError() As Boolean

        Dim value As Boolean = False
        For i = 0 To AnswerList.Count - 1
            ' Stops at the first answer with a non-empty AnswerError.
            If AnswerList(i).AnswerError <> String.Empty Then value = True : Return value
        Next

        Return value

    End Function

    Public Sub ManualCheckQ()

        Me.manualCheck = True
    End Sub

    Public Sub UncheckAllAnswers()

        For i = 0 To AnswerList.Count - 1
            Dim MyAnswer As Answer = AnswerList(i)
            MyAnswer.checked = False
        Next

    End Sub

    Public Function IsManualChecked() As Boolean

        Return manualCheck

    End Function

    Public Sub SetDefaultAnswer()

        For i = 0 To AnswerList.Count - 1
            ' Each answer whose sDefault flag is true gets CheckAnswer in turn. Since CheckAnswer
            ' unchecks the others, the last such answer ends up checked.
            If xActivateFields(AnswerList(i).sDefault) Then CheckAnswer(i)
        Next

    End Sub

    Public Function IsActiveQuestion() As Boolean
        Dim value As Boolean = False
        Dim hideQ As Boolean = False
        ' The question is hidden unless at least one answer is visible.
        For i = 0 To AnswerList.Count - 1
            Dim MyAnswer As Answer = AnswerList(i)
            If MyAnswer.AnswerIsVisible Then hideQ = True
        Next
        If Not hideQ Then Return False
        ' A question needs one or two activation flags, at least one true, and an entry in
        ' aLevelUserAccess equal to userLevel. With zero or more than two names it is never
        ' active.
        Select Case bVarActivate.Count
            Case = 1
                If xActivateFields(bVarActivate(0)) = True Then
                    For kk = 0 To aLevelUserAccess.Count - 1
                        If userLevel = aLevelUserAccess(kk) Then
                            value = True
                            Exit For
                        End If
                    Next
                End If
            Case = 2
                If xActivateFields(bVarActivate(0)) = True _
                Or xActivateFields(bVarActivate(1)) = True Then
                    For kk = 0 To aLevelUserAccess.Count - 1
                        If userLevel = aLevelUserAccess(kk) Then
                            value = True
                            Exit For
                        End If
                    Next
                End If
        End Select
        Return value
    End Function


    Public Function ActiveAnswerText() As String

        Dim value As String = String.Empty
        ' No exit on a match, so the text of the last checked answer in idLanguage is returned.
        For i = 0 To AnswerList.Count - 1

            If AnswerList(i).checked Then
                value = AnswerList(i).Atext(idLanguage)
            End If

        Next

        Return value

    End Function

    Public Sub AddLevelsAccess(_livelliUsers As String)

        aLevelUserAccess.Add(_livelliUsers)

    End Sub

    Public Sub AddCodeOutput(ByVal _array As Collections.ArrayList, _idA As Integer)

        AnswerList(_idA).AddCodeOutput(_array)

    End Sub

    Public Function ListAnswerParts(_idA As Integer) As Collections.ArrayList

        Return AnswerList(_idA).ListAnswerParts
    End Function

    Public Sub DisableVarNotActive()

        ' Every answer's flag in the shared dictionary is set to false, and the manual-check mark
        ' is cleared.
        For Each ans As Answer In AnswerList
            Me.xActivateFields(ans.sBoolVariable) = False
        Next
        Me.manualCheck = False

    End Sub

    ''' <summary>
    ''' Returns the joined records in value(0) and the next sort counter in value(1). Example: with
    ''' _count 5 and an answer checked, the question record gets srt 5 and the answer gets 6. The
    ''' array then returns 7. With no answer, a placeholder with id 999 also gets srt 5, and 6 is
    ''' returned.
    ''' </summary>
    Public Function MsrOpts(_count As Integer) As String()

        Dim value As String() = {"", ""}
        Dim sMsrOpts As String = String.Empty
        ' One MiniString is reused for every record, so its fields not passed to MSRopts keep
        ' their earlier values.
        Dim miniStr As New MiniString


        sMsrOpts = miniStr.MSRopts(Me.IdQ, _count, "", "T", 0, Me.Qtext(idLanguage)) & "§"

        ' WhichAnswerIsChecked may uncheck every answer as a side effect, so it is called before
        ' reading any selection.
        Dim right_a As Integer = Me.WhichAnswerIsChecked

        If right_a = -1 Then

            sMsrOpts &= miniStr.MSRopts(999, _count, "", "O", 0, "Nessuna risposta alla domanda: " & Me.IdQ) & "§"

        Else
            Dim ans As Answer = AnswerList(right_a)
            _count += 1
            ' The answer text is always taken from index 0, not idLanguage.
            sMsrOpts &= miniStr.MSRopts(ans.IdA, _count, "", "O", 1, ans.Atext(0)) & "§"

        End If

        _count += 1

        value(0) = sMsrOpts
        value(1) = _count
        Return value

    End Function

    Public Function SetOldAnswer(_oldIdA As String) As Boolean
        Dim value As Boolean = False
        ' Every answer with a matching oldID is checked in turn, so the last match stays checked.
        For i = 0 To AnswerList.Count - 1
            Dim oAns As Answer = AnswerList(i)
            If oAns.oldID = _oldIdA Then
                Me.CheckAnswer(i)
                value = True
            End If
        Next
        Return value
    End Function

    Public Function QuestionHaveAnswer() As Boolean
        Dim value As Boolean = False
        For Each Answer As Answer In AnswerList
            ' An answer counts only if it is checked and has an empty AnswerError.
            If Answer.checked And Answer.AnswerError = String.Empty Then value = True
        Next
        Return value
    End Function


    Public Function IndexOfDefaultAnswer() As Integer
        Dim value As Integer = -1
        For i = 0 To AnswerList.Count - 1
            If xActivateFields(AnswerList(i).sDefault) Then value = i
        Next
        Return value
    End Function


    Public Function AnswerTag(_idA As Integer) As String
        Dim value As String = String.Empty
        If _idA > AnswerList.Count - 1 Or _idA < 0 Then Return value
        Dim ans As Answer = AnswerList(_idA)
        Dim atag = ans.AnswerTag
        value = atag
        Return value
    End Function

    ''' <summary>
    ''' The argument is ignored; the question's own tag is returned.
    ''' </summary>
    Public Function QuestionTag(_idQ As Integer) As String
        Return tag
    End Function

    Public Function GetAnswerIdFromTag(_tag As String) As Integer
        Dim value As Integer = -1
        For i As Integer = 0 To AnswerList.Count - 1
            Dim ans As Answer = AnswerList(i)
            ' The first answer with a matching tag wins; -1 means none matched.
            If ans.tag = _tag Then
                value = i
                Exit For
            End If
        Next
        Return value
    End Function


End Class
''' <summary>
''' Holds the ten fields of one record, written out in a fixed order by MSRopts.
''' </summary>
Public Class MiniString
    Public Property ID As String = String.Empty
    Public Property srt As Integer = 0
    Public Property ref As String = String.Empty
    Public Property tp As String = String.Empty
    Public Property selected As Integer = 0
    Public Property qta As Integer = 0
    Public Property meh As String = String.Empty
    Public Property txt As String = String.Empty
    Public Property inf As String = String.Empty
    Public Property Lkey As String = String.Empty

    ''' <summary>
    ''' Joins the ten fields with no separator.
    ''' </summary>
    Public Function MSRopts() As String

        Dim value As String = String.Empty
        value = ID & srt & ref & tp & selected & qta & meh & txt & inf & Lkey
        Return value
    End Function

    ''' <summary>
    ''' Overwrites six fields and reuses qta, meh, inf and Lkey as currently set, then joins all ten
    ''' with nine pipes. Example: MSRopts(7, 3, "", "T", 0, "Ciao") on a fresh instance gives
    ''' "7|3||T|0|0||Ciao||".
    ''' </summary>
    Public Function MSRopts(_id As String, _srt As Integer, _ref As String, _tp As String, _selected As Integer, _txt As String) As String

        Dim value As String = String.Empty
        ID = _id
        srt = _srt
        ref = _ref
        tp = _tp
        selected = _selected
        txt = _txt
        value = ID & "|" & srt & "|" & ref & "|" & tp & "|" & selected & "|" & qta & "|" & meh & "|" & txt & "|" & inf & "|" & Lkey
        Return value
    End Function

End Class
