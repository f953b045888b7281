' Rebuilds a previous questionnaire selection from a stored option string and applies it to the
' questions in AllQuestions. It also exposes thin pass-through accessors to AllQuestions.
' RecoverRg2Rg4Selection works in three passes. It first parses the string from O into (code,
' answer ID) pairs. It then scans the first pairs for two answer IDs that trigger CheckAnswer(0,
' 0). Finally it walks every question and checks an answer index chosen from each pair's answer
' ID. Only questions already in AllQuestions when the method runs are updated, and
' lastSelectionIsCarel plus the xActivateFields flags are shared with the rest of the class.
Partial Public Class MyMSR

    ''' <summary>
    ''' Does nothing but show a message when the stored options are empty. Otherwise it changes
    ''' checked answers on existing questions and never adds or removes questions.
    ''' </summary>
    Public Sub RecoverRg2Rg4Selection()
        ' Each entry is a two-element String array: slot 0 is the six-character code taken from an
        ' opening "T" record, and slot 1 is field 0 of the closing "O" record.
        Dim xRows As ArrayList = New ArrayList()
        ' True while searching for an opening "T" record, and False while holding a code and
        ' waiting for the "O" record that closes the pair.
        Dim xSaltaPrimo As Boolean = True
        ' Only slot 0 is used; it keeps the pending code across loop iterations until a closing
        ' record arrives.
        Dim xPrevRow As String() = New String() {"", ""}


        Dim msrOpts As String = O.GetValue("GD.MSR.opts")

        If msrOpts = String.Empty Or msrOpts = "" Then
            MsgBox("RG2/RG4 options not found!")
            Exit Sub
        End If

        ' Records are separated by "§" and fields by "|". Element 0 is never read because the loop
        ' starts at 1.
        Dim myMSRArr As String() = Split(msrOpts, "§")

        For i As Integer = 1 To myMSRArr.Length - 1
            ' A new array is made on every iteration, so each row added to xRows is its own array;
            ' reusing one array would leave every entry showing the last pair written.
            Dim xCurrRow As String() = New String() {"", ""}

            Dim xPrev As String() = Split(myMSRArr(i), "|")
            ' One-record lookahead. For the last record there is no next one, so an empty row
            ' stands in for it. With 5 elements (0..4), i runs 1, 2, 3, 4.
            Dim xNext As String() = If(i + 1 < myMSRArr.Length, Split(myMSRArr(i + 1), "|"), New String() {"", "", "", ""})

            ' A pair opens only on a "T" record immediately followed by an "O" record. The empty
            ' lookahead for the last record has "" in field 3, so a trailing "T" never opens one.
            If xSaltaPrimo = True Then
                If xPrev(3) = "T" And xNext(3) = "O" Then
                    If Not (xPrev(7) = String.Empty) Then
                        ' Example: if field 7 is "ABCDEF123", the stored code is "ABCDEF".
                        xPrevRow(0) = xPrev(7).Substring(0, 6)
                        xSaltaPrimo = False
                    End If
                End If
            Else

                Dim x As String = xPrev(3)
                Dim y As String = xPrev(4)

                ' While a code is pending, "T" records are ignored, and "O" records whose field 4
                ' is not numerically 1 are skipped. The pending code therefore pairs with the
                ' first later "O" record carrying 1, even across other records.
                If xPrev(3) = "O" And CDbl(xPrev(4)) = 1 Then
                    xCurrRow(0) = xPrevRow(0)
                    xCurrRow(1) = xPrev(0)
                    xRows.Add(xCurrRow)
                    xSaltaPrimo = True
                End If
            End If

            If i = myMSRArr.Length - 1 Then Exit For
        Next

        ' Reads at most the first five pairs.
        For j As Integer = 0 To Math.Min(4, xRows.Count - 1)

            ' With no pairs the loop bound is 0 To -1 and nothing runs.
            Dim xLastAnswerId As String = xRows(j)(1)

            If xLastAnswerId = "Id0090-Opz2" Or xLastAnswerId = "Id0091-Opz3" Then
                ' Runs once per matching pair, so two matches among the first five pairs call it
                ' twice.
                CheckAnswer(0, 0)
            End If
        Next

        ' Outer loop over questions, inner loop over pairs in stored order. An Exit For ends the
        ' scan for the current question only.
        For qI As Integer = 0 To AllQuestions.CountQuestions() - 1
            Dim tSingleQuestion As SingleQuestion = AllQuestions.QuestionsList(qI)
            Dim _updated As Boolean = False
            Dim _isonenter As Boolean = False
            Dim _lastvalue As String = String.Empty
            Dim _nolastvalue As Boolean = False


            For i As Integer = 0 To xRows.Count - 1
                Dim xOldID As String = xRows(i)(0)
                Dim xNewID As String = xRows(i)(1)

                'MSR HO elencato solo le risposte con campi da compilare a DISPLAY
                'i nid eliminati non sono nell'elenco e quindi nella Structure e li escludo
                If tSingleQuestion.oldID.Substring(0, 1) = "I" Then
                    ' Questions whose oldID starts with "I" match on the code in slot 0. The
                    ' Continue For makes them skip the Nid branches below, so a non-matching row
                    ' is simply passed over.
                    If tSingleQuestion.oldID = xOldID Then
                        _updated = tSingleQuestion.SetOldAnswer(xNewID)

                        If _updated = False And xNewID = "Id0297-Opz2" Then
                            'Suggerisce cogenerazione ma con questo flusso non finisce mai qui perche prima già si è visto MSR o non visto.
                            'se non è commercialmente disponibile la carel non viene mai attivata e non si entra qui
                        End If

                        If xNewID = "Id0090-Opz2" Then
                            ' This is the only place in the method that touches
                            ' lastSelectionIsCarel, and it only ever clears it.
                            lastSelectionIsCarel = False
                        End If

                        Exit For
                    Else
                        Continue For
                    End If
                End If


                ' From here the code in slot 0 is ignored, and the question's oldID selects a
                ' table of answer IDs. Branches that check a default index do so on every row
                ' before testing. With rows but no match, the default is left checked; with zero
                ' rows, nothing is checked.
                If tSingleQuestion.oldID = "Nid1" Then '' Prima Question della serie di liste a Cascata verso il basso

                    tSingleQuestion.CheckAnswer(0)

                    ' Example for Nid1: a row with "Id0162-Opz1" checks index 0 and then index 1,
                    ' and stops the scan.
                    If xNewID = "Id0162-Opz1" Then ' Fornitura in Media o Alta Tensione (MT-AT): ...? Id0162-Opz2
                        tSingleQuestion.CheckAnswer(1)  '' CheckID Media tesnione si
                        Exit For 'esci da for e vai alla prossima 
                    End If
                ElseIf tSingleQuestion.oldID = "Nid2" Then
                    ' Applied only when the bCarel flag is active. Unlike the other branches, it
                    ' passes the answer ID itself to SetOldAnswer rather than an index.
                    If xActivateFields("bCarel") Then
                        If xNewID = "Id1856-Opz1" Or
                                       xNewID = "Id1857-Opz2" Or
                                       xNewID = "Id1858-Opz3" Or
                                       xNewID = "Id1859-Opz4" Or
                                       xNewID = "Id1860-Opz5" Or
                                       xNewID = "Id1861-Opz6" Or
                                       xNewID = "Id1862-Opz7" Or
                                       xNewID = "Id1877-Opz22" Then

                            tSingleQuestion.SetOldAnswer(xNewID)

                            Exit For
                        End If
                    End If
                ElseIf tSingleQuestion.oldID = "Nid3" Then
                    If xNewID = "Id1863-Opz8" Then
                        tSingleQuestion.CheckAnswer(0)
                        Exit For
                    End If
                ElseIf tSingleQuestion.oldID = "Nid4" Then
                    ' No default is checked for Nid4, so if no row matches, this question is left
                    ' as it was.
                    If xNewID = "Id0571-Opz1" Or {"Id0571-Opz1", "Id0578-Opz1", "Id0585-Opz1", "Id0592-Opz1"}.Contains(xNewID) Then '' Brunata --- ok
                        tSingleQuestion.CheckAnswer(0)
                        Exit For
                    ElseIf xNewID = "Id0572-Opz2" Or {"Id0572-Opz2", "Id0579-Opz2", "Id0586-Opz2", "Id0593-Opz2"}.Contains(xNewID) _
                                   Then '' Altro --- ok
                        tSingleQuestion.CheckAnswer(1)
                        Exit For
                    End If
                ElseIf tSingleQuestion.oldID = "Nid5" Then
                    ' Example: with rows "Id0162-Opz1" then "Id0715-Opz2", the first row checks 0
                    ' and finds no match. The second checks 0 again, then 3, and exits.
                    tSingleQuestion.CheckAnswer(0)

                    If xNewID = "Id0693-Opz2" Or xNewID = "Id0715-Opz2" Or xNewID = "Id0737-Opz2" Then '' Watt nominali a pieno
                        tSingleQuestion.CheckAnswer(3)
                        Exit For
                    ElseIf xNewID = "Id0695-Opz4" Or xNewID = "Id0717-Opz4" Or xNewID = "Id0739-Opz4" Then  '' Watt Ripartore
                        tSingleQuestion.CheckAnswer(2)
                        Exit For
                    ElseIf xNewID = "Id0697-Opz6" Or xNewID = "Id0719-Opz6" Or xNewID = "Id0741-Opz6" Then  '' Watt marca EN834
                        tSingleQuestion.CheckAnswer(1)
                        Exit For
                    End If
                ElseIf tSingleQuestion.oldID = "Nid6" Then
                    tSingleQuestion.CheckAnswer(0)

                    ' Each group lists the same option number under eight IDs. Opz5 maps to 2,
                    ' Opz3 to 3 and Opz6 to 1.
                    If xNewID = "Id1008-Opz5" Or xNewID = "Id1030-Opz5" Or xNewID = "Id1052-Opz5" Or xNewID = "Id1074-Opz5" Or xNewID = "Id1096-Opz5" Or xNewID = "Id0775-Opz5" Or xNewID = "Id0797-Opz5" Or xNewID = "Id0833-Opz5" Then  '' Parete in cemento o pietra
                        tSingleQuestion.CheckAnswer(2)
                        Exit For
                    ElseIf xNewID = "Id1006-Opz3" Or xNewID = "Id1028-Opz3" Or xNewID = "Id1050-Opz3" Or xNewID = "Id1072-Opz3" Or xNewID = "Id1094-Opz3" Or xNewID = "Id0773-Opz3" Or xNewID = "Id0795-Opz3" Or xNewID = "Id0831-Opz3" Then
                        tSingleQuestion.CheckAnswer(3)
                        Exit For
                    ElseIf xNewID = "Id1009-Opz6" Or xNewID = "Id1031-Opz6" Or xNewID = "Id1053-Opz6" Or xNewID = "Id1075-Opz6" Or xNewID = "Id1097-Opz6" Or xNewID = "Id0776-Opz6" Or xNewID = "Id0798-Opz6" Or xNewID = "Id0834-Opz6" Then
                        tSingleQuestion.CheckAnswer(1)
                        Exit For
                    End If
                ElseIf tSingleQuestion.oldID = "Nid7" Then
                    ' There is no Exit For here, so every row is tested and a later matching row
                    ' issues its CheckAnswer after an earlier one.
                    If xNewID = "Id0815-Opz1" Or xNewID = "Id0758-Opz1" Then '' Combustibile Gas Metano
                        tSingleQuestion.CheckAnswer(0)
                    ElseIf xNewID = "Id0816-Opz2" Or xNewID = "Id0759-Opz2" Then
                        tSingleQuestion.CheckAnswer(1)

                    End If
                ElseIf tSingleQuestion.oldID = "Nid8" Then
                    tSingleQuestion.CheckAnswer(0)
                    ' Index equals option number minus one: Opz2→1 through Opz6→5.
                    If {"Id1244-Opz2", "Id1277-Opz2"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(1)  '' Arancio
                        Exit For
                    ElseIf {"Id1245-Opz3", "Id1278-Opz3"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(2)  '' Giallo -- NO
                        Exit For
                    ElseIf {"Id1246-Opz4", "Id1279-Opz4"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(3)  '' Verde -- no
                        Exit For
                    ElseIf {"Id1247-Opz5", "Id1280-Opz5"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(4)  '' Grigo -- no
                        Exit For
                    ElseIf {"Id1248-Opz6", "Id1281-Opz6"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(5)  '' Blue
                        Exit For
                    End If
                ElseIf tSingleQuestion.oldID = "Nid9" Then
                    tSingleQuestion.CheckAnswer(0)

                    ' With bCEE2 inactive, the tables also accept the Id17xx IDs; when active,
                    ' only the first two IDs of each set count. Opz5 maps to index 5, so index 4
                    ' is never chosen by this branch.
                    If Not xActivateFields("bCEE2") Then
                        If {"Id1321-Opz2", "Id1513-Opz2", "Id1700-Opz2"}.Contains(xNewID) Then  '' Id1321-Opz2
                            tSingleQuestion.CheckAnswer(1)
                            Exit For
                        ElseIf {"Id1322-Opz3", "Id1514-Opz3", "Id1701-Opz3"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(2)
                            Exit For
                        ElseIf {"Id1323-Opz4", "Id1515-Opz4", "Id1702-Opz4"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(3)
                            Exit For
                        ElseIf {"Id1324-Opz5", "Id1516-Opz5", "Id1703-Opz5"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(5)
                            Exit For
                        End If
                    Else
                        If {"Id1321-Opz2", "Id1513-Opz2"}.Contains(xNewID) Then  '' Id1321-Opz2
                            tSingleQuestion.CheckAnswer(1)
                            Exit For
                        ElseIf {"Id1322-Opz3", "Id1514-Opz3"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(2)
                            Exit For
                        ElseIf {"Id1323-Opz4", "Id1515-Opz4"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(3)
                            Exit For
                        ElseIf {"Id1324-Opz5", "Id1516-Opz5"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(5)
                            Exit For
                        End If
                    End If
                ElseIf tSingleQuestion.oldID = "Nid10" Then

                    '' Infissi legno
                    If {"Id1881-Opz1", "Id1888-Opz1", "Id1895-Opz1", "Id1902-Opz1", "Id1909-Opz1"}.Contains(xNewID) Then
                        ' Nid10 has no default: Opz1 IDs map to 0 and Opz2 IDs to 1.
                        tSingleQuestion.CheckAnswer(0)
                        Exit For
                    ElseIf {"Id1882-Opz2", "Id1889-Opz2", "Id1896-Opz2", "Id1903-Opz2", "Id1910-Opz2"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(1)
                        Exit For
                    End If

                ElseIf tSingleQuestion.oldID = "Nid11" Then
                    '' Controllo temperatura 
                    tSingleQuestion.CheckAnswer(2)
                    ' Index 2 is checked first as the default. Only "Id0401-Opz1" consults the
                    ' probe flags: the first two flags map to 0 and the third to 1. With none set,
                    ' scanning continues.
                    If xNewID = "Id0401-Opz1" Then
                        If xActivateFields("bSondaTempARfilo") Then
                            tSingleQuestion.CheckAnswer(0)
                            Exit For
                        ElseIf xActivateFields("bSondaTempARcanale") Then
                            tSingleQuestion.CheckAnswer(0)
                            Exit For
                        ElseIf xActivateFields("bSondaTempARambiente") Then
                            tSingleQuestion.CheckAnswer(1)
                            Exit For

                        End If
                    End If

                ElseIf tSingleQuestion.oldID = "Nid12" Then
                    '' Numero di apparecchiature uguali
                    tSingleQuestion.CheckAnswer(0)
                    ' Opz5 maps to 2, Opz3 to 3 and Opz6 to 1.
                    If {"Id0415-Opz5", "Id2374-Opz5"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(2)
                        Exit For
                    ElseIf {"Id0413-Opz3", "Id2372-Opz3"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(3)
                        Exit For
                    ElseIf {"Id0416-Opz6", "Id2375-Opz6"}.Contains(xNewID) Then
                        tSingleQuestion.CheckAnswer(1)
                        Exit For
                    End If

                ElseIf tSingleQuestion.oldID = "Nid13" Then 'GreenHouse
                    ' The default is checked regardless of bCEE2, but matches are only tested when
                    ' bCEE2 is active, using the same index mapping as Nid9's active tables.
                    tSingleQuestion.CheckAnswer(0) '' NO
                    If xActivateFields("bCEE2") Then
                        If {"Id1513-Opz2", "Id1700-Opz2"}.Contains(xNewID) Then  '' Id1321-Opz2
                            tSingleQuestion.CheckAnswer(1)
                            Exit For
                        ElseIf {"Id1514-Opz3", "Id1701-Opz3"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(2)
                            Exit For
                        ElseIf {"Id1515-Opz4", "Id1702-Opz4"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(3)
                            Exit For
                        ElseIf {"Id1516-Opz5", "Id1703-Opz5"}.Contains(xNewID) Then
                            tSingleQuestion.CheckAnswer(5)

                            Exit For
                        End If

                    End If

                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Returns AllQuestions' answer for the given question and answer indexes; the False initial
    ''' value is always overwritten by the call.
    ''' </summary>
    Public Function AnswerIsVisible(_idQ As Integer, _idA As Integer) As Boolean
        Dim _done As Boolean = False

        _done = AllQuestions.AnswerIsVisible(_idQ, _idA)

        Return _done
    End Function

    ''' <summary>
    ''' Passes the question index straight to AllQuestions and returns its result unchanged.
    ''' </summary>
    Public Function QuestionHasError(_idQ As Integer) As Boolean
        Dim _done As Boolean = False

        _done = AllQuestions.QuestionHasError(_idQ)

        Return _done
    End Function

    ''' <summary>
    ''' The -1 start value is replaced by AllQuestions' result before returning, so -1 comes back
    ''' only if AllQuestions itself returns it.
    ''' </summary>
    Public Function WhichDefaultAnswer(_idQ As Integer) As Integer
        Dim _done As Integer = -1

        _done = AllQuestions.WhichDefaultAnswer(_idQ)

        Return _done
    End Function

    ''' <summary>
    ''' Forwards to AllQuestions.ManualCheck; the state it sets is what IsManualChecked reads back
    ''' through the same collection.
    ''' </summary>
    Public Sub ManualCheckQuestions(_idQ As Integer)
        AllQuestions.ManualCheck(_idQ)
    End Sub
    ''' <summary>
    ''' Forwards the question index to AllQuestions with no extra handling.
    ''' </summary>
    Public Sub UncheckAllAnswers(_idQ As Integer)
        AllQuestions.UncheckAllAnswers(_idQ)
    End Sub

    ''' <summary>
    ''' Reads back through AllQuestions the state set via ManualCheckQuestions.
    ''' </summary>
    Public Function IsManualChecked(_idQ As Integer) As Boolean
        Return AllQuestions.IsManualChecked(_idQ)
    End Function

    ''' <summary>
    ''' Forwards the index to AllQuestions and returns its result unchanged.
    ''' </summary>
    Public Function IsActiveQuestion(_idQ As Integer) As Boolean
        Return AllQuestions.IsActiveQuestion(_idQ)
    End Function

    ''' <summary>
    ''' Maps an index to the value AllQuestions reports for it, with no translation here.
    ''' </summary>
    Public Function GetIdQuestion(_idQ As Integer) As Integer
        Return AllQuestions.GetIdQuestion(_idQ)
    End Function
End Class
