' Works out which control-panel options and questions apply to the configured unit, and checks
' that the combination can be built. CoSet reads component data through O.GetValue and
' O.ExecuteString, walks every section of UTA and every component in it, and switches keys of the
' shared xActivateFields map on or off. Coil components move the counter countComponentBA and set
' position markers. After the walk, those markers decide the post-coil questions and which coil
' sequences are accepted. A failed rule sets criticalError and overwrites criticalErrorString, so
' only the last failing rule's text survives; warnings work the same way through warningAllert and
' warningString.
Imports SELLENIX.Condivise_.CondiviseF
Imports DrakeUI.Framework
Imports System.Math


Partial Public Class MyMSR


    ''' <summary>
    ''' Nothing here clears criticalError, and many keys of xActivateFields are only ever switched
    ''' one way in this method, so values from an earlier call stay in force unless the baseline
    ''' block below resets them. The method also reads keys it never writes, such as bSoloPotenza,
    ''' bFirstBaFunction and bFreeCoolTH, so its outcome depends on what the map holds on entry.
    ''' </summary>
    Sub CoSet()

        ' Stays True until the first coil of any kind (CH1, CK1, CEE, CH2, CK2 or CH3) is met in
        ' either unit, so only that first coil can raise a pre-coil flag; CH2, CK2 and CH3 clear
        ' it without raising one.
        Dim firstSequenceBA As Boolean = True
        ' Position of the next coil in the sequence. Each coil branch picks its sub-case 0 to 3
        ' from the current value, and only coils in manageUnit.One sections increment it, so a
        ' coil in the second unit reuses the position of the next supply coil. The position
        ' branches only exist for 0 to 3, so CH1, CK1, CEE, CH2 and CH3 stop it at 4; only CK2 can
        ' push it past 4.
        Dim countComponentBA As Integer = 0

        ' Position markers: each records that some coil landed at a given position in a given
        ' mode. For example, a CH1 met at position 1 whose MOD2.active is 1 sets
        ' baChilledCoolingWantAndWaterActive, while a CEE or CH2 at the same position sets
        ' baChilledWantAndWaterActive. The sequence rules after the walk test these markers in
        ' combination.
        Dim baWantCooling As Boolean = False
        Dim baChilledWantAndWaterActive As Boolean = False

        ' Set when the coil at position 0 is a CH1 or CK1 with MOD2.active equal to 1; the
        ' two-coil rules after the walk accept it wherever a cleared antiFreeze is accepted.
        Dim baChilledCoolingWatodeActive As Boolean = False
        Dim baChilledCoolingWantAndWaterActive As Boolean = False

        Dim baCondensingWantAndWaterActive As Boolean = False
        ' Only the CEE branch sets this. It marks that an electric heater has already claimed the
        ' first-heater role, so a later CEE at positions 1 to 3 takes the second-heater path, and
        ' the three-coil rule refuses its extra questions when it is set.
        Dim baCondensingWantodeActive As Boolean = False

        Dim baSurriscaldataWantodeActive As Boolean = False
        Dim baSurriscaldataWantAndWaterActive As Boolean = False

        ' Set by the coil that lands at position 3 (a CEE, CH2, CH3, or a CH1 without MOD2); the
        ' four-coil rule requires it.
        Dim baCeeElActive As Boolean = False

        Dim baActiveNum As Integer = 0

        ' Set True by a CH1 without MOD2, a first CEE, a CH2 or a CH3 at position 0, and set False
        ' there by a CK1 without MOD2. It then decides whether a later CH1 takes the freeze role
        ' and feeds every coil-sequence rule after the walk.
        Dim antiFreeze As Boolean = False
        Dim baCEEMod As Boolean = False
        ' Counts CEE components across all sections, not per section. Each CEE stores the running
        ' total in its section's numberOfCEE, so with one heater in the first section and two in
        ' the second, those sections end with 1 and 3.
        Dim specificNumCoilCEE As Integer = 0

        ' Index, taken from countSectionCEE, of the section holding the coil that made the freeze
        ' check mandatory; with AntiFreezeSectionNeeded it is compared after the walk with
        ' antiFreezeSondaSection, which must be exactly one higher.
        Dim AntiFreezeSector As Integer = 0
        Dim AntiFreezeSectionNeeded As Boolean = False

        ' Records that a coil has already been marked predForFreezeProbe, so a CH1 at position 1
        ' does not claim the freeze role a second time.
        Dim AntifreezeEseguito As Boolean = False

        ' Index of the first section containing a CFR. It stays 0 when none is found, and since
        ' AntiFreezeSector + 1 is at least 2, a needed freeze frame then always fails the check.
        Dim antiFreezeSondaSection As Integer = 0

        ' Declared without a value, so it starts at 0 and becomes 1 on the first section; it
        ' counts every section, not only those holding a CEE.
        Dim countSectionCEE As Integer
        ' Set when a heat-recovery component (CPT, CPTD or CRT) reports airflows that differ from
        ' the unit airflows; after the walk it demands the recirculation damper, raises a warning
        ' and adds an accessory.
        Dim partialRec As Boolean = False

        ' Overwritten by every CH1, CK1, CEE, CH2, CK2 and CH3, so after the walk it holds the
        ' value of the last coil met: True for CH1, CEE, CH3 and a CH2 without MOD2, False for
        ' CK1, CK2 and a CH2 with MOD2. The post-coil block only runs when it ends True.
        Dim baCooling As Boolean = False
        Dim baCoolingBA As Boolean = False

        Dim soloCieca As Boolean = False

        ' Start at -100 and are reloaded from medte and medta by each CH1 or CK1 before use. Being
        ' Integers, fractional readings are rounded on assignment with halves to even, so 94.5
        ' becomes 94 and stays under the 95 threshold, while 94.6 becomes 95 and reaches it.
        Dim lowY As Integer = -100
        Dim hiY As Integer = -100
        Dim flowAri As Double = 0
        Dim flowAriAE As Double = 0
        Dim flowAriE As Double = 0

        Dim check1 As Boolean = False
        Dim check2 As Boolean = False
        ' Counts recirculation dampers, both Damper components of air type 5 and the recirculation
        ' damper components; more than one raises a critical error after the walk.
        Dim countDamper As Integer = 0

        ' True once any recirculation damper is found; the double-flow free-cooling rule tests it
        ' instead of bDamperRic.
        Dim FuncSerrRic As Boolean = False

        Dim flagRecProbes As Boolean = False
        Dim flagHumidificatorPresence As Boolean = False

        ' Per-unit fan facts gathered from CFANF and frequency controller components. isEc* mark
        ' an ecmot of 1 or 3, freqControl* a frequency controller, codeKFan* that a CFANF exists,
        ' and codeKV* that its fsdesign is 1. They live for the whole method, so once set for a
        ' unit they stay set for later fans and for the rules after the walk.
        Dim isEcVe As Boolean = False
        Dim isEcVr As Boolean = False
        Dim freqControl As Boolean = False
        Dim freqControlRip As Boolean = False
        Dim codeKFanVe As Boolean = False
        Dim codeKFanVr As Boolean = False
        Dim codeKVe As Boolean = False
        Dim codeKVr As Boolean = False

        ' CInt throws if GD.CER.id does not hold a number. The two list tests on the next lines
        ' can also set soloCieca, and none of the three ever clears it.
        If CInt(O.GetValue("GD.CER.id").ToString.Trim) = 3 Then soloCieca = True
        If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOF}") Then soloCieca = True
        If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOFS}") Then soloCieca = True

        Dim exitBaFunction As Boolean = False

        ' Antigelo BA

        If O.GetValue("HDR.SLC.slcid") = 10000 Then
            ' Runs before the baseline assignments below, so any of the keys listed there that it
            ' writes are overwritten. The same slcid test inside the loop decides whether sections
            ' flagged antiFreezeRecBa are skipped.
            Me.AntiFreezeBARec()
        End If


        'warning allert

        warningAllert = False
        ' Reset on each call; every later warning replaces the text, so only the last one assigned
        ' is kept.
        warningString = "Allert"

        ' Baseline for this run: these eleven keys get fixed start values, while every other key
        ' keeps whatever value it had on entry until a rule below writes it.
        xActivateFields("bSondaTempAntigelo") = True
        xActivateFields("bConstantInEnvCarel") = True
        xActivateFields("bConstantInChannelQ") = True
        xActivateFields("bPressostatoObb") = False
        xActivateFields("bPressostatoFanMandata") = False
        xActivateFields("bPressostatoFanRipresa") = False
        xActivateFields("bSauterMR") = False
        xActivateFields("bInvWithEC") = False
        xActivateFields("bInvWithEcRip") = False
        xActivateFields("bInvWithEcMan") = False
        xActivateFields("bInvWithACnonABB") = False

        If soloCieca = True Then
            xActivateFields("bSoloCieca") = True

        End If

        ' Single-flow units take the room temperature probe, and with the brand key tested on the
        ' next line it also becomes mandatory; a Damper of air type 5 or a recirculation damper
        ' later switches the probe question off again.
        If doubleFlowUta = False Then
            xActivateFields("bSondaTempAmbienteQ") = True
            If xActivateFields("bCarel") = True Then xActivateFields("bSondaTempAmbObb") = True
        End If

        If doubleFlowUta = True Then xActivateFields("bSondaHumAR") = True

        ' First pass, in UTA order. The order matters because countSectionCEE, firstSequenceBA and
        ' countComponentBA all depend on the sequence in which sections and components are met.
        For Each oSection As xSection In UTA

            countSectionCEE += 1

            ' The AM and AE temperature probes are switched on here for supply-unit sections and
            ' never switched off in this method.
            If oSection.UN = manageUnit.One Then
                xActivateFields("bSondaTempAM") = True
                xActivateFields("bSondaHumAM ") = True
                xActivateFields("bSondaTempAE") = True

                If xActivateFields("bCarel") = True Then xActivateFields("bSondaHumAE") = True Else xActivateFields("bSondaHumAE") = False

            End If

            ' Components are visited in their section order; NumberOfComponentAt turns the 0-based
            ' position into the number used to build the CO and SC keys.
            For countcomponent = 0 To oSection.components.Count - 1

                Dim ComponentNumber As Integer = oSection.NumberOfComponentAt(countcomponent)

                ' When slcid is 10000, the section is flagged antiFreezeRecBa and
                ' bFirstBaFunctionFreeze is on, the empty Then branch skips every component of the
                ' section, so its coils neither move countComponentBA nor raise any flag.
                If O.GetValue("HDR.SLC.slcid") = 10000 And oSection.antiFreezeRecBa = True AndAlso xActivateFields("bFirstBaFunctionFreeze") = True Then

                Else

                    Dim mycomp = oSection.ComponentAt(countcomponent)

                    ' Component codes not listed below fall through without effect.
                    Select Case mycomp

                        Case "CH1"

                            lowY = O.GetValue("CO" & ComponentNumber & ".OUT.medte")
                            hiY = O.GetValue("CO" & ComponentNumber & ".OUT.medta")


                            ' First coil of the whole unit: raises the pre-coil question and the
                            ' freeze flag. With medtyp 0 it also makes the freeze check mandatory
                            ' and records this section for the freeze-frame rule after the walk; a
                            ' reading of 95 or more then marks the frame as needed.
                            If firstSequenceBA = True Then
                                xActivateFields("bPreCH1Q") = True
                                firstSequenceBA = False

                                xActivateFields("bAntigeloBA") = True


                                If O.GetValue("CO" & ComponentNumber & ".INP.medtyp") = 0 Then
                                    xActivateFields("bObbFreezeBA") = True
                                    AntiFreezeSector = countSectionCEE
                                    If lowY >= 95 Or hiY >= 95 Then AntiFreezeSectionNeeded = True
                                End If





                                ' The valve and fitting flags only apply while both readings stay
                                ' below 95. For example, medte 80 and medta 90 set bValvCorrPre,
                                ' and a conin of 65 or less adds bRaccMontatiPre.
                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorrPre") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontatiPre") = True
                                End If


                            End If


                            If oSection.UN = manageUnit.One Then baActiveNum = baActiveNum + 1
                            baWantCooling = True


                            ' Position 0. antiFreeze can only already be True here if a coil in
                            ' the second unit took position 0 without moving the counter;
                            ' otherwise this coil is marked predForFreezeProbe and the freeze role
                            ' is taken.
                            If countComponentBA = 0 Then

                                If antiFreeze = False Then
                                    oSection.predForFreezeProbe = True
                                    AntifreezeEseguito = True
                                End If

                                ' A MOD2.active of 1 marks position 0 through
                                ' baChilledCoolingWatodeActive and leaves antiFreeze as it was;
                                ' any other value sets antiFreeze.
                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baChilledCoolingWatodeActive = True
                                Else
                                    antiFreeze = True
                                End If

                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorr1") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontati1") = True
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                            ElseIf countComponentBA = 1 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baChilledCoolingWantAndWaterActive = True
                                Else
                                    baChilledWantAndWaterActive = True
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                                ' The second coil takes the freeze role only when the first did
                                ' not. A first CH1 with MOD2 active leaves antiFreeze False but
                                ' has already set AntifreezeEseguito, so this block is skipped. A
                                ' first CK1 without MOD2 leaves both False, so this coil is
                                ' marked.
                                If antiFreeze = False And AntifreezeEseguito = False Then

                                    xActivateFields("bAntigeloBA") = True
                                    If O.GetValue("CO" & ComponentNumber & ".INP.medtyp") = 0 Then
                                        xActivateFields("bObbFreezeBA") = True
                                        AntiFreezeSector = countSectionCEE
                                        If lowY >= 95 Or hiY >= 95 Then AntiFreezeSectionNeeded = True
                                    End If

                                    oSection.predForFreezeProbe = True
                                    AntifreezeEseguito = True

                                End If

                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorr2") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontati2") = True
                                End If

                            ElseIf countComponentBA = 2 Then

                                ' Position 2 records its marker and the third set of valve flags;
                                ' it never touches the freeze state.
                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baSurriscaldataWantAndWaterActive = True
                                Else
                                    baSurriscaldataWantodeActive = True
                                End If

                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorr3") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontati3") = True
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                            ElseIf countComponentBA = 3 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baCondensingWantAndWaterActive = True
                                Else
                                    baCeeElActive = True
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1


                                If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then
                                End If
                            End If

                            baCooling = True


                            ' Unlike the per-position flags, this general fittings flag is raised
                            ' for every CH1 with a conin of 65 or less, whatever medte and medta
                            ' are.
                            If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontati") = True

                        ' CK1 follows the same position scheme as CH1, but raises freeze flags
                        ' only when MOD2.active is 1, and it always leaves baCooling False.
                        Case "CK1"
                            lowY = O.GetValue("CO" & ComponentNumber & ".OUT.medte")
                            hiY = O.GetValue("CO" & ComponentNumber & ".OUT.medta")

                            If firstSequenceBA = True Then
                                xActivateFields("bPreCK1Q") = True
                                firstSequenceBA = False

                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    xActivateFields("bAntigeloBA") = True

                                    If O.GetValue("CO" & ComponentNumber & ".INP.medtyp") = 0 Then
                                        xActivateFields("bObbFreezeBA") = True
                                        AntiFreezeSector = countSectionCEE
                                        If lowY >= 95 Or hiY >= 95 Then AntiFreezeSectionNeeded = True
                                    End If

                                End If

                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorrPre") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontatiPre") = True
                                End If

                            End If

                            If oSection.UN = manageUnit.One Then baActiveNum = baActiveNum + 1
                            baWantCooling = False


                            ' At position 0, a CK1 with MOD2 takes the freeze role directly, while
                            ' one without MOD2 explicitly clears antiFreeze; the sequence rules
                            ' after the walk test that cleared value.
                            If countComponentBA = 0 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baChilledCoolingWatodeActive = True
                                    xActivateFields("bAntigeloBA") = True

                                    If O.GetValue("CO" & ComponentNumber & ".INP.medtyp") = 0 Then
                                        xActivateFields("bObbFreezeBA") = True
                                        AntiFreezeSector = countSectionCEE
                                        If lowY >= 95 Or hiY >= 95 Then AntiFreezeSectionNeeded = True
                                    End If

                                    oSection.predForFreezeProbe = True
                                    AntifreezeEseguito = True

                                Else
                                    antiFreeze = False

                                End If

                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorr1") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontati1") = True
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                            ElseIf countComponentBA = 1 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baChilledCoolingWantAndWaterActive = True
                                Else
                                    baChilledWantAndWaterActive = False
                                End If

                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorr2") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontati2") = True
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                            ElseIf countComponentBA = 2 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baSurriscaldataWantAndWaterActive = True
                                Else
                                    baSurriscaldataWantodeActive = False
                                End If

                                If Not (lowY >= 95 Or hiY >= 95) Then
                                    xActivateFields("bValvCorr3") = True
                                    If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then xActivateFields("bRaccMontati3") = True
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                            ElseIf countComponentBA = 3 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                    baCondensingWantAndWaterActive = True
                                Else
                                    baCeeElActive = False
                                End If


                                If O.GetValue("CO" & ComponentNumber & ".OUT.conin") <= 65 Then
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                            End If

                            baCooling = False

                        ' Electric heater. Every NeedNeutral call in this method passes the phases
                        ' value first and the voltage value second. maxp is converted with CInt
                        ' before being stored in a Double, so propel is always a whole number.
                        Case "CEE"
                            Dim spe As String = O.GetValue("CO" & ComponentNumber & ".OUT.phases")
                            Dim tpe As String = O.GetValue("CO" & ComponentNumber & ".OUT.volt")
                            Dim propel As Double = CInt(O.GetValue("CO" & ComponentNumber & ".OUT.maxp"))
                            Dim stepel As Integer = O.GetValue("CO" & ComponentNumber & ".OUT.steps")

                            If myQE.NeedNeutral(spe, tpe, numbPhaseAndVoltUTA) Then xActivateFields("bNeutro") = True

                            If firstSequenceBA = True Then
                                xActivateFields("bPreCEEQ") = True

                                firstSequenceBA = False
                            End If

                            If oSection.UN = manageUnit.One Then
                                xActivateFields("bPressostatoObb") = True
                            ElseIf oSection.UN = manageUnit.Two Then
                                xActivateFields("bPressostatoObb1") = True

                            End If

                            If oSection.UN = manageUnit.One Then baActiveNum = baActiveNum + 1
                            baWantCooling = True

                            ' Position 0: the first heater claims baCondensingWantodeActive and
                            ' sets antiFreeze. A maximum power of 49 or less with a single step
                            ' raises bCEEModQ, so maxp 45 with steps 1 raises it, while maxp 45
                            ' with steps 2 does not.
                            If countComponentBA = 0 Then

                                If baCondensingWantodeActive = False Then
                                    baCondensingWantodeActive = True
                                    antiFreeze = True

                                    If propel <= 49 And stepel = 1 Then
                                        xActivateFields("bCEEModQ") = True

                                    End If
                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 1 Then
                                ' At position 1, a heater that finds no earlier heater becomes the
                                ' first one and sets baCEEMod. A second heater instead shows the
                                ' message box and sets the flag below it when the brand key on
                                ' that line is on, and its small-power test raises bCEE2ModQ
                                ' rather than bCEEModQ.
                                baChilledWantAndWaterActive = True
                                If baCondensingWantodeActive = False Then
                                    baCEEMod = True
                                    baCondensingWantodeActive = True

                                    If propel <= 49 And stepel = 1 Then
                                        xActivateFields("bCEEModQ") = True
                                    End If

                                Else
                                    If xActivateFields("bSauter") = True Then
                                        ' The message box waits for the user and, on its own, does
                                        ' not set criticalError.
                                        MsgBox("Number of Electric Heaters not allowed")
                                        xActivateFields("bSauterCEE") = True
                                    End If
                                    If propel <= 49 And stepel = 1 Then xActivateFields("bCEE2ModQ") = True

                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 2 Then
                                ' Positions 2 and 3 mark their position but never claim
                                ' baCondensingWantodeActive; the heater only chooses between the
                                ' first-heater and second-heater question.
                                baSurriscaldataWantodeActive = True
                                If baCondensingWantodeActive = False Then
                                    If propel <= 49 And stepel = 1 Then
                                        xActivateFields("bCEEModQ") = True
                                    End If
                                Else
                                    If xActivateFields("bSauter") = True Then
                                        MsgBox("Number of Electric Heaters not allowed")
                                        xActivateFields("bSauterCEE") = True
                                    End If
                                    If propel <= 49 And stepel = 1 Then xActivateFields("bCEE2ModQ") = True

                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 3 Then

                                baCeeElActive = True

                                If baCondensingWantodeActive = False Then
                                    If propel <= 49 And stepel = 1 Then
                                        xActivateFields("bCEEModQ") = True
                                    End If
                                Else
                                    If xActivateFields("bSauter") = True Then
                                        MsgBox("Number of Electric Heaters not allowed")
                                        xActivateFields("bSauterCEE") = True
                                    End If
                                    If propel <= 49 And stepel = 1 Then xActivateFields("bCEE2ModQ") = True

                                End If

                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            End If

                            baCooling = True

                            specificNumCoilCEE += 1
                            oSection.numberOfCEE = specificNumCoilCEE

                            ' Each heater switches bConstantInChannelQ off unless the brand key on
                            ' the next line is set; a recirculation damper found anywhere switches
                            ' it off again after the walk.
                            xActivateFields("bConstantInChannelQ") = False
                            If xActivateFields("bSauter") = True Then xActivateFields("bConstantInChannelQ") = True


                        ' CH2 takes positions like CH3, but without pre-coil, valve or
                        ' pressure-switch flags. Its baCooling follows MOD2, and it always raises
                        ' the warning below, replacing any earlier warning text.
                        Case "CH2"


                            If firstSequenceBA = True Then
                                firstSequenceBA = False
                            End If


                            If oSection.UN = manageUnit.One Then baActiveNum = baActiveNum + 1
                            baWantCooling = True

                            If countComponentBA = 0 Then
                                antiFreeze = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 1 Then
                                baChilledWantAndWaterActive = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 2 Then
                                baSurriscaldataWantodeActive = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 3 Then
                                baCeeElActive = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            End If


                            If O.GetValue("CO" & ComponentNumber & ".INP.MOD2.active") = 1 Then
                                baCooling = False
                            Else
                                baCooling = True
                            End If
                            warningAllert = True

                            ' Message texts here and below follow the user language; any language
                            ' other than Italian or French gets English.
                            Select Case SistemaAircalc.idLanguage
                                Case LanguageSelection.Italiano

                                    warningString = "Le batterie a condensazione NON sono gestite nella regolazione"
                                Case LanguageSelection.French
                                    warningString = "Les batteries à condensation ne sont PAS gérées dans la réglementation"

                                Case Else
                                    warningString = "Condensing Coils are NOT managed in the regulation"
                            End Select

                        ' CK2 advances the counter for a supply-unit section whatever the position
                        ' and records no position marker, which makes it the only coil that can
                        ' push countComponentBA past 4.
                        Case "CK2"


                            If firstSequenceBA = True Then
                                firstSequenceBA = False
                            End If

                            If oSection.UN = manageUnit.One Then baActiveNum = baActiveNum + 1
                            baWantCooling = False

                            If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1

                            baCooling = False

                            exitBaFunction = True
                            If xActivateFields("bSauter") = True Then
                                xActivateFields("bAhuKitQ") = True
                            End If
                        ' CH3 takes the same positions as CH2, always leaves baCooling True, and
                        ' makes the pressure switch of its unit mandatory.
                        Case "CH3"


                            If firstSequenceBA = True Then
                                firstSequenceBA = False
                            End If

                            If oSection.UN = manageUnit.One Then baActiveNum = baActiveNum + 1

                            baWantCooling = True

                            If countComponentBA = 0 Then
                                antiFreeze = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 1 Then
                                baChilledWantAndWaterActive = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 2 Then
                                baSurriscaldataWantodeActive = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            ElseIf countComponentBA = 3 Then
                                baCeeElActive = True
                                If oSection.UN = manageUnit.One Then countComponentBA = countComponentBA + 1
                            End If

                            baCooling = True

                            If oSection.UN = manageUnit.One Then
                                xActivateFields("bPressostatoObb") = True
                            ElseIf oSection.UN = manageUnit.Two Then
                                xActivateFields("bPressostatoObb1") = True

                            End If

                        ' The damper's air type is read indirectly: SC{n}.pid gives the number of
                        ' the OP entry whose OUT.airtyp and OUT.airflow are used. Air type 5 is
                        ' handled as a recirculation damper, and types 1 and 3 as the AE and E
                        ' dampers.
                        Case "Damper" 'questo è a damper RE


                            Dim ncDamper As Integer = oSection.NumberOfComponentAt(countcomponent)
                            If O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airtyp") = 5 Then
                                xActivateFields("bDamperRic") = True
                                flowAri = O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airflow")
                                FuncSerrRic = True
                                xActivateFields("bSondaHumAR") = True
                                xActivateFields("bSondaTempAmbienteQ") = False
                                countDamper = countDamper + 1

                            End If

                            If O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airtyp") <> 5 Then
                                If O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airtyp") = 1 Then
                                    xActivateFields("bDamperAE") = True
                                    flowAriAE = O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airflow")
                                ElseIf O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airtyp") = 3 Then
                                    xActivateFields("bDamperE") = True
                                    flowAriE = O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airflow")

                                ElseIf oSection.lastSE And oSection.UN = manageUnit.One Or oSection.firstSE And oSection.UN = manageUnit.Two Or O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".OUT.airtyp") = 4 Then
                                    ' And binds tighter than Or, so bDamperMR is raised for the
                                    ' last section of unit One, the first section of unit Two, or
                                    ' any damper of air type 4.
                                    xActivateFields("bDamperMR") = True

                                    ' With the brand key tested here, the flag on the inner lines
                                    ' is raised when no on/off actuator option is chosen for the
                                    ' other outside dampers: E or AE in double-flow units, AE
                                    ' alone in single-flow units. bDamperAE is never cleared in
                                    ' this method, so it reflects an AE damper met earlier in the
                                    ' walk or a value already in the map.
                                    If xActivateFields("bSauter") = True Then

                                        If doubleFlowUta = True Then
                                            Dim check As Boolean = False

                                            If xActivateFields("bOnOffConMollaSerrandaE") = True Or xActivateFields("bOnOffSenzaMollaSerrandaE") = True Then check = True
                                            If xActivateFields("bOnOffConMollaSerrandaAE") = True Or xActivateFields("bOnOffSenzaMollaSerrandaAE") = True Then check = True
                                            If check = False Then xActivateFields("bSauterMR") = True

                                        Else

                                            If xActivateFields("bDamperAE") = True Then
                                                If xActivateFields("bOnOffConMollaSerrandaAE") = True Or xActivateFields("bOnOffSenzaMollaSerrandaAE") = True Then
                                                Else
                                                    xActivateFields("bSauterMR") = True
                                                End If
                                            End If

                                        End If
                                    End If
                                Else

                                    ' Any other damper is classified by its accessories. OP.ac
                                    ' holds a comma-separated list of accessory numbers, each
                                    ' looked up through AC{n}.OUT.textext. BYPASS or BYPASS3 sets
                                    ' check2 and BYPASS2 sets check1; any of them makes this a
                                    ' bypass damper rather than an ordinary one.
                                    Dim check As Boolean = False

                                    Try

                                        Dim acty As String = CStr(O.GetValue("OP" & O.GetValue("SC" & ncDamper & ".pid") & ".ac"))
                                        Dim arr() As String

                                        arr = Split(acty, ",") ' Il carattere di separazione potrebbe variare
                                        Dim upLimit As Integer = arr.Length - 1

                                        For ix As Integer = 0 To upLimit

                                            ' Empty entries are skipped, so a list such as
                                            ' "12,,7," yields only 12 and 7.
                                            If arr(ix) = "" Then
                                                Continue For
                                            Else
                                                ' The entry is converted to Integer here. If that
                                                ' conversion or a lookup throws, the Catch shows the
                                                ' message, the remaining entries are not examined,
                                                ' and check keeps the value set so far.
                                                Dim nAcc As Integer = arr(ix)
                                                Dim typeName As String = O.GetValue("AC" & nAcc & ".OUT.textext")

                                                Select Case typeName

                                                    Case "BYPASS", "BYPASS3"
                                                        check = True
                                                        check2 = True

                                                    Case "BYPASS2"
                                                        check = True
                                                        check1 = True

                                                End Select

                                            End If

                                        Next

                                    Catch ex As Exception
                                        MsgBox(ex.Message & vbCrLf & "Contact Contoso's IT Department")

                                    End Try

                                    If check = True Then

                                        xActivateFields("bDamperBY") = True

                                    Else
                                        xActivateFields("bDamperO") = True

                                    End If

                                End If
                            End If

                            ' A damper with internal 0 and apos 1 is rejected with the message
                            ' below; the same test is repeated for the two external bypass damper
                            ' types.
                            If O.GetValue("SC" & ncDamper & ".INP.internal") = 0 AndAlso O.GetValue("SC" & ncDamper & ".INP.apos") = 1 Then
                                criticalError = True
                                Select Case SistemaAircalc.idLanguage
                                    Case LanguageSelection.Italiano
                                        criticalErrorString = "Serranda esterna con perno interno non è possibile.Selezionare il perno esterno."
                                    Case LanguageSelection.French
                                        criticalErrorString = "Il n'est pas possible d'avoir un volet roulant extérieur avec un pivot interne. Sélectionner la goupille externe du volet roulant! "
                                    Case Else
                                        criticalErrorString = "External damper with internal shaft is not possible! Select external shaft!"
                                End Select

                            End If

                        Case "Bypass-dampers"

                            xActivateFields("bDamperBY") = True
                            xActivateFields("bBypassOnOffSenzaMolla") = True

                        Case "Bypass-dampers ExtMan"

                            xActivateFields("bDamperBY") = True
                            xActivateFields("bBypassOnOffConMolla") = True
                            check1 = True
                            Dim ncDamper As Integer = oSection.NumberOfComponentAt(countcomponent)
                            If O.GetValue("SC" & ncDamper & ".INP.internal") = 0 AndAlso O.GetValue("SC" & ncDamper & ".INP.apos") = 1 Then
                                criticalError = True
                                Select Case SistemaAircalc.idLanguage
                                    Case LanguageSelection.Italiano
                                        criticalErrorString = "Serranda esterna con perno interno non è possibile.Selezionare il perno esterno."
                                    Case LanguageSelection.French
                                        criticalErrorString = "Il n'est pas possible d'avoir un volet roulant extérieur avec un pivot interne. Sélectionner la goupille externe du volet roulant! "
                                    Case Else
                                        criticalErrorString = "External damper with internal shaft is not possible! Select external shaft!"
                                End Select
                            End If

                        Case "Bypass-dampers ExtRip"

                            xActivateFields("bDamperBY") = True
                            xActivateFields("bBypassOnOffConMolla") = True
                            check2 = True

                            Dim ncDamper As Integer = oSection.NumberOfComponentAt(countcomponent)
                            If O.GetValue("SC" & ncDamper & ".INP.internal") = 0 AndAlso O.GetValue("SC" & ncDamper & ".INP.apos") = 1 Then
                                criticalError = True


                                Select Case SistemaAircalc.idLanguage
                                    Case LanguageSelection.Italiano
                                        criticalErrorString = "Serranda esterna con perno interno non è possibile.Selezionare il perno esterno."
                                    Case LanguageSelection.French
                                        criticalErrorString = "Il n'est pas possible d'avoir un volet roulant extérieur avec un pivot interne. Sélectionner la goupille externe du volet roulant! "
                                    Case Else
                                        criticalErrorString = "External damper with internal shaft is not possible! Select external shaft!"
                                End Select
                            End If

                        ' Airflow from velocity and size: width and height are divided by 1000,
                        ' then multiplied by velo and 3600 and rounded. For velo 2.5, width 800
                        ' and height 600 this gives 2.5 × 0.8 × 0.6 × 3600 = 4320. Unlike a Damper
                        ' of air type 5, this branch does not raise bSondaHumAR.
                        Case "recircle air damper", "Bypass Damper circulate air"

                            xActivateFields("bDamperRic") = True
                            Dim NumeroComponente As Integer = oSection.NumberOfComponentAt(countcomponent)
                            Dim velo As Double = O.GetValue("SC" & NumeroComponente & ".OUT.velo")
                            Dim espo As Double = O.GetValue("SC" & NumeroComponente & ".OUT.width") / 1000
                            Dim altezzo As Double = O.GetValue("SC" & NumeroComponente & ".OUT.height") / 1000

                            flowAri = Round(velo * espo * altezzo * 3600)
                            FuncSerrRic = True
                            xActivateFields("bSondaTempAmbienteQ") = False
                            countDamper = countDamper + 1

                        Case "Bypass Damper exhaust air", "Bypass Damper supply air"

                            xActivateFields("bDamperBY") = True
                            xActivateFields("bBypassOnOffConMolla") = True
                            xActivateFields("bBypassOnOffSenzaMolla") = True

                        Case "Fail-Safe Damper"

                            xActivateFields("bDamperFailSafe") = True


                        ' Humidifiers make the humidity probe mandatory, and single-flow units
                        ' also need the room humidity probe. Every humidifier also makes the
                        ' pressure switch of its unit mandatory.
                        Case "CDB", "CHPH", "CWB"
                            xActivateFields("bProbeHumObl") = True
                            xActivateFields("bSondaTempAR") = True
                            flagHumidificatorPresence = True
                            If doubleFlowUta = False Then xActivateFields("bSondaHumAmbObb") = True

                            If oSection.ComponentAt(countcomponent) = "CDB" Then

                                Dim name As String = O.GetValue("CO" & ComponentNumber & ".OUT.name")
                                Dim fabid As String = O.GetValue("CO" & ComponentNumber & ".INP.fabid")

                                ' A supplier id of "103" raises the critical error whose text
                                ' names the supplier that cannot be used.
                                If fabid = "103" Then
                                    criticalError = True
                                    Select Case SistemaAircalc.idLanguage
                                        Case LanguageSelection.Italiano
                                            criticalErrorString = "MSR non disponibile con Condair. Cambiare fornitore dell'umidificatore."
                                        Case LanguageSelection.French
                                            criticalErrorString = "MSR non disponible avec Condair. Changer de fournisseur d'humidificateurs."
                                        Case Else
                                            criticalErrorString = "MSR not available with Condair. Change humidifier supplier."
                                    End Select
                                End If

                                xActivateFields("bCDB") = True
                                xActivateFields("bCDB1") = True

                                If O.GetValue("CO" & ComponentNumber & ".INP.type") <> 3 Then
                                    xActivateFields("bCablStdDB") = True
                                Else
                                    xActivateFields("bOnlyLancia") = True
                                End If

                                If O.GetValue("CO" & ComponentNumber & ".OUT.volt") <> 0 Then

                                    ' The voltage text is looked up by voltid. Its first character
                                    ' is passed where other components pass phases, and characters
                                    ' 2 to 4 where they pass the voltage. A text shaped like
                                    ' "3x400+N" gives "3" and "400", and the "+N" test also sets
                                    ' bNeutro. A text shorter than five characters makes Substring
                                    ' throw.
                                    Dim volt As String = O.ExecuteString("{MI:LOOKUP;VoltText;tblEEVolt;VoltID={CO" & ComponentNumber & ".OUT.voltid}}")
                                    Dim spe As String = volt.Substring(0, 1)
                                    Dim tpe As String = volt.Substring(2, 3)

                                    If volt.Contains("+N") Then xActivateFields("bNeutro") = True

                                    If myQE.NeedNeutral(spe, tpe, numbPhaseAndVoltUTA) Then xActivateFields("bNeutro") = True

                                End If

                            End If

                            If oSection.ComponentAt(countcomponent) = "CHPH" Then


                                xActivateFields("bCHPH") = True
                                Dim spr As String = O.GetValue("CO" & ComponentNumber & ".OUT.PUS.phases")
                                Dim tpr As String = O.GetValue("CO" & ComponentNumber & ".OUT.PUS.volt")

                                If myQE.NeedNeutral(spr, tpr, numbPhaseAndVoltUTA) Then xActivateFields("bNeutro") = True

                            End If

                            If oSection.UN = manageUnit.One Then
                                xActivateFields("bPressostatoObb") = True
                            ElseIf oSection.UN = manageUnit.Two Then
                                xActivateFields("bPressostatoObb1") = True

                            End If


                        ' Filters raise the supply or return filter flag according to the unit of
                        ' their section; CFK does so only when its mtpid is 36.
                        Case "CFT", "CFH", "CFA", "CFTH"
                            If oSection.UN = manageUnit.One Then
                                xActivateFields("bFiltroMandata") = True
                            ElseIf oSection.UN = manageUnit.Two Then
                                xActivateFields("bFiltroRipresa") = True
                            End If
                        Case "CFK"
                            If O.GetValue("CO" & ComponentNumber & ".OUT.mtpid") = 36 Then
                                If oSection.UN = manageUnit.One Then
                                    xActivateFields("bFiltroMandata") = True
                                ElseIf oSection.UN = manageUnit.Two Then
                                    xActivateFields("bFiltroRipresa") = True
                                End If
                            End If
                        Case "CFE"
                            xActivateFields("bNeutro") = True

                            If oSection.UN = manageUnit.One Then
                                xActivateFields("bPressostatoObb") = True
                            End If
                        ' The brand key decides bAntigeloREC. The partial-recovery test needs both
                        ' unit airflows above 0, and flAR is only read in double-flow units, so
                        ' single-flow units never reach it.
                        Case "CPT", "CPTD"

                            Dim flAM As Integer = 0
                            Dim flAR As Integer = 0

                            Dim flAMWMD As Integer = 0
                            Dim flARWMD As Integer = 0
                            Dim flSMWMD As Integer = 0
                            Dim flEVWMD As Integer = 0

                            If xActivateFields("bCarel") = True Then
                                xActivateFields("bAntigeloREC") = True
                            Else
                                xActivateFields("bAntigeloREC") = False
                            End If

                            xActivateFields("bProbeTemp") = True
                            xActivateFields("bProbeTempAEObb") = True
                            flagRecProbes = True

                            flAM = O.GetValue("UN1.airflow")

                            If doubleFlowUta = True Then flAR = O.GetValue("UN2.airflow")

                            flAMWMD = O.GetValue("CO" & ComponentNumber & ".OUT.WMD.aflow1")
                            flARWMD = O.GetValue("CO" & ComponentNumber & ".OUT.WMD.aflow2")
                            flSMWMD = O.GetValue("CO" & ComponentNumber & ".OUT.SMD.aflow1")
                            flEVWMD = O.GetValue("CO" & ComponentNumber & ".OUT.SMD.aflow2")


                            If flAM > 0 And flAR > 0 Then
                                ' With WMD active, any difference between the WMD airflows and the
                                ' unit airflows marks partial recovery: UN1 5000 and UN2 5000
                                ' against WMD 4000 and 5000 does. The SMD test works the same way.
                                ' All values are held as Integers, so fractional airflows are
                                ' rounded before the comparison.
                                If O.GetValue("CO" & ComponentNumber & ".INP.WMD.active") = 1 Then
                                    If flAMWMD <> flAM Or flARWMD <> flAR Then
                                        partialRec = True
                                        myQE.recuperoParziale = True
                                    End If
                                End If

                                If O.GetValue("CO" & ComponentNumber & ".INP.SMD.active") = 1 Then
                                    If flSMWMD <> flAM Or flEVWMD <> flAR Then
                                        partialRec = True
                                        myQE.recuperoParziale = True
                                    End If
                                End If

                            End If


                        Case "CRT"

                            If xActivateFields("bCarel") = True Then
                                xActivateFields("bAntigeloREC") = True
                            Else
                                xActivateFields("bAntigeloREC") = False
                            End If

                            xActivateFields("bProbeTemp") = True
                            xActivateFields("bProbeTempAEObb") = True

                            ' MOT.volt goes into spr and MOT.phases into tpr, so NeedNeutral still
                            ' gets phases first; the test is skipped when either value is the text
                            ' "0".
                            Dim spr As String = O.GetValue("CO" & ComponentNumber & ".OUT.MOT.volt")
                            Dim tpr As String = O.GetValue("CO" & ComponentNumber & ".OUT.MOT.phases")

                            Dim varariableVprMotorREC As String = O.GetValue("CO" & ComponentNumber & ".INP.REG.ctrlid")

                            If spr <> "0" And tpr <> "0" Then
                                If myQE.NeedNeutral(tpr, spr, numbPhaseAndVoltUTA) Then xActivateFields("bNeutro") = True
                            End If

                            ' OrElse matters here: a ctrlid of "?" ends the test before the
                            ' numeric comparison with 0 is tried. Either case raises the
                            ' control-type error below.
                            If varariableVprMotorREC = "?" OrElse varariableVprMotorREC = 0 Then

                                criticalError = True

                                Select Case SistemaAircalc.idLanguage
                                    Case LanguageSelection.Italiano
                                        criticalErrorString = "Recuperatore rotativo: selezionare variabile 'controllo tipo' --> velocità costante o variabile"
                                    Case LanguageSelection.French
                                        criticalErrorString = "Échangeur de chaleur rotatif : Choisissez le type de contrôle --> vitesse constante ou vitesse variable"
                                    Case Else
                                        criticalErrorString = "Rotary heat exchanger: Choose control type --> constant speed or variable speed"
                                End Select


                            End If

                            flagRecProbes = True

                            Dim flAM As Integer = 0
                            Dim flAR As Integer = 0

                            Dim flAMWMD As Integer = 0
                            Dim flARWMD As Integer = 0
                            Dim flSMWMD As Integer = 0
                            Dim flEVWMD As Integer = 0


                            ' For fabid 111, rec is the sixth dash-separated part of the name and
                            ' reg is the first comma-separated part of rgtyp. reg is replaced by
                            ' the second part when that part, trimmed, is longer than two
                            ' characters, which also sets bNeutro. The name therefore needs at
                            ' least six parts and rgtyp at least one comma.
                            If O.GetValue("CO" & ComponentNumber & ".OUT.FAB.fabid") = 111 Then

                                Dim OriginalRecuperator As String = O.GetValue("CO" & ComponentNumber & ".OUT.name")
                                Dim rec As String = StringEx.Split(OriginalRecuperator, "-", False)(5)                           ' Split function is in framework
                                Dim reg As String = O.GetValue("CO" & ComponentNumber & ".OUT.rgtyp").split(",")(0)

                                If O.GetValue("CO" & ComponentNumber & ".OUT.rgtyp").split(",")(1).trim.length > 2 Then

                                    reg = O.GetValue("CO" & ComponentNumber & ".OUT.rgtyp").split(",")(1).trim
                                    xActivateFields("bNeutro") = True

                                End If

                                ' Long codes starting with N are cut to five characters, so
                                ' "NABCDEFG" becomes "NABCD" before the lookup.
                                If reg.StartsWith("N") And reg.Length > 5 Then reg = reg.Substring(0, 5)

                                ' An empty answer from the shared lookup in CondiviseF raises the
                                ' controller-data warning and assumes the neutral is needed.
                                If CondiviseF.HovalRotRec(rec, reg, 3) = String.Empty Then

                                    warningAllert = True
                                    Select Case SistemaAircalc.idLanguage
                                        Case LanguageSelection.Italiano
                                            warningString = "Controllare i dati del controllore del recuperatore. Possibile presenza del Neutro!"
                                        Case LanguageSelection.French
                                            warningString = "Vérifiez les données du contrôleur d'échange thermique. Présence possible du Neutre"
                                        Case Else
                                            warningString = "Check the data of the heat exchange controller. Possible presence of the Neutral"
                                    End Select

                                    xActivateFields("bNeutro") = True
                                End If

                            End If

                            flAM = O.GetValue("UN1.airflow")

                            If doubleFlowUta = True Then flAR = O.GetValue("UN2.airflow")

                            flAMWMD = O.GetValue("CO" & ComponentNumber & ".OUT.WMD.aflow1")
                            flARWMD = O.GetValue("CO" & ComponentNumber & ".OUT.WMD.aflow2")
                            flSMWMD = O.GetValue("CO" & ComponentNumber & ".OUT.SMD.aflow1")
                            flEVWMD = O.GetValue("CO" & ComponentNumber & ".OUT.SMD.aflow2")

                            If flAM > 0 And flAR > 0 Then


                                If O.GetValue("CO" & ComponentNumber & ".INP.WMD.active") = 1 Then
                                    If flAMWMD <> flAM Or flARWMD <> flAR Then
                                        partialRec = True
                                        myQE.recuperoParziale = True
                                    End If
                                End If

                                If O.GetValue("CO" & ComponentNumber & ".INP.SMD.active") = 1 Then
                                    If flSMWMD <> flAM Or flEVWMD <> flAR Then

                                        partialRec = True
                                        myQE.recuperoParziale = True
                                    End If
                                End If

                            End If


                        Case "CKV"
                            xActivateFields("bPompaCKV") = True
                            xActivateFields("bProbeTemp") = True
                            xActivateFields("bProbeTempAEObb") = True

                        ' Voltage, phases and ecmot are read from the component right after the
                        ' fan (countcomponent + 1), so that component must carry them. powerFan
                        ' multiplies fqta by rqta; above 1, the fan needs pmode 1 or fsdesign 1,
                        ' and both together are rejected below, so exactly one is required.
                        Case "CFANF"

                            Dim numeroComp As Integer = oSection.NumberOfComponentAt(countcomponent + 1)

                            Dim spr As String = O.GetValue("CO" & numeroComp & ".OUT.volt")
                            Dim tpr As Object = O.GetValue("CO" & numeroComp & ".OUT.phases")
                            Dim isPresenceFreq As Boolean = False

                            Dim powerFan As Integer = O.GetValue("CO" & ComponentNumber & ".INP.fqta") * O.GetValue("CO" & ComponentNumber & ".INP.rqta")

                            xActivateFields("bExistFan") = True
                            xActivateFields("bConstantAirflowQ") = True


                            If oSection.UN = manageUnit.One Then
                                codeKFanVe = True
                            ElseIf oSection.UN = manageUnit.Two Then
                                codeKFanVr = True
                            End If

                            ' In double-flow units, fsdesign 1 is recorded for the unit of the
                            ' section; in single-flow units, any fsdesign 1 counts as codeKVe.
                            If doubleFlowUta = True Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.fsdesign") = 1 AndAlso oSection.UN = manageUnit.One Then
                                    codeKVe = True
                                End If
                                If O.GetValue("CO" & ComponentNumber & ".INP.fsdesign") = 1 AndAlso oSection.UN = manageUnit.Two Then
                                    codeKVr = True
                                End If
                            Else
                                If O.GetValue("CO" & ComponentNumber & ".INP.fsdesign") = 1 Then
                                    codeKVe = True
                                End If
                            End If

                            ' fqta 2 and rqta 1 give 2, so pmode 1 or fsdesign 1 must be chosen;
                            ' with fqta 1 and rqta 1, only the check against choosing both
                            ' applies.
                            If powerFan > 1 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.pmode") <> 1 Then
                                    If O.GetValue("CO" & ComponentNumber & ".INP.fsdesign") <> 1 Then

                                        criticalError = True
                                        Select Case SistemaAircalc.idLanguage
                                            Case LanguageSelection.Italiano
                                                criticalErrorString = "Ventilatori: Scegliere la modalità in parallelo oppure l'opzione Fail-Safe."
                                            Case LanguageSelection.French
                                                criticalErrorString = "VENTILATEURS: Choisissez le mode parallèle ou l'option Fail-Safe."
                                            Case Else
                                                criticalErrorString = "FANS: Choose parallel mode or option Fail-Safe"
                                        End Select

                                    End If
                                End If
                            End If

                            If O.GetValue("CO" & ComponentNumber & ".INP.pmode") = 1 Then

                                If O.GetValue("CO" & ComponentNumber & ".INP.fsdesign") = 1 Then

                                    criticalError = True
                                    Select Case SistemaAircalc.idLanguage
                                        Case LanguageSelection.Italiano
                                            criticalErrorString = "Ventilatori: Scegliere la modalità in parallelo oppure l'opzione Fail-Safe.(una delle due scelte) "
                                        Case LanguageSelection.French
                                            criticalErrorString = "VENTILATEURS: Choisissez le mode parallèle ou l'option Fail-Safe.(un des deux choix)"
                                        Case Else
                                            criticalErrorString = "FANS: Choose parallel mode or option Fail-Safe.(one of two choices)"
                                    End Select
                                End If
                            End If

                            ' The K factor is looked up by the quoted fan name; an "ERROR" or
                            ' empty answer raises a critical error.
                            Dim chkKfactor As String = O.ExecuteString("{MI:Lookup;FanFavNzCoe;tblFanFAusVk;FanFavName=" & Chr(34) & "{CO" & ComponentNumber & ".OUT.name}" & Chr(34) & "}")

                            If chkKfactor = "ERROR" Or chkKfactor = String.Empty Then
                                criticalError = True
                                Select Case SistemaAircalc.idLanguage

                                    Case LanguageSelection.Italiano
                                        criticalErrorString = "Il k factor del ventilatore non è definito. Contattare l'ufficio tecnico."
                                    Case LanguageSelection.French
                                        criticalErrorString = "Le factor K du ventilateur n’est pas défini. Contacter le dpt technique."
                                    Case Else
                                        criticalErrorString = "The fan K factor is undefined. Please contact the factory."
                                End Select

                            End If

                            ' Frequency controller presence is judged per section, unlike the
                            ' ecmot flags, which accumulate over the walk.
                            If oSection.Contains("Frequency controler") Then
                                isPresenceFreq = True

                            End If

                            If myQE.NeedNeutral(tpr, spr, numbPhaseAndVoltUTA) Then xActivateFields("bNeutro") = True


                            ' An ecmot of 1 or 3 on the following component marks the fan's unit;
                            ' the flag then stays set for the rest of the method.
                            If O.GetValue("CO" & numeroComp & ".OUT.ecmot") = 1 Or O.GetValue("CO" & numeroComp & ".OUT.ecmot") = 3 Then
                                If oSection.UN = manageUnit.One Then
                                    isEcVe = True

                                ElseIf oSection.UN = manageUnit.Two Then
                                    isEcVr = True
                                End If
                            End If


                            ' With the brand key tested here, the plug-fan flag and the fan
                            ' pressure switch of the section's unit are raised. The fixed-speed
                            ' question is raised only when the key tested on that line is on and
                            ' fsdesign is not 1.
                            If xActivateFields("bCarel") = True Then

                                xActivateFields("bPlugFan") = True
                                xActivateFields("bPlugFanMan") = False
                                xActivateFields("bPlugFanRip") = False

                                If oSection.UN = manageUnit.One Then
                                    xActivateFields("bPressostatoFanMandata") = True
                                ElseIf oSection.UN = manageUnit.Two Then
                                    xActivateFields("bPressostatoFanRipresa") = True

                                End If


                                If xActivateFields("bCarelPco5") = True And O.GetValue("CO" & ComponentNumber & ".INP.fsdesign") <> 1 Then
                                    xActivateFields("bFixSpeedCarelQ") = True
                                Else
                                    xActivateFields("bFixSpeedCarelQ") = False
                                End If

                                If (isEcVe = True Or isEcVr = True) And (isPresenceFreq = True) Then xActivateFields("bInvWithEC") = True

                                If (isEcVe = True Or isEcVr = True) Then xActivateFields("bInvWithEC") = True
                            Else

                                ' With the other brand key, the plug-fan flag is set per unit and
                                ' the general plug-fan flag is switched off; a marked ecmot on
                                ' that unit raises its inverter flag.
                                If xActivateFields("bSauter") = True Then
                                    If oSection.UN = manageUnit.One Then
                                        xActivateFields("bPlugFanMan") = True
                                        xActivateFields("bPressostatoFanMandata") = False
                                        If isEcVe = True And (isPresenceFreq = True) Then xActivateFields("bInvWithEcMan") = True
                                        If (isEcVe = True) Then xActivateFields("bInvWithEcMan") = True

                                    ElseIf oSection.UN = manageUnit.Two Then
                                        xActivateFields("bPlugFanRip") = True

                                        If (isEcVr = True) And (isPresenceFreq = True) Then xActivateFields("bInvWithEcRip") = True

                                        If (isEcVr = True) Then xActivateFields("bInvWithEcRip") = True

                                    End If

                                    xActivateFields("bPlugFan") = False

                                End If

                            End If

                            ' With fsdesign 1 on either side and a frequency controller in the
                            ' section, a fan on a unit without a marked ecmot raises the flag
                            ' below when its controller's fqtid is neither 10 nor 15.
                            If codeKVe = True Or codeKVr = True Then

                                If isPresenceFreq = True Then

                                    If oSection.UN = manageUnit.One And isEcVe = False Then

                                        Dim numeroFreq As Integer = oSection.NumberOfComponentOf("Frequency controler")

                                        If Not (O.GetValue("SC" & numeroFreq & ".INP.fqtid") = 10 Or O.GetValue("SC" & numeroFreq & ".INP.fqtid") = 15) Then

                                            xActivateFields("bInvWithACnonABB") = True

                                        End If

                                    ElseIf oSection.UN = manageUnit.Two And isEcVr = False Then

                                        Dim numeroFreq As Integer = oSection.NumberOfComponentOf("Frequency controler")

                                        If Not (O.GetValue("SC" & numeroFreq & ".INP.fqtid") = 10 Or O.GetValue("SC" & numeroFreq & ".INP.fqtid") = 15) Then

                                            xActivateFields("bInvWithACnonABB") = True

                                        End If
                                    End If

                                End If

                            End If


                            ' Every CFANF switches the CO2 and VOC probes on; after the walk they
                            ' are recomputed when a brand key is set.
                            xActivateFields("bSondaCo2") = True
                            xActivateFields("bSondaVoc") = True

                        Case "CFANR"

                            xActivateFields("bExistFan") = True
                            xActivateFields("bCentrifugal") = True

                            If xActivateFields("bCarel") = True Then
                                If oSection.UN = manageUnit.One Then
                                    xActivateFields("bPressostatoFanMandata") = True
                                End If

                                If oSection.UN = manageUnit.Two Then
                                    xActivateFields("bPressostatoFanRipresa") = True
                                End If


                            Else

                            End If


                            xActivateFields("bSondaCo2") = True
                            xActivateFields("bSondaVoc") = True

                            ' Same K factor check as for CFANF, against the FanRav table.
                            Dim chkKfactor As String = O.ExecuteString("{MI:Lookup;FanRavNzCoe;tblFanRAusVk;FanRavName=" & Chr(34) & "{CO" & ComponentNumber & ".OUT.name}" & Chr(34) & "}")

                            If chkKfactor = "ERROR" Or chkKfactor = String.Empty Then
                                criticalError = True
                                Select Case SistemaAircalc.idLanguage

                                    Case LanguageSelection.Italiano
                                        criticalErrorString = "Il k factor del ventilatore non è definito. Contattare l'ufficio tecnico."
                                    Case LanguageSelection.French
                                        criticalErrorString = "Le factor K du ventilateur n’est pas défini. Contacter le dpt technique."
                                    Case Else
                                        criticalErrorString = "The fan K factor is undefined. Please contact the factory."

                                End Select

                            End If


                        ' A CFR swaps the freeze probe for the freeze thermostat and records the
                        ' first section that holds one; after the walk that section must come
                        ' right after the coil that needed the frame.
                        Case "CFR"
                            xActivateFields("bAntigeloBA") = True

                            xActivateFields("bTermostatoAntigelo") = True
                            xActivateFields("bSondaTempAntigelo") = False
                            baCoolingBA = True

                            If antiFreezeSondaSection = 0 Then antiFreezeSondaSection = countSectionCEE

                        Case "Illumination"

                            xActivateFields("bLuce") = True

                        Case "CUV"

                            xActivateFields("bAirKnight") = True
                            xActivateFields("bNeutro") = True
                            If oSection.UN = manageUnit.One Then
                                xActivateFields("bPressostatoObb") = True
                            End If

                        Case "UVSTICK"

                            xActivateFields("bNeutro") = True
                            If oSection.UN = manageUnit.One Then
                                xActivateFields("bPressostatoObb") = True
                            End If

                        Case "Frequency controler"

                            ' An ipid of 12 or 5 raises bVentForzataQE; the controller's voltage
                            ' and phases feed the neutral test like the other components.
                            If O.GetValue("SC" & ComponentNumber & ".OUT.ipid") = 12 Or O.GetValue("SC" & ComponentNumber & ".OUT.ipid") = 5 Then
                                xActivateFields("bVentForzataQE") = True
                            End If
                            Dim spr As String = O.GetValue("SC" & ComponentNumber & ".OUT.volt")
                            Dim tpr As Object = O.GetValue("SC" & ComponentNumber & ".OUT.phases")

                            If myQE.NeedNeutral(tpr, spr, numbPhaseAndVoltUTA) Then xActivateFields("bNeutro") = True

                            If oSection.UN = manageUnit.One Then
                                freqControl = True
                            ElseIf oSection.UN = manageUnit.Two Then
                                freqControlRip = True

                            End If


                    End Select

                End If


            Next
        Next

        '    Bypasses dampers e bypass damper external work together
        For Each oSection As xSection In UTA

            ' Second pass: a section holding both the internal bypass dampers and one of the
            ' external ones is accepted only when neither bypass actuator option is chosen.
            If oSection.Contains("Bypass-dampers") And (oSection.Contains("Bypass-dampers ExtMan") Or oSection.Contains("Bypass-dampers ExtRip")) Then

                If xActivateFields("bOnOffConMollaSerrandaBY") = True Or xActivateFields("bOnOffSenzaMollaSerrandaBY") = True Then
                    criticalError = True
                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano
                            criticalErrorString = "Configurazione con serranda bypass interna e serranda bypass esterna possibile solo se non e' selezionato il servocomando."
                        Case LanguageSelection.French
                            criticalErrorString = "La configuration avec un registre de dérivation interne et un registre de dérivation externe n'est possible que si aucun servomoteur n'est sélectionné."
                        Case Else
                            criticalErrorString = "The configuration with both the internal bypass damper and the external bypass damper is available only when no actuator is selected."

                    End Select

                End If

            End If

        Next

        ' bSerrRic and bNotSerrRic always end up opposite, following bDamperRic.
        If xActivateFields("bDamperRic") = True Then
            xActivateFields("bSerrRic") = True
            xActivateFields("bNotSerrRic") = False

        Else
            xActivateFields("bSerrRic") = False
            xActivateFields("bNotSerrRic") = True
        End If


        ' Free cooling needs recirculation plus an AE damper: double-flow units take the
        ' recirculation from FuncSerrRic, single-flow units from bDamperRic. When the condition
        ' fails, bFreeCool is not written and keeps its value from entry.
        If doubleFlowUta = True Then
            If FuncSerrRic = True And xActivateFields("bDamperAE") = True Then
                If xActivateFields("bCarel") = True Then
                    xActivateFields("bFreeCool") = True
                Else
                    xActivateFields("bFreeCool") = False

                End If
            End If
        Else
            If xActivateFields("bDamperAE") = True And xActivateFields("bDamperRic") = True Then
                If xActivateFields("bCarel") = True Then
                    xActivateFields("bFreeCool") = True
                Else
                    xActivateFields("bFreeCool") = False

                End If
            End If

        End If

        ' bFreeCoolSi is always written here, True exactly when any of the three free-cooling
        ' modes is chosen.
        If xActivateFields("bFreeCoolSummer") = True Or xActivateFields("bFreeHeatWinter") = True Or xActivateFields("bFreeCoolHeatSW") = True Then
            xActivateFields("bFreeCoolSi") = True
        Else
            xActivateFields("bFreeCoolSi") = False
        End If

        ' bFreeCoolTH needs a return-side set and an outside set. The return side takes AR
        ' temperature with AR channel humidity, a combined room probe, or room temperature with
        ' room humidity; the outside takes AE wire or channel temperature with AE channel
        ' humidity. AR channel temperature and humidity plus AE wire temperature and AE channel
        ' humidity pass both, so bNotAllProbes ends False.
        If xActivateFields("bFreeCoolTH") = True Then

            Dim check1Th As Boolean = False
            Dim check2Th As Boolean = False

            If (xActivateFields("bSondaTempARfilo") = True Or xActivateFields("bSondaTempARcanale") = True Or xActivateFields("bSondaTempARambiente") = True) And xActivateFields("bSondaHumARcanale") = True Then

                check1Th = True

            ElseIf xActivateFields("bSondaHumTempAmb") = True Then

                check1Th = True

            End If

            If xActivateFields("bSondaTempAmbiente") = True And xActivateFields("bSiSondaHumAmbiente") Then
                check1Th = True
            End If

            If (xActivateFields("bSondaTempAEfilo") = True Or xActivateFields("bSondaTempAEcanale") = True) And xActivateFields("bSondaHumAEcanale") = True Then
                check2Th = True
            End If

            If check1Th = True And check2Th = True Then
                xActivateFields("bNotAllProbes") = False
            Else
                xActivateFields("bNotAllProbes") = True
            End If

        Else
            xActivateFields("bNotAllProbes") = False
        End If


        'controllo post

        If countComponentBA > 1 And baCooling = True Then

            ' Reached with more than one coil when the last coil met left baCooling True; the
            ' count then refines the post questions.
            xActivateFields("bPostBA") = True

            ' Two coils: the post questions apply when the first coil did not set antiFreeze or
            ' had MOD2 active. The brand key decides three of them, and the other two are always
            ' raised.
            If countComponentBA = 2 Then
                If antiFreeze = False Or baChilledCoolingWatodeActive = True Then

                    If xActivateFields("bCarel") = True Then

                        xActivateFields("bPostEstivoQ") = True
                        xActivateFields("bPostInvernaleQ") = True
                        xActivateFields("bSoloIntegrazioneInvernaleQ") = True

                    Else
                        xActivateFields("bPostEstivoQ") = False
                        xActivateFields("bPostInvernaleQ") = False
                        xActivateFields("bSoloIntegrazioneInvernaleQ") = False

                    End If

                    xActivateFields("bPostEstivoIntegrazioneInvernaleQ") = True
                    xActivateFields("bPostEstivoInvernaleQ") = True

                End If

            ElseIf countComponentBA = 3 Then

                ' Three coils: the post questions apply when position 1 holds no non-MOD2 marker
                ' or holds a CH1 or CK1 with MOD2 active.
                If baChilledWantAndWaterActive = False Or baChilledCoolingWantAndWaterActive = True Then

                    If xActivateFields("bCarel") = True Then

                        xActivateFields("bPostEstivoQ") = True
                        xActivateFields("bPostInvernaleQ") = True
                        xActivateFields("bSoloIntegrazioneInvernaleQ") = True

                    Else
                        xActivateFields("bPostEstivoQ") = False
                        xActivateFields("bPostInvernaleQ") = False
                        xActivateFields("bSoloIntegrazioneInvernaleQ") = False

                    End If

                    xActivateFields("bPostEstivoIntegrazioneInvernaleQ") = True
                    xActivateFields("bPostEstivoInvernaleQ") = True

                End If

                ' A three-coil sequence with antiFreeze and both the position 1 and position 2
                ' markers set drops the post flag again.
                If antiFreeze = True Then
                    If baChilledWantAndWaterActive = True Then
                        If baSurriscaldataWantodeActive = True Then
                            xActivateFields("bPostBA") = False
                        End If
                    End If
                End If
            End If 'end if comp ba

        End If  'end if count comp ba > 1

        If partialRec = True Then


            ' Partial recovery requires the recirculation damper.
            If xActivateFields("bSerrRic") = False Then

                Select Case SistemaAircalc.idLanguage
                    Case LanguageSelection.Italiano
                        criticalErrorString = "Serranda di ricircolo obbligatoria con recupero parziale"
                    Case LanguageSelection.French
                        criticalErrorString = "Registre de recirculation obligatiore avec la récupération à débit d'air partiel"
                    Case Else
                        criticalErrorString = "Recirculation damper requires with partial heat recovery"
                End Select

                criticalError = True
            End If

            'generazine warning recupero parziale
            If SistemaAircalc.userLevel = 0 Or SistemaAircalc.userLevel = 1 Or SistemaAircalc.userLevel = 2 Then
                ' Only user levels 0 to 2 see this warning, which replaces any earlier warning
                ' text.
                warningAllert = True
                warningString = "RECUPERO PARZIALE"

            End If
            ' Testing Contains first keeps the accessory from being added a second time when CoSet
            ' runs again.
            If myQE.Accessories.Contains("Centrale con Recupero Parziale") = False Then myQE.AddAccessories("Centrale con Recupero Parziale")

        End If


        ' Three coils: the only accepted pattern is antiFreeze set, no
        ' baChilledWantAndWaterActive, and baSurriscaldataWantodeActive set. When no electric
        ' heater claimed a role, the two questions below are raised; any other pattern is an error
        ' unless bSoloPotenza is on.
        If countComponentBA = 3 Then

            If antiFreeze = True And baChilledWantAndWaterActive = False And baSurriscaldataWantodeActive = True Then

                If baCEEMod = False And baCondensingWantodeActive = False Then
                    xActivateFields("bSauterQ") = True
                    xActivateFields("bPreSauter") = True

                End If
            Else

                If xActivateFields("bSoloPotenza") = False Then

                    Select Case SistemaAircalc.idLanguage

                        Case LanguageSelection.Italiano
                            criticalErrorString = "La sequenza delle batterie non gestita con Carel"
                        Case LanguageSelection.French
                            criticalErrorString = "La séquence de batterie n'est pas gérée avec Carel"
                        Case Else
                            criticalErrorString = "The sequence of battery not allowed with Carel"


                    End Select
                    criticalError = True

                End If


            End If

            If xActivateFields("bSauter") = True Then
                ' This only shows a message box; it sets neither criticalError nor any key.
                If antiFreeze = False And baSurriscaldataWantodeActive = False Then MsgBox("Sauter: the sequence of battery not allowed")
            End If

        ElseIf countComponentBA = 2 Then

            ' Two coils: the question is raised when the first coil did not set antiFreeze or had
            ' MOD2 active, and position 1 holds a non-MOD2 coil or baCEEMod is set.
            If (antiFreeze = False Or baChilledCoolingWatodeActive = True) And (baChilledWantAndWaterActive = True Or baCEEMod = True) Then
                xActivateFields("bSauterQ") = True
            End If

            ' antiFreeze must already be False for this test to pass, so the last bracket always
            ' holds, and the rule fires exactly when neither antiFreeze nor
            ' baChilledWantAndWaterActive is set. The brand key is cleared even when bSoloPotenza
            ' spares the error.
            If antiFreeze = False And baChilledWantAndWaterActive = False And (antiFreeze = False Or baCEEMod = False) Then
                xActivateFields("bCarel") = False
                If xActivateFields("bSoloPotenza") = False Then
                    criticalError = True
                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano
                            criticalErrorString = "Non è possibile gestire due batterie fredde consecutive. Disponibile solo ID0000 con opzione sola potenza"
                        Case LanguageSelection.French
                            criticalErrorString = "Avec deux batteries froides il est obligatoire de choisir « seulement puissance » sur la question « ID0000 : Spécification du tableau électrique »."
                        Case Else
                            criticalErrorString = "Dual cooling coil is only currently possible with Electrical Panel Specification (ID0000). Please change ID0000 to Power Only."

                    End Select
                End If
            End If

            ' And binds tighter than Or, so four cases are accepted. These are antiFreeze with
            ' neither position-1 marker, no antiFreeze with baChilledWantAndWaterActive,
            ' baChilledCoolingWatodeActive with baChilledWantAndWaterActive, and antiFreeze with
            ' baChilledWantAndWaterActive. A CH1 without MOD2 followed by a CK1 with MOD2 matches
            ' none, so it fails unless bSoloPotenza is on.
            If antiFreeze = True And baChilledWantAndWaterActive = False And baChilledCoolingWantAndWaterActive = False Or antiFreeze = False And baChilledWantAndWaterActive = True Or baChilledCoolingWatodeActive = True And baChilledWantAndWaterActive = True Or antiFreeze = True And baChilledWantAndWaterActive = True Then
                ' ok

            Else
                If xActivateFields("bSoloPotenza") = False Then

                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano
                            criticalErrorString = "La sequenza delle batterie non gestita con Carel"
                        Case LanguageSelection.French
                            criticalErrorString = "La séquence de batterie n'est pas gérée avec Carel"
                        Case Else
                            criticalErrorString = "The sequence of battery not allowed with Carel"
                    End Select
                    criticalError = True
                End If

            End If


        ElseIf countComponentBA = 1 Then

            ' A single coil always raises this sequence question.
            xActivateFields("bSauterQ") = True

        ElseIf countComponentBA = 4 Then

            ' Four coils are accepted only as antiFreeze, position 1 and position 3 markers set,
            ' no position 2 marker, and bFirstBaFunction on. Otherwise the brand key and bPostBA
            ' are cleared and the error is raised; with bSoloPotenza on, nothing is checked.
            If xActivateFields("bSoloPotenza") = False Then


                If antiFreeze = True And baChilledWantAndWaterActive = True And baSurriscaldataWantodeActive = False And baCeeElActive = True And xActivateFields("bFirstBaFunction") = True Then

                    ' ok

                Else

                    xActivateFields("bCarel") = False
                    xActivateFields("bPostBA") = False


                    criticalError = True
                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano
                            criticalErrorString = "La regolazione non gestisce più di 3 batterie. Contattare l'ufficio tecnico."
                        Case LanguageSelection.French
                            criticalErrorString = "Le contrôle MSR ne permet de gérer qu’un nombre maximale de 3 batteries. Contacter le dpt technique."
                        Case Else
                            criticalErrorString = "MSR controls does not yet allow more than 3 coils. Please contact the factory."
                    End Select


                End If
            End If

        ElseIf countComponentBA >= 5 Then

            ' Five or more coils can only come from CK2 and are an error unless bSoloPotenza is
            ' on.
            If xActivateFields("bSoloPotenza") = False Then

                Select Case SistemaAircalc.idLanguage
                    Case LanguageSelection.Italiano
                        criticalErrorString = "La sequenza delle batterie non gestita con Carel"
                    Case LanguageSelection.French
                        criticalErrorString = "La séquence de batterie n'est pas gérée avec Carel"
                    Case Else
                        criticalErrorString = "The sequence of battery not allowed with Carel"
                End Select
                criticalError = True

            End If

        Else


        End If

        ' The brand key on this line cannot be combined with fsdesign 1 on either side.
        If xActivateFields("bSauter") = True And (codeKVe = True Or codeKVr = True) Then

            criticalError = True

            Select Case SistemaAircalc.idLanguage
                Case LanguageSelection.Italiano
                    criticalErrorString = "Fan fail-safe non abilitato con Sauter. Cambiare marca o selezionare funzionamento in parallelo."
                Case LanguageSelection.French
                    criticalErrorString = "Fan fail-safe n'est pas activée chez Sauter. Changez de marque ou sélectionnez le mode parallèle."
                Case Else
                    criticalErrorString = "Fan fail-safe not enabled with Sauter. Change brands or select parallel mode."
            End Select

        End If


        ' With a CFANF in both units of a double-flow unit, fsdesign 1 must be chosen on both
        ' sides or on neither.
        If doubleFlowUta = True Then
            If codeKFanVe = True And codeKFanVr = True Then
                If codeKVe = True And codeKVr = False Then
                    criticalError = True

                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano
                            criticalErrorString = "Fan fail-safe: Scegliere la stessa opzione in entrambi i flussi."
                        Case LanguageSelection.French
                            criticalErrorString = "Fan fail-safe: Choisissez la même option dans les deux flux."
                        Case Else
                            criticalErrorString = "Fan fail-safe: Choose the same option in both flow."
                    End Select

                ElseIf codeKVe = False And codeKVr = True Then
                    criticalError = True

                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano
                            criticalErrorString = "Fan fail-safe: Scegliere la stessa opzione in entrambi i flussi."
                        Case LanguageSelection.French
                            criticalErrorString = "Fan fail-safe: Choisissez la même option dans les deux flux."
                        Case Else
                            criticalErrorString = "Fan fail-safe: Choose the same option in both flow."
                    End Select
                End If
            End If

        End If
        ' Any marked ecmot combined with fsdesign 1 on either side switches the key below off; the
        ' ecmot and fsdesign flags need not belong to the same unit.
        If codeKVe = True Or codeKVr = True Then
            If isEcVe = True Then
                xActivateFields("bConstantInEnvCarel") = False
            End If
            If isEcVr = True Then
                xActivateFields("bConstantInEnvCarel") = False
            End If
        End If

        ' Double-flow units and any recirculation damper also switch the same key off, whatever
        ' the fans are.
        If doubleFlowUta = True Then xActivateFields("bConstantInEnvCarel") = False

        If xActivateFields("bDamperRic") = True Then xActivateFields("bConstantInEnvCarel") = False

        ' The fan pressure switch on the return side, together with the brand key, also makes the
        ' general pressure switch mandatory.
        If xActivateFields("bPressostatoFanAR") = True And xActivateFields("bCarel") = True Then
            xActivateFields("bPressostatoObb") = True
        End If

        '***** caso in cui manca il telaio antigelo *****

        If AntiFreezeSectionNeeded = True And (AntiFreezeSector + 1) <> antiFreezeSondaSection Then


            ' If the coil that needed the frame is in section 3, the first CFR must be in section
            ' 4; a CFR in section 2, or none at all, raises this error.
            criticalError = True

            Select Case SistemaAircalc.idLanguage
                Case LanguageSelection.Italiano
                    criticalErrorString = "Per la prima batteria ad acqua surriscaldata è obbligatorio il telaio antigelo. " _
                        & "Aggiungere il telaio o abbassare la temperatura del fluido"
                Case LanguageSelection.French
                    criticalErrorString = "Pour la première batterie à eau surchauffée, le cadre antigel est obligatoire. " _
                        & "Ajouter le cadre antigel ou abaisser la température du liquide"
                Case Else
                    criticalErrorString = "For the first superheated water coil, the anti-freeze frame is mandatory. " _
                        & "Add anti-freeze frame or lower fluid temperature."
            End Select

        End If

        ' codeKFan* come only from CFANF, so a unit whose fans are all CFANR falls to the last
        ' branch and needs a frequency controller in unit One. Otherwise, each unit with a CFANF
        ' needs its own controller, or bNoERP is raised.
        If xActivateFields("bCentrifugal") = True Then


            If doubleFlowUta = True And codeKFanVe = True And codeKFanVr = True Then

                If freqControl = True And freqControlRip = True Then
                Else
                    xActivateFields("bNoERP") = True
                End If


            ElseIf doubleFlowUta = True And codeKFanVe = True And codeKFanVr = False Then

                If freqControl = True Then

                Else
                    xActivateFields("bNoERP") = True
                End If
            ElseIf doubleFlowUta = True And codeKFanVr = True And codeKFanVe = False Then
                If freqControlRip = True Then
                Else
                    xActivateFields("bNoERP") = True
                End If


            Else

                If freqControl = True Then
                    ''ok
                Else
                    xActivateFields("bNoERP") = True
                End If

            End If
        End If

        ' Two recirculation dampers, of either kind and in any sections, already exceed the limit.
        If countDamper > 1 Then
            criticalError = True

            Select Case SistemaAircalc.idLanguage
                Case LanguageSelection.Italiano
                    criticalErrorString = "Numero di serrande di ricircolo non consentito. Rivedere il progetto."
                Case LanguageSelection.French
                    criticalErrorString = "Nombre de registres de recirculation non autorisés. Revoir le projet."
                Case Else
                    criticalErrorString = "Number of recirculation dampers not permitted. Review the project."
            End Select

        End If

        ' When a fan exists, the probes set in the fan branches are recomputed. With the brand key
        ' on the next line, they need the AE, E and recirculation dampers together; with the other
        ' brand key, they are always on; with neither, they keep their values.
        If xActivateFields("bExistFan") = True Then

            If xActivateFields("bSauter") = True Then

                If xActivateFields("bDamperAE") = True And xActivateFields("bDamperE") = True And xActivateFields("bDamperRic") = True Then
                    xActivateFields("bSondaVoc") = True
                    xActivateFields("bSondaCo2") = True

                Else
                    xActivateFields("bSondaVoc") = False
                    xActivateFields("bSondaCo2") = False

                End If

            ElseIf xActivateFields("bCarel") = True Then
                xActivateFields("bSondaVoc") = True
                xActivateFields("bSondaCo2") = True

            End If
        End If

        ' A recirculation damper switches off both constant-airflow questions, and with
        ' bConstantAirflow and partial recovery it also replaces the warning text.
        If xActivateFields("bDamperRic") = True Then
            xActivateFields("bConstantInChannelQ") = False
            xActivateFields("bConstantInEnvCarel") = False

            If xActivateFields("bConstantAirflow") = True And partialRec = True Then
                warningAllert = True

                Select Case SistemaAircalc.idLanguage
                    Case LanguageSelection.Italiano
                        warningString = "Attenzione, ricircolo con portata costante potrebbe generare errori"
                    Case LanguageSelection.French
                        warningString = "Attention : le recyclage à débit constant peut générer des erreurs."
                    Case Else
                        warningString = "Attention: recirculation with constant flow rate may generate errors."
                End Select

            End If


        End If

        ' With the first brand key, no change is made; with the other, bOnlyQAria depends on the
        ' dampers present.
        If xActivateFields("bVocAmbiente") = True Or xActivateFields("bVocCanale") = True Or xActivateFields("bCo2Ambiente") = True Or xActivateFields("bCo2Canale") = True Then

            If xActivateFields("bSauter") = True Then

                ' se sauter non c'è questa serranda regolazion disabilitata

            ElseIf xActivateFields("bCarel") = True Then

                ' And binds tighter than Or: the flag is raised when partialRec is set, when a
                ' double-flow unit lacks any of the AE, E and recirculation dampers, or when a
                ' single-flow unit lacks AE or recirculation.
                If partialRec = True Or Not (xActivateFields("bDamperAE") = True And xActivateFields("bDamperE") = True And xActivateFields("bDamperRic") = True) And doubleFlowUta = True Or doubleFlowUta = False And Not (xActivateFields("bDamperAE") = True And xActivateFields("bDamperRic") = True) Then

                    xActivateFields("bOnlyQAria") = True 'regolazione disabilitata
                Else
                    xActivateFields("bOnlyQAria") = False

                End If
            End If
        Else
            xActivateFields("bOnlyQAria") = False

        End If

        'controllo errore voltaggio
        If myQE.errorVolt = True Then
            ' Checked last, so on a voltage error its message replaces any earlier
            ' criticalErrorString.
            Select Case SistemaAircalc.idLanguage
                Case LanguageSelection.Italiano
                    criticalErrorString = "Errore voltaggio! Contattare ufficio tecnico."
                Case LanguageSelection.French
                    criticalErrorString = "Erreur de tension! Contactez le service technique."
                Case Else
                    criticalErrorString = "Volt error! Contact Technical Department."
            End Select
            criticalError = True
        End If

    End Sub

End Class
