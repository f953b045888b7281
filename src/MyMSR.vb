' Holds the state of one configuration region: a shared dictionary of boolean flags keyed by name,
' the question set built on it, a control-panel object and error and warning state. The
' constructor first fills the flags from a spreadsheet and builds Questions on the same
' dictionary. It then reads supply voltage and frequency through the macro helper O into myQE.
' AnswersControlAndErrors checks the flags for conflicting damper actuators and sets derived probe
' flags. It also gathers answer errors and unanswered questions and raises a warning when coil
' valve kits differ, while most other methods forward to AllQuestions.
Imports SELLENIX.MyFanDefinition
Imports iscxlsvb6

Partial Public Class MyMSR

    'variabili di tutti gli elementi della UTA
    public Property O As airCalcMacroWrapper.CAclMkrHelper
    Public Property MechanicComponentsUTA As ArrayList

    ''' <summary>
    ''' The caller's dictionary, not a copy, and the same instance given to Questions. Its keys are
    ''' the sheet's column-4 names plus "bDefault", String.Empty and "bInterni". Reading a name that
    ''' was never added throws KeyNotFoundException, while writing through the indexer adds or
    ''' overwrites.
    ''' </summary>
    Public Property xActivateFields As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' lista dele domande presente in questa regione di sviluppo 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AllQuestions As Questions
    ''' <summary>
    ''' Set only by UploadAllPartsMSR, so it is Nothing until that method runs.
    ''' </summary>
    Public Property AllParts As Parts
    ''' <summary>
    ''' variabile che rappresenta il quadro di comando della macchina, in 1.5 gestisce soltanto le interfacce di ethernet 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property myQE As QeReg

    ''' <summary>
    ''' lista degli elementi che fanno parte della UTA 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UTA As ArrayList

    ''' <summary>
    ''' numero delle pompe selezionate senza riferimento dell'accoppiamento che c'è nella riga di tabpompelemento
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property numberOfSinglePart As Integer
    ''' <summary>
    ''' varibile che conterrà tutti i dati idraulici delle varie batterie di scambio che formano il raffreddatore selezionato tramite 
    ''' il gestionale 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property tabIdraulic As DataSet
    ''' <summary>
    ''' Holds an empty string from the constructor.
    ''' </summary>
    Public Property damperError As String
    ''' <summary>
    ''' Set to True by AnswersControlAndErrors when a recirculation damper lacks its companions;
    ''' HasCriticalError returns it.
    ''' </summary>
    Public Property criticalError As Boolean
    Public Property criticalErrorString As String
    ''' <summary>
    ''' warningAllert and warningString are set together when the coil valve kits differ.
    ''' </summary>
    Public Property warningAllert As Boolean
    Public Property warningString As String

    ''' <summary>
    ''' variabile che ci assicura che tutte le scelte che vengono fatte siano valide 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property valid As Boolean

    ''' <summary>
    ''' valore utilizza e apartire da quale risposta appare una analisi di tutto cio che è diverso dal default 
    ''' 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property changeAnswerDefault As Boolean

    ''' <summary>
    ''' False from the constructor; when True it turns on the recirculation-damper check and the AM
    ''' probe rule in AnswersControlAndErrors.
    ''' </summary>
    Public Property doubleFlowUta As Boolean
    Public Property finalOutputString As String

    ''' <summary>
    ''' VoltText lookup result. The constructor reads character 0 as the phase count and characters
    ''' 2 to 4 as the voltage. For a text like "3x400V", that gives "3Ph + PE" and "400". A text
    ''' shorter than five characters makes Substring throw.
    ''' </summary>
    Public Property numbPhaseAndVoltUTA As String

    Public Property lastSelectionIsCarel As Boolean

    Public Property sVersion As String

    Public Property previousVersion As String

    Public Property ready As Boolean

    Public Property AllUtaElementsCalculated As Boolean

    ''' <summary>
    ''' Read from GD.CQ.matid6 through O.GetValue and converted to Integer on assignment.
    ''' </summary>
    Public Property allestimento As Integer


#Region "variabili MEA"
    ''' <summary>
    ''' Starts at -1, while the other MEA counters start at 0.
    ''' </summary>
    Public Property numbScElectricalPanel As Integer
    Public Property PID As ArrayList
    Public Property numbServomotori As Integer
    Public Property numbSondaT As Integer
    Public Property numbSondaH As Integer
    Public Property numbSondaQ As Integer
    Public Property numbValvola As Integer
    Public Property escludiElementiInCampo As Boolean

#End Region

    ''' <summary>
    ''' costrutture di base per questa sezione di software
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByRef _dizionarioActivate As Dictionary(Of String, Boolean), byref _O as airCalcMacroWrapper.CAclMkrHelper)
        ' Copied into myQE.sVersion further down, so both report the same version text.
        Me.sVersion = "RG 0.2"
        ' Keeps a reference, so the flags UploadVarBool adds below also appear in the caller's
        ' dictionary.
        xActivateFields =_dizionarioActivate

        ' Runs before Questions is built, so the dictionary already holds every flag when it is
        ' handed over; its Add calls throw if the caller's dictionary already has "bDefault",
        ' String.Empty or "bInterni".
        UploadVarBool()
        AllQuestions = New Questions(xActivateFields)
        myQE = New QeReg()

        ' O is assigned only here, so every use of O has to come after this line, including the
        ' lookups below.
        O= _O
        UTA = New ArrayList()
        numberOfSinglePart = 0
        tabIdraulic = New DataSet()
        damperError = String.Empty
        criticalError = False
        valid = True
        changeAnswerDefault = True
        doubleFlowUta = False
        finalOutputString = String.Empty
        numbPhaseAndVoltUTA = O.ExecuteString("{MI:LOOKUP;VoltText;tblEEVolt;VoltID={GD.DES.voltid}}")
        ' Slot 6 gets the phase text, slot 4 the three voltage characters and slot 5 the frequency
        ' lookup.
        myQE.GeneralPropertyQE(6) = numbPhaseAndVoltUTA.Substring(0, 1) & "Ph + PE"
        myQE.GeneralPropertyQE(4) = numbPhaseAndVoltUTA.Substring(2, 3)
        myQE.GeneralPropertyQE(5) = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={GD.DES.fqrid}}")
        lastSelectionIsCarel = True

        allestimento = O.GetValue("GD.CQ.matid6")
        myQE.sVersion = sVersion
        ready = True
        criticalErrorString = String.Empty
        warningAllert = False
        warningString = String.Empty
        AllUtaElementsCalculated = False
        previousVersion = String.Empty
        numbScElectricalPanel = -1

        PID = New ArrayList()
        numbSondaH = 0
        numbSondaT = 0
        numbSondaQ = 0
        numbValvola = 0
        numbServomotori = 0
        escludiElementiInCampo = False
    End Sub


    ''' <summary>
    ''' Replaces AllParts with a new Parts each call and always returns True.
    ''' </summary>
    Public Function UploadAllPartsMSR() As Boolean
        AllParts = New Parts()


        Return True
    End Function

    Public Sub Refresh()
        ' Recomputes changeAnswerDefault first, so the question refresh receives the current
        ' value.
        UpdateChangeBool()
        AllQuestions.Refresh(changeAnswerDefault)

    End Sub


    ''' <summary>
    ''' funzione che serve per capire se nelle risposte che seleziona l'utente ci sono risposte in conflitto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AnswersControlAndErrors() As ArrayList
        ' Returns messages of the form "first six characters of question text: error" plus "<id>
        ' without answer" lines. Along the way it rewrites damper-error and probe flags, may set
        ' criticalError, and may set warningAllert and warningString.
        Dim ris As New ArrayList()
        Dim serrandaExternal = False
        Dim serrandaInternal = False

        Dim indPriCH As Integer = -1
        Dim indCH As Integer = -1
        Dim indTerCH As Integer = -1
        Dim oneErrorOrWarning As Boolean = False


        ' An on/off actuator on the AE damper together with a modulating actuator on the E damper
        ' is a conflict, and it is recorded as the external error.
        If (xActivateFields("bOnOffSenzaMollaSerrandaAE") Or xActivateFields("bOnOffConMollaSerrandaAE")) And (xActivateFields("bModSenzaMollaSerrandaE") Or xActivateFields("bModConMollaSerrandaE")) Then
            xActivateFields("bErrorSerranda") = True
            serrandaExternal = True
        End If

        ' The mirror case: modulating on AE with on/off on E is recorded as the internal error.
        If (xActivateFields("bModSenzaMollaSerrandaAE") Or xActivateFields("bModConMollaSerrandaAE")) And (xActivateFields("bOnOffSenzaMollaSerrandaE") Or xActivateFields("bOnOffConMollaSerrandaE")) Then
            xActivateFields("bErrorSerranda1") = True
            serrandaInternal = True
        End If

        ' When both dampers exist, any actuator type chosen on one side but not the other flags
        ' both errors. For example, E on/off with spring and AE modulating matches the first test,
        ' so both flags become True.
        If xActivateFields("bDamperAE") And xActivateFields("bDamperE") Then
            If (xActivateFields("bOnOffConMollaSerrandaE") Or xActivateFields("bOnOffSenzaMollaSerrandaE")) And Not (xActivateFields("bOnOffConMollaSerrandaAE") Or xActivateFields("bOnOffSenzaMollaSerrandaAE")) Then
                xActivateFields("bErrorSerranda") = True
                serrandaExternal = True
                xActivateFields("bErrorSerranda1") = True
                serrandaInternal = True
            End If

            If (xActivateFields("bOnOffConMollaSerrandaAE") Or xActivateFields("bOnOffSenzaMollaSerrandaAE")) And Not (xActivateFields("bOnOffConMollaSerrandaE") Or xActivateFields("bOnOffSenzaMollaSerrandaE")) Then
                xActivateFields("bErrorSerranda") = True
                serrandaExternal = True
                xActivateFields("bErrorSerranda1") = True
                serrandaInternal = True
            End If

            If (xActivateFields("bModConMollaSerrandaE") Or xActivateFields("bModSenzaMollaSerrandaE")) And Not (xActivateFields("bModConMollaSerrandaAE") Or xActivateFields("bModSenzaMollaSerrandaAE")) Then
                xActivateFields("bErrorSerranda") = True
                serrandaExternal = True
                xActivateFields("bErrorSerranda1") = True
                serrandaInternal = True
            End If

            If (xActivateFields("bModConMollaSerrandaAE") Or xActivateFields("bModSenzaMollaSerrandaAE")) And Not (xActivateFields("bModConMollaSerrandaE") Or xActivateFields("bModSenzaMollaSerrandaE")) Then
                xActivateFields("bErrorSerranda") = True
                serrandaExternal = True
                xActivateFields("bErrorSerranda1") = True
                serrandaInternal = True
            End If

        End If


        ' With bSauter, both dampers and bNotSerrRic, any modulating actuator is flagged on its
        ' own side only.
        If xActivateFields("bSauter") Then
            If xActivateFields("bDamperAE") And xActivateFields("bDamperE") And xActivateFields("bNotSerrRic") Then
                If xActivateFields("bModSenzaMollaSerrandaE") Or xActivateFields("bModConMollaSerrandaE") Then
                    xActivateFields("bErrorSerranda") = True
                    serrandaExternal = True
                End If

                If xActivateFields("bModSenzaMollaSerrandaAE") Or xActivateFields("bModConMollaSerrandaAE") Then
                    xActivateFields("bErrorSerranda1") = True
                    serrandaInternal = True
                End If

            End If

        End If


        ' A recirculation damper on a double-flow unit needs an AE or E damper; the Then branch is
        ' empty, so only the missing-damper case acts.
        If xActivateFields("bDamperRic") Then
            If doubleFlowUta Then
                If xActivateFields("bDamperAE") Or xActivateFields("bDamperE") Then
                Else
                    ' Message language follows idLanguage; every id other than Italiano and French
                    ' gets the English text.
                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano

                            criticalErrorString = "Con serranda di ricircolo sono neccessarie le serrande di aria esterna e/o espulsione"
                        Case LanguageSelection.French

                            criticalErrorString = "Avec le registre de recirculation il faut sélectionner aussi les registres d’air neuf et d’air rejeté"

                        Case Else
                            criticalErrorString = "With recirculation damper please note a fresh air and exhaust damper are mandatory"
                    End Select
                    criticalError = True

                End If
            End If
        End If

        ' A flag is cleared only when this pass did not set it, so True values left by an earlier
        ' call are reset while those set above survive.
        If Not serrandaExternal Then xActivateFields("bErrorSerranda") = serrandaExternal
        If Not serrandaInternal Then xActivateFields("bErrorSerranda1") = serrandaInternal


        ' bProbeTempAMObb first follows bPostBA. On a double-flow unit with bNotTempAR, the block
        ' below overrides it to follow bNotTempAM instead.
        If xActivateFields("bSauterRDT") Or xActivateFields("bCarelPco5") Then
            If xActivateFields("bPostBA") Then
                xActivateFields("bProbeTempAMObb") = True
            Else
                xActivateFields("bProbeTempAMObb") = False
            End If


            If doubleFlowUta And xActivateFields("bNotTempAR") Then
                If xActivateFields("bNotTempAM") Then
                    xActivateFields("bProbeTempAMObb") = True
                Else
                    xActivateFields("bProbeTempAMObb") = False
                End If


            End If

        End If

        ' Free cooling forces both probe flags on; nothing in this method turns them off again.
        If xActivateFields("bFreeCoolT") Or xActivateFields("bFreeCoolTH") Then

            xActivateFields("bProbeTemp") = True
            xActivateFields("bProbeTempAEObb") = True

        End If

        Dim errorString As New ArrayList()
        Dim x As ArrayList

        ' Only active questions are scanned, and each answer with non-empty error text is
        ' considered.
        For inQ = 0 To AllQuestions.CountQuestions - 1
            If AllQuestions.IsActiveQuestion(inQ) Then
                ''entro se la domanda è attiva 
                Dim indA = WhichAnswerChecked(inQ)
                For inA = 0 To AllQuestions.CountAnswerQ(inQ) - 1
                    Dim errorA As String = AllQuestions.AnswerError(inQ, inA)
                    If Not errorA = String.Empty Then
                        ' The error is reported when the question was set manually or has a
                        ' selected answer; otherwise the question is reset to its default.
                        If AllQuestions.IsManualChecked(inQ) Or indA <> -1 Then
                            ' The check is on the error text alone, so identical text from two
                            ' questions is reported once, under the first question's prefix.
                            If Not errorString.Contains(errorA) Then
                                errorString.Add(errorA)
                                ' Qtext(0) must have at least six characters, or Substring throws.
                                ris.Add(AllQuestions.QuestionsList(inQ).Qtext(0).substring(0, 6) & ": " & errorA)
                            End If

                        Else
                            AllQuestions.SetDefaultAnswer(inQ)
                        End If
                        ' Called for every answer carrying error text, whichever branch ran above.
                        ManualCheckQuestions(inQ)

                    End If

                Next

            End If
        Next

        ' An unanswered question is skipped when an earlier message already contains its
        ' identifier, so it is not reported twice.
        If Not AllQuestions.AllQuestionHaveAnswer() Then
            x = AllQuestions.WhichQuestionNotHaveAnswer()

            For incj = 0 To x.Count - 1
                Dim flag As Boolean = False
                For inj = 0 To ris.Count - 1
                    If ris(inj).Contains(x(incj)) Then
                        flag = True
                    End If

                Next

                If Not flag Then
                    If SistemaAircalc.idLanguage = LanguageSelection.Italiano Then
                        ris.Add(x(incj) & " senza risposta")
                    ElseIf SistemaAircalc.idLanguage = LanguageSelection.French Then
                        ris.Add(x(incj) & " sans réponse")
                    Else
                        ris.Add(x(incj) & " without answer")
                    End If
                End If
            Next

        End If

        ' Valve-kit codes run from 0 to 5 for each coil. Later tests overwrite earlier ones, so
        ' the last matching flag wins, and -1 means the coil is absent or has no kit flag set.
        If xActivateFields("bPrimaCH1") Or xActivateFields("bPrimaCK1") Then
            If xActivateFields("bFirstBaNotValveCH1") Or xActivateFields("bNotValveFirstCK1") Then indPriCH = 0
            If xActivateFields("bPredispPrimaCH1") Or xActivateFields("bPredispPrimaCK1") Then indPriCH = 1
            If xActivateFields("b3vieServoPrimaCH1") Or xActivateFields("b3vieServoPrimaCK1") Then indPriCH = 2
            If xActivateFields("b2vieServoPrimaCH1") Or xActivateFields("b2vieServoPrimaCK1") Then indPriCH = 3
            If xActivateFields("b3vieServoRaccPrimaCH1") Or xActivateFields("b3vieServoRaccPrimaCK1") Then indPriCH = 4
            If xActivateFields("b2vieServoRaccPrimaCH1") Or xActivateFields("b2vieServoRaccPrimaCK1") Then indPriCH = 5

        End If
        If xActivateFields("bCH1") Or xActivateFields("bCK1") Then
            If xActivateFields("bNotValveSecondCH1") Or xActivateFields("bNotValveSecondCK1") Then indCH = 0
            If xActivateFields("bPredispCH1") Or xActivateFields("bPredispCK1") Then indCH = 1
            If xActivateFields("b3vieServoCH1") Or xActivateFields("b3vieServoCK1") Then indCH = 2
            If xActivateFields("b2vieServoCH1") Or xActivateFields("b2vieServoCK1") Then indCH = 3
            If xActivateFields("b3vieServoRaccCH1") Or xActivateFields("b3vieServoRaccCK1") Then indCH = 4
            If xActivateFields("b2vieServoRaccCH1") Or xActivateFields("b2vieServoRaccCK1") Then indCH = 5
        End If
        If xActivateFields("bTerzaCH1") Or xActivateFields("bTerzaCK1") Then
            If xActivateFields("bNotValveThirdCH1") Or xActivateFields("bNotValveThirdCK1") Then indTerCH = 0
            If xActivateFields("bPredispTerzaCH1") Or xActivateFields("bPredispTerzaCK1") Then indTerCH = 1
            If xActivateFields("b3vieServoTerzaCH1") Or xActivateFields("b3vieServoTerzaCK1") Then indTerCH = 2
            If xActivateFields("b2vieServoTerzaCH1") Or xActivateFields("b2vieServoTerzaCK1") Then indTerCH = 3
            If xActivateFields("b3vieServoRaccTerzaCH1") Or xActivateFields("b3vieServoRaccTerzaCK1") Then indTerCH = 4
            If xActivateFields("b2vieServoRaccTerzaCH1") Or xActivateFields("b2vieServoRaccTerzaCK1") Then indTerCH = 5
        End If


        ' Only coils whose code is not -1 are compared, and any mismatch sets the warning. For
        ' example, codes 2, 2 and -1 give no warning, while 2, 2 and 3 give one.
        If Not indPriCH = -1 Then
            If Not indCH = -1 Then
                If Not indTerCH = -1 Then
                    If indPriCH <> indCH Or indPriCH <> indTerCH Or indCH <> indTerCH Then
                        oneErrorOrWarning = True
                    End If
                Else
                    If indPriCH <> indCH Then
                        oneErrorOrWarning = True
                    End If
                End If
            Else
                If Not indTerCH = -1 Then
                    If indPriCH <> indTerCH Then
                        oneErrorOrWarning = True
                    End If
                End If
            End If
        Else
            If Not indCH = -1 Then
                If Not indTerCH = -1 Then
                    If indCH <> indTerCH Then
                        oneErrorOrWarning = True
                    End If
                End If
            End If
        End If


        ' Only the True case acts; warningAllert and warningString are not reset when the kits
        ' match.
        If oneErrorOrWarning Then
            warningAllert = True
            Select Case SistemaAircalc.idLanguage
                Case LanguageSelection.Italiano
                    warningString = "Le batterie di scambio termico NON hanno lo stesso accessorio kit valvole selezionato!"
                Case LanguageSelection.French
                    warningString = "Une ou plusieurs batteries n’ont pas la même option/accessoire sélectionné (3-voies vanne etc…)"
                Case Else
                    warningString = "One or more coils do not have the same options/accessories selected (i.e: water valve, etc…)"
            End Select
        Else
            '' do  nothing
        End If

        Return ris
    End Function

    Public Function HasCriticalError() As Boolean
        Return criticalError
    End Function

    ''' <summary>
    ''' Dato l'id della domanda ritorna le possibili risposte 
    ''' </summary>
    ''' <param name="_idQ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAnswersQ(_idQ As Integer) As ArrayList
        ' Gives one text per answer index from 0 to CountAnswerQ-1, in index order; a question
        ' with no answers gives an empty list.
        Dim ris As New ArrayList()
        For inA = 0 To AllQuestions.CountAnswerQ(_idQ) - 1
            ris.Add(AllQuestions.GetAnswerText(_idQ, inA))
        Next

        Return ris
    End Function

    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, so the three fixed keys can be added only once per
    ''' dictionary; sheet names are checked with ContainsKey first.
    ''' </summary>
    Public Sub UploadVarBool()

        xActivateFields.Add("bDefault", True)
        ' Maps the empty name to False, so a lookup with an empty flag name gives False instead of
        ' throwing.
        xActivateFields.Add(String.Empty, False) '''' if value doesn't exists 

        xActivateFields.Add("bInterni", SetBooleanForInternal())

        Dim xx As New CXls()
        ' Reads the "Questions" sheet of a fixed workbook path, from row 2 to the last row. Column
        ' 4 holds the flag name, and each new name starts as False.
        xx.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\NewMSR.xlsx", "Questions", False, "")
        For r = 2 To xx.LastRow
            If xx.CellIndex(r, 4) <> Nothing Then
                If Not xActivateFields.ContainsKey(xx.CellIndex(r, 4)) Then
                    xActivateFields.Add(xx.CellIndex(r, 4), False)
                End If

            End If
        Next

        ' Closes the sheet after the loop; an exception inside the loop would skip this call.
        xx.CloseSheet()
    End Sub

    ''' <summary>
    ''' Gives True for userLevel 0, 1, 2, 4, 11 and 14 and False for any other level; the result
    ''' becomes the "bInterni" flag.
    ''' </summary>
    Public Function SetBooleanForInternal() As Boolean
        Dim r As Boolean = False
        Select Case SistemaAircalc.userLevel
            Case 0
                r = True
            Case 1
                r = True
            Case 2
                r = True
            Case 4
                r = True
            Case 11
                r = True
            Case 14
                r = True
            Case Else

        End Select

        Return r
    End Function
    ''' <summary>
    ''' dato un indice della question è possibile conoscere il testo della question 
    ''' </summary>
    ''' <param name="_indQ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetQuestionText(_indQ As Integer) As String
        Dim r As String = String.Empty

        ' Forwards to Questions with the same index.
        r = AllQuestions.GetQuestionText(_indQ)

        Return r
    End Function

    ''' <summary>
    ''' dato un indice della question e della risposta e possibile ottenere il testo della risposta 
    ''' </summary>
    ''' <param name="_idQ"></param>
    ''' <param name="_idA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAnswerText(_idQ As Integer, _idA As Integer) As String
        Dim r As String = String.Empty

        r = AllQuestions.GetAnswerText(_idQ, _idA)

        Return r
    End Function

    ''' <summary>
    ''' dato un indice di question e answer è possibile checkare la risposta 
    ''' </summary>
    ''' <param name="_indiceQ"></param>
    ''' <param name="_idA"></param>
    ''' <remarks></remarks>
    Public Sub CheckAnswer(_indiceQ As Integer, _idA As Integer)
        ' Selects answer _idA of question _indiceQ in the shared Questions object.
        AllQuestions.CheckAnswerQ(_indiceQ, _idA)
    End Sub


    ''' <summary>
    ''' dato un id della question è possibile conoscere se esiste già una risposta checkata 
    ''' </summary>
    ''' <param name="_idQ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsCheckedQuestion(_idQ As Integer) As Boolean
        Dim r As Boolean = False
        r = AllQuestions.IsCheckedQ(_idQ)
        Return r
    End Function

    ''' <summary>
    ''' funzione che serve per capire quale risposta è stata selezionata (return a -1 se nessuna risposta è stata selezionata)
    ''' </summary>
    ''' <param name="_idQ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WhichAnswerChecked(_idQ As Integer) As Integer
        ' The -1 start is overwritten by WhichAnswer's result; AnswersControlAndErrors treats -1
        ' as "nothing selected".
        Dim r As Integer = -1

        r = AllQuestions.WhichAnswer(_idQ)

        Return r
    End Function

    ''' <summary>
    ''' servono dopo aver cambiato le risposta di impostazione default per andare ad eliminare un partNumber dalla lista 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RecheckAnswer()
        ' Forwards to Questions.RecheckAnswer with no arguments.
        AllQuestions.RecheckAnswer()
    End Sub

    ''' <summary>
    ''' dato un id della question è possibile conoscere il numero totale di possibili risposte
    ''' </summary>
    ''' <param name="_idQ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CountAnswer(_idQ As Integer) As Integer
        ' The -1 start is always replaced by CountAnswerQ's result.
        Dim r As Integer = -1

        r = AllQuestions.CountAnswerQ(_idQ)

        Return r
    End Function
    ''' <summary>
    ''' dice il numero di domande che ci sono in questa regione
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CountQuestion() As Integer
        Dim r As Integer = 0
        ' AnswersControlAndErrors loops over the same CountQuestions value.
        r = AllQuestions.CountQuestions()
        Return r
    End Function

    Public Function IsCheckedAnswer(_idQ As Integer, _idA As Integer) As Boolean
        Dim r As Boolean = False

        ' Copies the Questions result, so the method returns True only when that call does.
        If AllQuestions.IsCheckedAnswerQ(_idQ, _idA) Then
            r = True
        End If

        Return r
    End Function


End Class

''' <summary>The language ids of SistemaAircalc.idLanguage that the messages tell apart.</summary>
Public Enum LanguageSelection
    ''' <summary>
    ''' French is 3 and no member has the value 2; English is not named in any Select here, so it
    ''' reaches the Case Else text.
    ''' </summary>
    Italiano = 0
    English = 1
    French = 3
End Enum

''' <summary>The unit (air flow) of a section, xSection.UN: 1 the first, 2 the second.</summary>
Public Enum manageUnit
    ''' <summary>
    ''' The numeric values 1 and 2 are the values stored in xSection.UN.
    ''' </summary>
    One = 1
    Two = 2
End Enum
