' Classifies the air handler's coil sections and turns the result into the shared boolean flags in
' xActivateFields. BatterySetType scans UTA in order and picks at most one optional pre coil plus
' three ordered coils. It reads each chosen coil's class code from O and records it on the
' section. It then sets the type, step, humidity-probe and saturation-probe flags. QualityProbeSet
' only looks at the quality-probe and controller flags, so it does not depend on the coil scan.
' Both methods read flags such as bSauter, bCarel and the post modes, which must already be in
' xActivateFields before they run.
Imports System.Data.SqlClient
Imports SELLENIX.ModTrasl4
Imports System.Data.OleDb

Partial Public Class MyMSR


    ''' <summary>
    ''' Several later steps depend on the outcome of earlier ones. The scan fixes the indices, the
    ''' post-battery step marks the last coil, and the class codes decide the CouldBeElec values
    ''' that the saturation-probe rules need. Keep this order of steps.
    ''' </summary>
    Public Sub BatterySetType()

        '----------------------------------------------------------
        ' modifiche per tenere conto delle batterie non in ordine
        '----------------------------------------------------------
        Dim CSezPre As New xSection
        ' These hold the chosen sections. Each starts as a fresh xSection, so when no coil fills a
        ' role its numberSection comes from that empty instance.
        Dim CSezBa As New xSection
        Dim CSezPost As New xSection
        Dim CSezPostPost As New xSection

        ' Each flag is set once, by the first coil that fills its role; the scan takes a role only
        ' while its flag is still False.
        Dim fPre As Boolean = False
        Dim fBa As Boolean = False
        Dim fPost As Boolean = False
        Dim fPostPost As Boolean = False

        ' Each index stays -1 when its role is never filled. Use it with UTA(...) only behind the
        ' matching f flag.
        Dim iPre As Integer = -1
        Dim iBa As Integer = -1
        Dim iPost As Integer = -1
        Dim iPostPost As Integer = -1
        ' i counts only the sections that pass the unit filter, and it is the value stored into
        ' the role indices.
        Dim i As Integer = 0
        ' This is the ordinal written to numberBatteryInOrder. The pre coil gets 0, and the next
        ' coils get 1, 2 and 3 in scan order.
        Dim n As Integer = 1

        Dim PreCheck As Boolean = False
        Dim PostCheck As Boolean = False
        ' coil counts every coil given a role, the pre coil included, so it reaches at most 4.
        Dim coil As Integer = 0

        Dim nBA As Integer = -1
        Dim idBa As Integer = -1
        Dim nPost As Integer = -1
        Dim idPost As Integer = -1
        Dim nPostPost As Integer = -1
        Dim idPostPost As Integer = -1
        Dim xTypeBa As String = String.Empty
        Dim xTypePost As String = String.Empty
        Dim xTypePostPost As String = String.Empty

        '20201013 CONDIZIONE PRIMABATTERIA DA USARE SOLO X SAUTBTAND
        If xActivateFields("bSauter") And xActivateFields("bPreSauter") Then
            ' The first-coil flag holds only when bSauter and bPreSauter are both set. The
            ' post-battery step below can still clear it.
            xActivateFields("bPrimaBatteria") = True
        Else
            xActivateFields("bPrimaBatteria") = False
        End If

        ' bNotPre also turns PreCheck on, but the loop then refuses the pre role, so the first
        ' coil goes straight to the first ordered slot.
        If xActivateFields("bNotPre") Or xActivateFields("bPreCH1") Or xActivateFields("bPreCK1") Then
            PreCheck = True
        End If

        ' Any one summer, winter or integration post mode is enough to let the loop's last coil be
        ' marked as the post battery.
        If (xActivateFields("bPostEstivo") Or xActivateFields("bPostEstivoInvernale") Or xActivateFields("bPostInvernale") Or xActivateFields("bIntegrazioneInvernale") Or xActivateFields("bPostEstivoIntegrazioneInvernale")) Then
            PostCheck = True
        End If

        ' The loop keeps the first coil sections in UTA order. The fourth role is the third
        ' ordered coil, and once it is filled the loop stops.
        For Each xs As xSection In UTA
            ' Sections of unit Two are skipped and do not advance i.
            If xs.UN <> manageUnit.Two Then
                Select Case xs.name
                    ' Only these three section names count as coils. Other sections advance i but
                    ' keep their flags.
                    Case "WTH", "WTK", "WTE"

                        ' All three role flags are cleared on every coil before it is classified.
                        ' This is so a coil left out by Exit For or Continue For does not keep
                        ' values from an earlier run.
                        xs.preBattery = False
                        xs.postBattery = False
                        xs.promBattery = False
                        ' Only the first coil can become the pre coil. That happens when a pre
                        ' mode other than bNotPre is active.
                        If PreCheck And Not xActivateFields("bNotPre") And Not fPre Then
                            CSezPre = xs
                            xs.preBattery = True
                            xs.numberBatteryInOrder = 0
                            fPre = True
                            iPre = i
                            coil = coil + 1

                        Else

                            '20211122 issue 165165  se la ba dopo lo SATURAZIONE è antigelo, non fare break nel loop  
                            If O.GetValue("HDR.SLC.slcid") = 10000 And xs.antiFreezeRecBa And xActivateFields("bFirstBaFunctionFreeze") Then
                                ' With slcid 10000, an anti-freeze coil and
                                ' bFirstBaFunctionFreeze, the coil is passed over without a role.
                                ' i still advances so later indices stay in line with the scan.
                                i = i + 1
                                Continue For
                            End If


                            ' The first coil that is not pre becomes the first ordered coil. For
                            ' example, with pre active, WTH then WTK then WTE gives the orders 0,
                            ' 1 and 2.
                            If Not fBa Then
                                CSezBa = xs
                                fBa = True
                                iBa = i
                                xs.numberBatteryInOrder = n
                                n = n + 1
                                coil = coil + 1
                            Else
                                If Not fPost Then
                                    CSezPost = xs
                                    fPost = True
                                    iPost = i
                                    xs.numberBatteryInOrder = n
                                    n = n + 1
                                    coil = coil + 1

                                ElseIf Not fPostPost Then
                                    ' The third ordered coil ends the scan. Any coil after it gets
                                    ' no role, but its role flags were not cleared either, because
                                    ' the reset above never reaches it.
                                    CSezPostPost = xs

                                    fPostPost = True
                                    iPostPost = i
                                    xs.numberBatteryInOrder = n
                                    n = n + 1
                                    coil = coil + 1
                                    Exit For
                                End If
                            End If
                        End If
                End Select
                ' i grows for every section that passed the unit filter, including non-coil
                ' sections. This keeps it a running position.
                i = i + 1

            End If
        Next

        'Gestione sequenza PostBattery
        If PostCheck Then
            ' Only the last ordered coil found, the third before the second, is marked
            ' postBattery.
            If fPostPost = True Then
                UTA(iPostPost).postBattery = True
                ' batteryType is read here before the class-code step below assigns it. So it
                ' holds the value the section carried on entry.
                If UTA(iPostPost).batteryType = "CEE" Then xActivateFields("bPrimaBatteria") = False '20200116 forzato a false la bPrimaBatteria if CEE
            ElseIf fPost = True Then

                UTA(iPost).postBattery = True
                If UTA(iPost).batteryType = "CEE" And fPre Then xActivateFields("bPrimaBatteria") = False '20200116 forzato a false la bPrimaBatteria if CEE
            ElseIf Not fPre And coil = 2 Then
                UTA(iBa).postBattery = True
            End If

        End If

        'Recupero i riferimenti agli oggetti/sezioni batteria con indice ordinale
        nBA = CSezBa.numberSection
        nPost = CSezPost.numberSection
        nPostPost = CSezPostPost.numberSection

        'Inizializzazione variabili per binding pulsanti
        xActivateFields("bPrimaCH1") = False
        xActivateFields("bPrimaCH3") = False
        xActivateFields("bPrimaCH2") = False
        xActivateFields("bPrimaCK1") = False
        xActivateFields("bPrimaCK2") = False

        xActivateFields("bCH1") = False
        xActivateFields("bCH3") = False
        xActivateFields("bCH2") = False
        xActivateFields("bCK1") = False
        xActivateFields("bCK2") = False

        xActivateFields("bTerzaCH1") = False
        xActivateFields("bTerzaCH3") = False
        xActivateFields("bTerzaCH2") = False
        xActivateFields("bTerzaCK1") = False
        xActivateFields("bTerzaCK2") = False

        xActivateFields("bCEE") = False

        xActivateFields("bSondaHumRipresa") = False
        xActivateFields("bCarelCEE") = False
        xActivateFields("bSauterCEE") = False


        ' Each ordered coil is classified by the class code of its first component. For example,
        ' if NumberOfComponentAt(0) returns 7, the key read is "CO7.OUT.classkz".
        If fBa Then

            idBa = CSezBa.NumberOfComponentAt(0)
            xTypeBa = O.GetValue("CO" & idBa & ".OUT.classkz").ToString.Trim()

            Select Case xTypeBa

                Case "CH1"
                    xActivateFields("bPrimaCH1") = True
                    UTA(iBa).batteryType = "CH1"
                    ' When MOD2 is active on a CH1 or CK1 first coil, the coil is marked
                    ' promBattery and the return-humidity probe flag is raised.
                    If O.GetValue("CO" & idBa & ".INP.MOD2.active") = 1 Then
                        UTA(iBa).promBattery = True
                        xActivateFields("bSondaHumRipresa") = True
                    End If

                Case "CH3"
                    UTA(iBa).batteryType = "CH3"
                    xActivateFields("bPrimaCH3") = True

                Case "CEE"

                    ' With Sauter, an electric first coil enables bSauterCEE only when a second
                    ' coil exists. Later CEE coils may overwrite this value.
                    If xActivateFields("bSauter") Then
                        '2=BA, 3=pOST, 4=pOSTPOST
                        If fPost = True Then
                            xActivateFields("bSauterCEE") = True
                        Else
                            xActivateFields("bSauterCEE") = False
                        End If
                    End If

                    xActivateFields("bCEE") = True
                    UTA(iBa).batteryType = "CEE"
                    ' The step flags are only ever set to True here, and each matches one exact
                    ' trimmed steps value. A steps value of "4" counts only with bCarel; without
                    ' it, b4DOQ is forced False.
                    If O.GetValue("CO" & idBa & ".OUT.steps").ToString.Trim() = "1" Then

                        xActivateFields("b1DOQ") = True

                    End If
                    If O.GetValue("CO" & idBa & ".OUT.steps").ToString.Trim() = "2" Then

                        xActivateFields("b2DOQ") = True

                    End If
                    If O.GetValue("CO" & idBa & ".OUT.steps").ToString.Trim() = "3" Then

                        xActivateFields("b3DOQ") = True

                    End If
                    If xActivateFields("bCarel") = True Then
                        If O.GetValue("CO" & idBa & ".OUT.steps").ToString.Trim() = "4" Then

                            xActivateFields("b4DOQ") = True

                        End If
                    Else
                        xActivateFields("b4DOQ") = False
                    End If

                Case "CH2"
                    UTA(iBa).batteryType = "CH2"
                    xActivateFields("bPrimaCH2") = True


                Case "CK1"
                    xActivateFields("bPrimaCK1") = True
                    UTA(iBa).batteryType = "CK1"
                    If O.GetValue("CO" & idBa & ".INP.MOD2.active") = 1 Then
                        UTA(iBa).promBattery = True
                        xActivateFields("bSondaHumRipresa") = True
                    End If

                Case "CK2"
                    UTA(iBa).batteryType = "CK2"
                    xActivateFields("bPrimaCK2") = True

            End Select

        End If


        If fPost Then

            ' The second coil is classified the same way, but it sets the unprefixed CH/CK flags
            ' instead of the Prima ones.
            idPost = CSezPost.NumberOfComponentAt(0)
            xTypePost = O.GetValue("CO" & idPost & ".OUT.classkz").ToString.Trim()

            Select Case xTypePost

                Case "CH1"
                    UTA(iPost).batteryType = "CH1"
                    xActivateFields("bCH1") = True
                    If O.GetValue("CO" & idPost & ".INP.MOD2.active") = 1 Then
                        UTA(iPost).promBattery = True
                        xActivateFields("bSondaHumRipresa") = True
                    End If

                Case "CH3"

                    UTA(iPost).batteryType = "CH3"
                    xActivateFields("bCH3") = True

                Case "CEE"

                    ' For the second coil, both Sauter and Carel tie their CEE flag to the
                    ' presence of a third coil. With neither controller, both CEE flags are
                    ' cleared.
                    If xActivateFields("bSauter") Then
                        '2=BA, 3=pOST, 4=pOSTPOST
                        If fPostPost Then
                            xActivateFields("bSauterCEE") = True
                        Else
                            xActivateFields("bSauterCEE") = False
                        End If
                    ElseIf xActivateFields("bCarel") Then
                        If fPostPost Then
                            xActivateFields("bCarelCEE") = True
                        Else
                            xActivateFields("bCarelCEE") = False
                        End If
                    Else
                        xActivateFields("bSauterCEE") = False
                        xActivateFields("bCarelCEE") = False

                    End If

                    UTA(iPost).batteryType = "CEE"
                    ' The first electric coil met fills bCEE and the b?DOQ flags, and a later one
                    ' fills bCEE2 and the b?DOQ2 flags. For example, a first coil CEE with steps
                    ' "2" and a second CEE with steps "3" set b2DOQ and b3DOQ2.
                    If xActivateFields("bCEE") = False Then
                        xActivateFields("bCEE") = True


                        If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "1" Then

                            xActivateFields("b1DOQ") = True

                        End If
                        If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "2" Then

                            xActivateFields("b2DOQ") = True

                        End If
                        If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "3" Then

                            xActivateFields("b3DOQ") = True

                        End If
                        If xActivateFields("bCarel") = True Then
                            If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "4" Then

                                xActivateFields("b4DOQ") = True

                            End If
                        Else
                            xActivateFields("b4DOQ") = False
                        End If



                    Else
                        ' The second coil reaches this branch only when bCEE was already True,
                        ' that is, when the first coil was also CEE.
                        xActivateFields("bCEE2") = True

                        If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "1" Then

                            xActivateFields("b1DOQ2") = True

                        End If
                        If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "2" Then

                            xActivateFields("b2DOQ2") = True

                        End If
                        If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "3" Then

                            xActivateFields("b3DOQ2") = True

                        End If
                        If xActivateFields("bCarel") = True Then
                            If O.GetValue("CO" & idPost & ".OUT.steps").ToString.Trim() = "4" Then

                                xActivateFields("b4DOQ2") = True

                            End If
                        Else
                            xActivateFields("b4DOQ2") = False
                        End If

                    End If


                Case "CH2"
                    UTA(iPost).batteryType = "CH2"
                    xActivateFields("bCH2") = True

                Case "CK1"
                    xActivateFields("bCK1") = True
                    UTA(iPost).batteryType = "CK1"
                    If O.GetValue("CO" & idPost & ".INP.MOD2.active") = 1 Then
                        UTA(iPost).promBattery = True
                    End If

                Case "CK2"
                    UTA(iPost).batteryType = "CK2"
                    xActivateFields("bCK2") = True


            End Select

        End If

        If fPostPost Then

            idPostPost = CSezPostPost.NumberOfComponentAt(0)
            ' The third coil sets only the Terza type flags. A CH1 or CK1 here does not check
            ' MOD2, so it never becomes promBattery.
            xTypePostPost = O.GetValue("CO" & idPostPost & ".OUT.classkz").ToString.Trim()

            Select Case xTypePostPost

                Case "CH1"
                    UTA(iPostPost).batteryType = "CH1"
                    xActivateFields("bTerzaCH1") = True

                Case "CH3"
                    UTA(iPostPost).batteryType = "CH3"
                    xActivateFields("bTerzaCH3") = True

                Case "CEE"
                    ' Any electric third coil enables bSauterCEE under Sauter, overriding what the
                    ' earlier coils set.
                    If xActivateFields("bSauter") Then
                        '2=BA, 3=pOST, 4=pOSTPOST
                        xActivateFields("bSauterCEE") = True
                    Else
                        xActivateFields("bSauterCEE") = False
                    End If
                    UTA(iPostPost).batteryType = "CEE"
                    If xActivateFields("bCEE") = False Then
                        xActivateFields("bCEE") = True

                        If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "1" Then

                            xActivateFields("b1DOQ") = True

                        End If
                        If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "2" Then

                            xActivateFields("b2DOQ") = True

                        End If
                        If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "3" Then

                            xActivateFields("b3DOQ") = True

                        End If
                        If xActivateFields("bCarel") = True Then
                            If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "4" Then

                                xActivateFields("b4DOQ") = True

                            End If
                        Else
                            xActivateFields("b4DOQ") = False
                        End If

                    Else
                        xActivateFields("bCEE2") = True

                        If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "1" Then

                            xActivateFields("b1DOQ2") = True

                        End If
                        If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "2" Then

                            xActivateFields("b2DOQ2") = True

                        End If
                        If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "3" Then

                            xActivateFields("b3DOQ2") = True

                        End If
                        If xActivateFields("bCarel") = True Then
                            If O.GetValue("CO" & idPostPost & ".OUT.steps").ToString.Trim() = "4" Then

                                xActivateFields("b4DOQ2") = True

                            End If
                        Else
                            xActivateFields("b4DOQ2") = False
                        End If

                    End If

                Case "CH2"
                    UTA(iPostPost).batteryType = "CH2"
                    xActivateFields("bTerzaCH2") = True

                Case "CK1"
                    UTA(iPostPost).batteryType = "CK1"
                    xActivateFields("bTerzaCK1") = True

                Case "CK2"
                    UTA(iPostPost).batteryType = "CK2"
                    xActivateFields("bTerzaCK2") = True

            End Select
        End If

        ' A role counts as possibly electric unless its class code is CK1 or CK2. A role that was
        ' never filled stays True.
        Dim baCouldBeElec As Boolean = True
        Dim postCouldBeElec As Boolean = True
        Dim postPostCouldBeElec As Boolean = True



        If fBa Then
            If xTypeBa = "CK1" OrElse xTypeBa = "CK2" Then
                baCouldBeElec = False
            End If
        End If

        If fPost Then
            If xTypePost = "CK1" OrElse xTypePost = "CK2" Then
                postCouldBeElec = False
            End If

        End If

        If fPostPost Then
            If xTypePostPost = "CK1" OrElse xTypePostPost = "CK2" Then
                postPostCouldBeElec = False
            End If
        End If


        ' Only the Sauter branch can raise the saturation probe. The Carel branch and the fallback
        ' branch only clear it.
        If xActivateFields("bSauter") Then

            If fPre Then
                If xActivateFields("bSondaSatSi") Then
                End If
            Else
                ' With no pre coil and three ordered coils, the probe is raised only for this
                ' pattern: first coil not CK, second coil CK, third coil not CK. In that case the
                ' second coil is marked as the probe's predecessor.
                If Not fPre And fPostPost Then

                    If baCouldBeElec AndAlso Not postCouldBeElec AndAlso postPostCouldBeElec Then

                        xActivateFields("bSondaSaturazione") = True
                        UTA(iPost).predForSatProbe = True
                    End If
                ElseIf Not fPre And fPost Then
                    'CKS 4529: condiz. invertita. Devo verificare solo che non ci sia
                    'la pre/prom e/o che non ci sia una post che non sia ep.
                    If (Not baCouldBeElec Or UTA(iBa).promBattery) And postCouldBeElec Then
                        ' With no pre coil and two ordered coils, the probe goes after the first
                        ' coil when that coil is CK or promBattery and the second is not CK. Any
                        ' other pair clears the probe and the first coil's mark.
                        xActivateFields("bSondaSaturazione") = True
                        UTA(iBa).predForSatProbe = True
                        xActivateFields("bNotSatVisible") = True
                    Else
                        xActivateFields("bSondaSaturazione") = False
                        UTA(iBa).predForSatProbe = False
                    End If

                End If
            End If

        ElseIf xActivateFields("bCarel") = True Then

            ' Under Carel, only the three-coil and two-coil patterns clear the probe flag and the
            ' predecessor mark. Other layouts leave them unchanged.
            If fPostPost = True Then

                If baCouldBeElec And Not postCouldBeElec And UTA(iPostPost).postBattery Then
                    xActivateFields("bSondaSaturazione") = False
                    UTA(iPost).predForSatProbe = False

                End If

            ElseIf fPost = True Then
                ' This uses the postBattery mark set earlier. A second coil that is the post
                ' battery meets the condition even when it is CK.
                If (Not baCouldBeElec Or UTA(iBa).promBattery) And (UTA(iPost).postBattery Or postCouldBeElec) Then
                    xActivateFields("bSondaSaturazione") = False
                    UTA(iBa).predForSatProbe = False

                End If
            Else
                xActivateFields("bSondaSaturazione") = False

                If fPost = True Then

                    UTA(iPost).predForSatProbe = False
                End If
            End If

        Else
            ' Without Sauter or Carel, no saturation probe is used. The second coil's predecessor
            ' mark is cleared when that coil exists.
            xActivateFields("bSondaSaturazione") = False
            If fPost = True Then

                UTA(iPost).predForSatProbe = False
            End If
        End If

        ' This step runs only with bPostBA. It requires an ambient humidity probe when a summer
        ' post mode or free cooling is active.
        If xActivateFields("bPostBA") = True Then
            If xActivateFields("bPostEstivo") Or xActivateFields("bPostEstivoInvernale") Or xActivateFields("bPostEstivoIntegrazioneInvernale") Or xActivateFields("bFreeCoolTH") Then
                ' The empty branch leaves the mandatory flags untouched when an ambient, channel
                ' or combined humidity probe is already selected.
                If xActivateFields("bSiSondaHumAmbiente") Or xActivateFields("bSondaHumARcanale") Or xActivateFields("bSondaHumTempAmb") Then
                Else
                    ' Double-flow units use bProbeHumObl, and other units use bSondaHumAmbObb.
                    ' Only one of the two is raised in this path.
                    If doubleFlowUta = True Then
                        xActivateFields("bProbeHumObl") = True
                    Else
                        xActivateFields("bSondaHumAmbObb") = True
                    End If
                End If
            Else
                ' With no qualifying post mode, both mandatory flags are cleared, whichever unit
                ' type is in use.
                xActivateFields("bProbeHumObl") = False
                xActivateFields("bSondaHumAmbObb") = False
            End If

        End If

    End Sub


    ''' <summary>
    ''' Decides whether air-quality settings can be shown, then raises an error flag for each
    ''' quality mode chosen while they cannot be shown.
    ''' </summary>
    Public Sub QualityProbeSet()

        ' Visibility needs at least one VOC or CO2 probe, in the room or the duct, together with
        ' bCarel. Under any other controller it is False even when probes are present.
        If xActivateFields("bVocAmbiente") Or xActivateFields("bVocCanale") Or xActivateFields("bCo2Ambiente") Or xActivateFields("bCo2Canale") Then

            '20200130 aggiungo bCarel
            If xActivateFields("bCarel") Then
                xActivateFields("bQualityVisible") = True
            Else
                xActivateFields("bQualityVisible") = False
            End If

        Else
            xActivateFields("bQualityVisible") = False
        End If

        ' Each of the three quality modes gets its own error flag, which is True only when that
        ' mode is on and visibility is False. For example, bAirQualityMan on with bCarel off sets
        ' bErrorQualityModeMan.
        If xActivateFields("bAirQuality") And Not xActivateFields("bQualityVisible") Then
            xActivateFields("bErrorQualityMode") = True
        Else
            xActivateFields("bErrorQualityMode") = False
        End If
        If xActivateFields("bAirQualityMan") And Not xActivateFields("bQualityVisible") Then
            xActivateFields("bErrorQualityModeMan") = True
        Else
            xActivateFields("bErrorQualityModeMan") = False
        End If
        If xActivateFields("bAirQualityRip") And Not xActivateFields("bQualityVisible") Then
            xActivateFields("bErrorQualityModeRip") = True
        Else
            xActivateFields("bErrorQualityModeRip") = False
        End If

    End Sub


End Class
