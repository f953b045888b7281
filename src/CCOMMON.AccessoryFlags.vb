Imports System.Runtime.InteropServices.Marshal
Imports SELLENIX.CProgetto_Generico


Partial Friend Class CCOMMON
    '########################################################
    'DICHIARAZIONI

    '########################################################


    ' Progetto = QUANORIA001
    ' Contiene = Funzioni per altre applicazioni

    Public Function FA_PTCPTO(oArg As Object) As Object

        ' recupera lo stato della porta e lo converte da on-off a boolean

        Dim sOutEcUn As String = String.Empty

        Dim bPTC As Boolean = False
        Dim bPTO As Boolean = False

        Dim sOutUn As String = oArg.Item(1)

        Dim strTipoComando As String = String.Empty
        Dim strCampEC As String = String.Empty
        Dim dValEC As Double
        Dim strCampSW As String = String.Empty

        Dim nPtc, nPto As Integer

        Dim sCodAccFAB As String = String.Empty
        Dim sTypeEcDamperCap As String = String.Empty

        Dim nFanptc As Integer = 0



        strTipoComando = O.GetValue("SE.OUT.classkz")


        sOutUn = sOutUn.Trim


        Select Case strTipoComando
            Case "VR"
                strCampEC = "SE.CO2.OUT.STP1.Power"
                strCampSW = "SE.CO2"
            Case "VF"
                strCampEC = "SE.CO2.OUT.STP1.Power"
                strCampSW = "SE.CO1"

                sCodAccFAB = CStr(O.GetValue("CO.OUT.FAB.fabid"))
                sTypeEcDamperCap = CStr(O.GetValue("CO.OUT.EcMot"))

                If sCodAccFAB = "?" Then
                    sCodAccFAB = CStr(O.GetValue("SE.CO1.OUT.FAB.fabid"))
                End If
                If sTypeEcDamperCap = "?" Then
                    sTypeEcDamperCap = CStr(O.GetValue("SE.CO1.OUT.EcMot"))
                End If

                If sTypeEcDamperCap = "?" Then
                    nFanptc = 0
                Else
                    nFanptc = CInt(sTypeEcDamperCap)
                End If

            Case Else
                strCampEC = ""
        End Select

        dValEC = O.GetValue(strCampEC)

        nPtc = O.ListTest(strCampSW & ".AC", "OUT.textext", "PTO")
        nPto = O.ListTest(strCampSW & ".AC", "OUT.textext", "PTC")


        Select Case strTipoComando
            Case "VR"
                If nPtc <> 0 Or nPto <> 0 Then
                    If nPto <> 0 Then
                        bPTO = False
                        bPTC = True
                    Else
                        If nPtc <> 0 Then
                            bPTO = True
                            bPTC = False
                        End If
                    End If
                Else
                    If dValEC <= 7.5 Then
                        bPTO = True
                        bPTC = False
                    Else
                        bPTC = True
                        bPTO = False
                    End If
                End If

            Case "VF"
                If nPtc <> 0 Or nPto <> 0 Then
                    If nPto <> 0 Then
                        bPTO = False
                        bPTC = True
                    Else
                        If nPtc <> 0 Then
                            bPTO = True
                            bPTC = False
                        End If
                    End If
                Else
                    Select Case sCodAccFAB
                        Case 109
                            bPTO = False
                            bPTC = True
                        Case 9
                            bPTO = False
                            bPTC = True

                        Case Else
                            If dValEC <= 7.5 Then
                                bPTO = False
                                bPTC = True
                            Else
                                bPTC = False
                                bPTO = True
                            End If
                    End Select

                End If
                If nFanptc Then
                    bPTC = False
                    bPTO = False
                End If

            Case Else
                strCampEC = ""
        End Select

        Select Case sOutUn

            Case "PTC"
                FA_PTCPTO = bPTC

            Case "PTO"
                FA_PTCPTO = bPTO

            Case "S01"
                If bPTC Then
                    FA_PTCPTO = "1-0" ' APERTA
                Else
                    If bPTO Then
                        FA_PTCPTO = "0-1" ' CHIUSA
                    Else
                        FA_PTCPTO = "0-0" ' APERTA
                    End If
                End If

            Case "S"
                If bPTC Then
                    FA_PTCPTO = "PTC"
                Else
                    If bPTO Then
                        FA_PTCPTO = "PTO"
                    Else
                        FA_PTCPTO = "0-0" ' APERTA
                    End If
                End If


            Case Else
                FA_PTCPTO = ""

        End Select

        Select Case FA_PTCPTO.ToString
            Case Is = ""
                oArg.Command = "/ERRORE"
            Case Else
                oArg.Command = "/OK"
        End Select

    End Function

    Public Function FA_MPP(oArg As Object) As Object
        'Controlla che siano presenti i seguenti accessori:
        'PPFAN
        'MSOCKET
        'AIRFLOWE
        'AIRSWITCH

        Dim sOutEcUn As String = String.Empty

        Dim sOutUn As String = oArg.Item(1)
        Dim nPpfan As Integer = 0
        Dim nMSocket As Integer = 0
        Dim nAirFlowE As Integer = 0
        Dim nAirSwitch As Integer = 0
        Dim sFabEcDamperCap As String = String.Empty
        Dim sTypeEcDamperCap As String = String.Empty
        Dim sObb As String = String.Empty
        Dim sDxN As String = "CO."

        sFabEcDamperCap = CStr(O.GetValue(sDxN & "OUT.FAB.fabid"))
        If sFabEcDamperCap = "?" Then
            sDxN = "SE.CO1."
        End If
        sFabEcDamperCap = CStr(O.GetValue(sDxN & "OUT.FAB.fabid"))
        sTypeEcDamperCap = CStr(O.GetValue(sDxN & "OUT.code"))
        sObb = CStr(O.GetValue("GD.MSR.active"))

        nPpfan = O.ListTest(sDxN & "AC", "OUT.textext", "PPFAN")
        nMSocket = O.ListTest(sDxN & "AC", "OUT.textext", "MSOCKET")
        nAirFlowE = O.ListTest(sDxN & "AC", "OUT.textext", "AIRFLOWE")
        nAirSwitch = O.ListTest(sDxN & "AC", "OUT.textext", "AIRSWITCH")

        sOutEcUn = 0

        If nPpfan Or nMSocket Or nAirFlowE Or nAirSwitch Or CDbl(sObb) = 1 Then
            If CDbl(sFabEcDamperCap) = 2 Then
                If sTypeEcDamperCap.Trim.StartsWith("TLZ") Then
                    If nAirFlowE Then
                        sOutEcUn = 0
                    Else
                        sOutEcUn = 1
                    End If
                Else
                    sOutEcUn = 2
                End If
            End If
        End If

        FA_MPP = sOutEcUn

        Select Case FA_MPP.ToString
            Case Is = ""
                oArg.Command = "/ERRORE"
            Case Else
                oArg.Command = "/OK"
        End Select
    End Function

    Public Function FA_Pre98(oArg As Object) As Object

        Dim lRit As Integer = 0
        Dim ssClas As String = String.Empty
        Dim nFabLen As Integer = 0

        ssClas = O.GetValue("SE.OUT.classkz")

        If ssClas.Trim = "FTH" Then
            nFabLen = O.GetValue("SE.CO1.OUT.flen")
            If nFabLen > 50 Then
                lRit = 1
            End If
        End If

        Select Case lRit.ToString
            Case Is = ""
                oArg.Command = "/ERRORE"
            Case Else
                oArg.Command = "/OK"
        End Select

        FA_Pre98 = lRit
    End Function


    Public Function FA_SpessoreTaglio(oArg As Object) As Object

        Dim strPrevSE As String = String.Empty
        Dim nSplit As Integer = 0
        Dim strClassKZ As String = String.Empty
        Dim nRet As Integer = 0

        Dim nDimAIntFromSE As Integer = 0
        Dim nDimAIntToSE As Integer = 0
        Dim nDimBIntFromSE As Integer = 0
        Dim nDimBIntToSE As Integer = 0

        strPrevSE = O.ExecuteString("{MI:PREVSE}")

        If strPrevSE <> "" Then
            strClassKZ = O.ExecuteString("{UN.SE-1.OUT.classkz}")
            nSplit = O.ExecuteString("{MI:SESPLITLR}")

            If strClassKZ = "PTD" OrElse strClassKZ = "PTDF" OrElse strClassKZ = "RTC" OrElse strClassKZ = "RTCF" Then
                FA_SpessoreTaglio = 77
                GoTo FineFunzione
            End If

            nDimAIntFromSE = O.ExecuteString("{SE.OUT.intheight}")
            nDimBIntFromSE = O.ExecuteString("{SE.OUT.intwidth}")
            nDimAIntToSE = O.ExecuteString("{UN.SE-1.OUT.intheight}")
            nDimBIntToSE = O.ExecuteString("{UN.SE-1.OUT.intwidth}")

            If nDimAIntFromSE <> nDimAIntToSE Or nDimBIntFromSE <> nDimBIntToSE Then
                FA_SpessoreTaglio = 77
            Else
                Select Case nSplit
                    Case 0, 2
                        FA_SpessoreTaglio = 30
                    Case 1, 3
                        FA_SpessoreTaglio = 45
                    Case Else
                        FA_SpessoreTaglio = 77
                End Select
            End If

FineFunzione:

        Else
            FA_SpessoreTaglio = 77
        End If

        Select Case FA_SpessoreTaglio.ToString
            Case Is = ""
                oArg.Command = "/ERRORE"
            Case Else
                oArg.Command = "/OK"
        End Select

    End Function

    Public Function FA_BYPASS(oArg As Object) As Object
        'Controlla cosa arriva dagli OP collegati con lo SE stesso
        'Se è presente l'accessorio BYPASS su uno degli OP vale 1, altrimenti 0

        Dim lRit As Integer = 0
        Dim sUn1SE As String = String.Empty
        Dim sUn2SE As String = String.Empty
        Dim sUnSE As String = String.Empty
        Dim aUnSE() As String
        Dim nUnSeMax As Integer = 0
        Dim sUN As String = String.Empty
        Dim nCampOP As Integer = 0
        Dim sOutOP As String = String.Empty
        Dim aOutOP() As String
        Dim nOutOpMax As Integer = 0
        Dim sNumOP As String = String.Empty
        Dim aNumOP() As String
        Dim nNumOPMax As Integer = 0

        sUn1SE = O.GetValue("UN1.SE")
        sUn2SE = O.GetValue("UN2.SE")

        sUnSE = sUn1SE + "," + sUn2SE

        aUnSE = Split(sUnSE, ",")

        nUnSeMax = UBound(aUnSE)

        For nCont As Integer = 0 To nUnSeMax

            sUN = aUnSE(nCont)

            sOutOP = CStr(O.GetValue("SE" & sUN & ".OP"))

            aOutOP = Split(sOutOP, ",")

            nOutOpMax = UBound(aOutOP)

            For nNumOP As Integer = 0 To nOutOpMax

                sNumOP = CStr(O.GetValue("OP" & aOutOP(nNumOP) & ".SC"))

                aNumOP = Split(sNumOP, ",")
                nNumOPMax = UBound(aNumOP)

                If sNumOP = "" Then Continue For

                If O.ListTest("OP" & aOutOP(nNumOP) & ".AC", "OUT.textext", "BYPASS") Then
                    lRit = 1
                    Exit For

                ElseIf O.ListTest("OP" & aOutOP(nNumOP) & ".AC", "OUT.textext", "BYPASS2") Then
                    lRit = 1
                    Exit For

                ElseIf O.ListTest("OP" & aOutOP(nNumOP) & ".AC", "OUT.textext", "BYPASS3") Then
                    lRit = 1
                    Exit For

                End If
            Next
        Next

        Select Case lRit.ToString
            Case Is = ""
                oArg.Command = "/ERRORE"
            Case Else
                oArg.Command = "/OK"
        End Select

        FA_BYPASS = lRit
    End Function

    Public Function FA_GhostSE(oArg As Object) As Object
        'Serve per aggiornare la lista dei codici nei GhostSE

        FA_GhostSE = 0
        Return FA_GhostSE

    End Function

    Private Function RitornaCarattere(s As String, CarattereIniziale As String, CarattereSeparatore As String, Posizione As Integer) As String
        ' Progetto = PCTV
        ' La funzione cerca la posizione in cui inizia CarattereIniziale e poi prende il numero nella Posizione desiderata
        Try
            Dim nI As Integer = s.IndexOf(CarattereIniziale) + 1
            Dim nJ As Integer = s.IndexOf(CarattereSeparatore, nI) - nI

            If Posizione = 1 Then
                Return Double.Parse(Sistema_Virgole(s.Substring(nI, nJ).Replace(" ", "0")))
            End If

            For z As Integer = 2 To Posizione
                nI = nI + nJ + 1
                nJ = s.IndexOf(CarattereSeparatore, nI) - nI
            Next

            Return Double.Parse(Sistema_Virgole(s.Substring(nI, nJ).Replace(" ", "0")))

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    Public Function FA_DatiSpessoriBatteria(oArg As Object) As Object
        ' Progetto = PCTV
        ' da inserire nel corpo di provenienza e non in una routine
        ' Dalla descrizione calcola gli spessori delle batterie
        ' Per gli spessori delle batterie la funzione si dichiara cosi:
        ' FA_DatiSpessoriBatteria(#1) con parametro:
        ' 1 spessore laminato
        ' 2 spessore del tubo
        ' Deve essere compilata dopo la generazione delle batterie
        ' Se dato non presente nella descrizione ritorna stringa vuota
        Dim sClassKZ As String = String.Empty
        Dim sCampoParziale As String = String.Empty
        Dim nMatTuboAlet As Integer = 0
        Dim sRisultato As String = String.Empty
        Dim sDescBat As String = String.Empty
        Dim sMatFin As String = String.Empty

        ' Serve a trovare il modello della batteria
        sClassKZ = O.GetValue("SE.OUT.classkz")

        Select Case sClassKZ
            Case "ERC"
                sCampoParziale = "CO.OUT.KVT2."
            Case "ERH"
                sCampoParziale = "CO.OUT.KVT1."
            Case Else
                sCampoParziale = "CO.OUT."
        End Select

        ' Prende la descrizione della batteria e il tipo tubo alette
        sDescBat = O.GetValue(sCampoParziale & "wtname")
        nMatTuboAlet = O.GetValue("CO.OUT.FAB.fabid")

        Dim nParametro As Integer = CInt(oArg.Item(1))

        Select Case nMatTuboAlet
            Case 20 ' rame alluminio laminato
                If sDescBat.Contains("(x2)") Then sDescBat = sDescBat.Remove(sDescBat.IndexOf("(x2)"), 4)
                sRisultato = RitornaCarattere(sDescBat, "(", "-", nParametro)

            Case 40 ' preverniciato
                Select Case nParametro
                    Case 1 ' Spessore laminato
                        sMatFin = O.GetValue(sCampoParziale & "WTP.tubethk")
                        sRisultato = FA_SVirgoleCHAR_I(sMatFin)
                    Case 2 ' Spessore tubo
                        sMatFin = O.GetValue(sCampoParziale & "WTP.finthk")
                        sRisultato = FA_SVirgoleCHAR_I(sMatFin)
                    Case 3 ' fz15-fz20=fz30
                        sRisultato = "1,5"
                    Case Else
                        sRisultato = ""
                End Select

            Case 53 ' ALC
                Select Case nParametro
                    Case 1 ' Spessore laminato
                        ' Ottiene il materiale delle alette
                        sMatFin = sDescBat.Substring(3, 1)
                        Select Case sMatFin
                            Case "A", "C", "E", "H", "K", "N" ' ALC + Alette Cu
                                sRisultato = FA_SVirgoleCHAR_I(0.12)
                            Case "B", "F", "L", "O" ' ALC + Alette Ag
                                sRisultato = FA_SVirgoleCHAR_I(0.18)
                            Case "D", "M", "P", "Q" ' ALC + Alette SS in acciaio Inox
                                sRisultato = FA_SVirgoleCHAR_I(0.11)
                            Case "G" ' ALC + Alette sockellate in Cu/Al
                                sRisultato = FA_SVirgoleCHAR_I(0.23)
                            Case "I", "J" ' ALC + Alette/Coppetta di Al
                                sRisultato = FA_SVirgoleCHAR_I(0.15)
                            Case Else
                                sRisultato = FA_SVirgoleCHAR_I(0.12)
                        End Select
                    Case 2 ' Spessore tubo
                        ' Ottiene il materiale dei tubi
                        sMatFin = sDescBat.Substring(2, 1)
                        Select Case sMatFin
                            Case "A", "E" ' ALC + tubi Cu 5/32
                                sRisultato = FA_SVirgoleCHAR_I(0.35)
                            Case "B", "J", "M" ' ALC + tubi Cu 1/4
                                sRisultato = FA_SVirgoleCHAR_I(0.7)
                            Case "C", "H", "K", "L" ' ALC + tubi Cu 3/8
                                sRisultato = FA_SVirgoleCHAR_I(1)
                            Case "D", "I" ' ALC + tubi Cu 1/2
                                sRisultato = FA_SVirgoleCHAR_I(0.38)
                            Case "F" ' ALC + tubi Cu 5/8
                                sRisultato = FA_SVirgoleCHAR_I(0.75)
                            Case "G" ' ALC + tubi Cu 1"
                                sRisultato = FA_SVirgoleCHAR_I(1.2)
                            Case "Q" ' ALC + tubi Cu 3/4
                                sRisultato = FA_SVirgoleCHAR_I(0.6)
                            Case Else
                                sRisultato = FA_SVirgoleCHAR_I(0.35)
                        End Select
                    Case 3 ' fz15-fz20=fz30
                        If sDescBat.Contains("fz15-") Then
                            sRisultato = "1,5"
                        End If
                        If sDescBat.Contains("fz20-") Then
                            sRisultato = "2,0"
                        End If
                        If sDescBat.Contains("fz30-") Then
                            sRisultato = "3,0"
                        End If

                    Case Else
                        sRisultato = ""
                End Select
            Case Else
                sRisultato = ""
        End Select

        Return sRisultato

    End Function

End Class
