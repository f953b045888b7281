' Builds the part-code string for the damper actuators of one section by walking its components in
' order and handling each damper-type component on its own. Each damper is put in a category
' (CFPresent) from its component name and, for generic dampers, from the air type reached through
' its pid. The category and the xActivateFields option flags then decide whether the damper gets a
' not-controlled code, a manual-control code, or an on/off or modulating actuator with or without
' spring return. For an actuated damper it configures Actuator objects, numbers them from the
' running numbServomotori counter, attaches them to the last PID entry and registers their I/O
' labels with myQE. It then appends the first "Serrande" catalog part whose flags match and whose
' force covers the torque per actuator, followed by wiring, mounting and any protection-kit codes,
' or a fallback code when no part fits.
Partial Public Class MyMSR
    Public Function DampersCode(ByVal _pSection As xSection) As String
        Dim myPartCode As String = String.Empty
        ' boolAirNLO becomes True if any of three tests holds: GD.CER.id equals 3, or either
        ' ExecuteString list test returns True. Its only use is to gate the protection-kit codes
        ' near the end of each damper's processing. CInt throws if the trimmed value is not
        ' numeric, so a bad GD.CER.id aborts the whole call.
        Dim boolAirNLO As Boolean = False
        If CInt(O.GetValue("GD.CER.id").ToString.Trim) = 3 Then
            boolAirNLO = True
        End If
        If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOF}") Then
            boolAirNLO = True
        End If
        If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOFS}") Then
            boolAirNLO = True
        End If

        ' Cleared on every pass of the loop, so each damper is judged on its own Apos for the kit
        ' codes.
        Dim boolDefZeroAposCFModu As Boolean = False

        ' Used only to build the rifSE reference "SE" & numberOfSection on the chosen catalog
        ' part, e.g. section 4 gives "SE4".
        Dim numberOfSection As Integer = _pSection.numberSection
        Dim cfinternal As Integer = -1
        Dim typeInterruttore As String = String.Empty
        Dim sizeDamper As Double = 0
        Dim lever As String = String.Empty
        ' Overwritten for each damper from its lever value, and multiplied by 4 for fail-safe
        ' dampers. It divides the torque to get the force needed per actuator, and it is the
        ' quantity passed with most codes.
        Dim numberOfDampers As Integer = 1

        ' Gate for the second half of the loop body. It is set False only when the component
        ' matches one of the damper branches, and set back to True after the damper is handled or
        ' diverted. Any other component type therefore leaves it True, and that component is
        ' skipped.
        Dim firstCompOfTypeSection As Boolean = True
        Dim numberOfDampersCF As Integer = -1
        ' Damper category: 0 for supply air type 1, 1 for air types 2 and 4, 2 for bypass, 3 for
        ' outside air type 5 and recirculation, 4 for air type 3, 5 for any other air type, 6 for
        ' fail-safe. It is not reset on each pass. It is read only after a branch has just
        ' assigned it, because firstCompOfTypeSection is False only in that case.
        Dim CFPresent As Integer = -1
        Dim boolRecirculate As Boolean = False

        Dim modulante As String = String.Empty
        Dim onoff As String = String.Empty
        Dim Bypass As String = String.Empty
        Dim TypeOfInterruttor As String = String.Empty
        Dim jsOnOff As Integer = 0
        Dim jsModulante As Integer = 0
        Dim jsRitornoMolla As Integer = 0
        Dim boolServoFound As Boolean = False
        Dim boolInternational As Boolean = False
        Dim indexCF As Integer = -1
        Dim strCF As String = -1
        For i As Integer = 0 To _pSection.components.Count - 1
            ' Every per-damper flag and label is cleared here because the option checks below only
            ' ever set them. A value left over from the previous damper would change the
            ' jsRitornoMolla, jsModulante and jsOnOff match against the catalog, and would also
            ' change the I/O labels.
            modulante = String.Empty
            Bypass = String.Empty
            onoff = String.Empty
            TypeOfInterruttor = String.Empty
            jsOnOff = 0
            jsModulante = 0
            jsRitornoMolla = 0
            boolServoFound = False
            boolInternational = False
            boolDefZeroAposCFModu = False

            ' indexCF builds every "SC" & indexCF key read for this component, such as Apos,
            ' internal, torq, lever and pid.
            indexCF = _pSection.NumberOfComponentAt(i)
            strCF = _pSection.ComponentAt(i)

            ' Only the first matching name applies. The Apos and internal checks differ per
            ' branch, so read each branch before changing which dampers get the kit codes.
            If _pSection.ComponentAt(i) = "Damper" Then ' Damper generid
                ' The air type is read through the component's pid: SC{indexCF}.pid gives the id
                ' used in the OP{pid}.OUT.airtyp key.
                If O.GetValue("OP" & O.GetValue("SC" & indexCF & ".pid") & ".OUT.airtyp") = 5 Then  ' Damper presa esterna
                    CFPresent = 3
                    If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                        boolDefZeroAposCFModu = True
                    End If
                    ' For air type 5 the internal check runs only when doubleFlowUta is False.
                    ' Otherwise boolInternational stays False for this damper.
                    If doubleFlowUta = False Then
                        If O.GetValue("SC" & indexCF & ".INP.internal") <> 1 Then ' solo INTERNAzionale
                            boolInternational = True
                        End If
                    End If

                ElseIf O.GetValue("OP" & O.GetValue("SC" & indexCF & ".pid") & ".OUT.airtyp") = 1 Then  ' Damper aria mandata
                    CFPresent = 0
                    If O.GetValue("SC" & indexCF & ".INP.internal") <> 1 Then ' solo INTERNAzionale
                        boolInternational = True
                    End If
                    If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                        boolDefZeroAposCFModu = True
                    End If
                ElseIf O.GetValue("OP" & O.GetValue("SC" & indexCF & ".pid") & ".OUT.airtyp") = 3 Then 'aria espulsione
                    CFPresent = 4
                    If O.GetValue("SC" & indexCF & ".INP.internal") <> 1 Then ' solo INTERNAzionale
                        boolInternational = True
                    End If
                    If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                        boolDefZeroAposCFModu = True
                    End If
                ElseIf O.GetValue("OP" & O.GetValue("SC" & indexCF & ".pid") & ".OUT.airtyp") = 2 Or O.GetValue("OP" & O.GetValue("SC" & indexCF & ".pid") & ".OUT.airtyp") = 4 Then 'aria rink espulsione and mixed
                    CFPresent = 1
                    If O.GetValue("SC" & indexCF & ".INP.internal") <> 1 Then ' solo INTERNAzionale
                        boolInternational = True
                    End If
                    If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                        boolDefZeroAposCFModu = True
                    End If
                Else
                    ' Category 5 sets neither boolInternational nor boolDefZeroAposCFModu. Only
                    ' its not-controlled and manual options add codes of their own.
                    CFPresent = 5 '  non passo o solo FSAF
                End If
                firstCompOfTypeSection = False
            ElseIf _pSection.ComponentAt(i) = "recircle air damper" Then
                ' Recirculation dampers share category 3 with air type 5 but never set
                ' boolInternational. This affects the protection-kit rule at the end.
                CFPresent = 3
                firstCompOfTypeSection = False
                If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                    boolDefZeroAposCFModu = True
                End If
                boolRecirculate = True
            ElseIf _pSection.ComponentAt(i) = "Bypass-dampers" Or _pSection.ComponentAt(i) = "Bypass-dampers ExtMan" Or _pSection.ComponentAt(i) = "Bypass-dampers ExtRip" Then ' bypass damper
                Select Case _pSection.ComponentAt(i)
                    Case "Bypass-dampers ExtMan"
                        Bypass = " Esterno Est >> Man"
                    Case "Bypass-dampers ExtRip"
                        Bypass = " Esterno Rip >> Est"
                End Select
                If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                    boolDefZeroAposCFModu = True
                End If
                CFPresent = 2
                If _pSection.ComponentAt(i) <> "Bypass-dampers" Then
                    If O.GetValue("SC" & indexCF & ".INP.internal") <> 1 Then ' solo INTERNAzionale
                        boolInternational = True
                    End If
                End If
                firstCompOfTypeSection = False
            ElseIf _pSection.ComponentAt(i) = "Bypass Damper circulate air" Then ' bypass damper
                ' Handled like a recirculation damper (category 3), without the internal check.
                CFPresent = 3
                firstCompOfTypeSection = False
                If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                    boolDefZeroAposCFModu = True
                End If
            ElseIf _pSection.ComponentAt(i) = "Bypass Damper exhaust air" Or _pSection.ComponentAt(i) = "Bypass Damper supply air" Then ' bypass damper
                ' Exhaust and supply bypass dampers go to category 2 with an empty Bypass suffix
                ' and without the internal check.
                If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                    boolDefZeroAposCFModu = True
                End If
                CFPresent = 2
                firstCompOfTypeSection = False
            ElseIf _pSection.ComponentAt(i) = "Fail-Safe Damper" Then
                ' Category 6 later multiplies the damper count by 4 and adds a second actuator.
                If O.GetValue("SC" & indexCF & ".INP.Apos") = 0 Then
                    boolDefZeroAposCFModu = True
                End If
                CFPresent = 6
                firstCompOfTypeSection = False
            End If


            If Not firstCompOfTypeSection Then

                ' The torque text is converted to Double. Dividing it by numberOfDampers gives the
                ' force each actuator must deliver. CInt on the lever text throws if it is not
                ' numeric.
                sizeDamper = O.GetValue("SC" & indexCF & ".OUT.torq").ToString.Trim

                lever = O.GetValue("SC" & indexCF & ".OUT.lever").ToString.Trim
                numberOfDampers = CInt(lever)
                ' A new Actuator is made for each damper that reaches here. The Set calls below
                ' configure it, and it is numbered and attached to PID only if the damper is not
                ' diverted.
                Dim serro As New Actuator
                ' Only for these section names, the floor is preset from classkz and the CO
                ' position and UN from the air type. Cases 0 and 4, and Case 1 outside these
                ' names, later set the position again.
                Select Case _pSection.name
                    Case "PTD", "PTDF", "RT", "RTCF", "RTC" 'PTD = UTA TUTTO TUBO, RTD = RECUPERATORE RUOTA ENREGIA 
                        Dim classkz As String = O.GetValue("OP" & O.GetValue("SC" & indexCF & ".pid") & ".OUT.classkz")
                        Select Case classkz
                            Case "F", "I"
                                serro.ActuatorSetFloor(1)   ' piano senza tubassi
                            Case "H", "K"
                                serro.ActuatorSetFloor(2)
                        End Select
                        ' Compared as text "1" to "4". Any other air type leaves position and UN
                        ' unset at this step.
                        Dim airty As String = O.GetValue("OP" & O.GetValue("SC" & indexCF & ".pid") & ".OUT.airtyp")
                        Select Case airty
                            Case "1"
                                serro.ActuatorSetPositionOnCO(-2) 'serranda aria MANDATA UTA CENTRALE
                                serro.ActuatorSetUN(1)
                            Case "2"
                                serro.ActuatorSetPositionOnCO(2) 'serranda aria RIPRESA UTA CENTRALE
                                serro.ActuatorSetUN(1)

                            Case "3"
                                serro.ActuatorSetPositionOnCO(2) 'serranda aria MANDATA UTA PUNTALE
                                serro.ActuatorSetUN(2)

                            Case "4"
                                serro.ActuatorSetPositionOnCO(-2) 'serranda aria RIPRESA UTA PUNTALE
                                serro.ActuatorSetUN(2)
                        End Select


                End Select
                ' Each category checks the not-controlled option first and the manual option
                ' second. Either one appends a single code and jumps to the end of the loop, which
                ' skips numbering, the catalog search and the kits. firstCompOfTypeSection is
                ' reset first so that a following non-damper component is still skipped.
                Select Case CFPresent
                    Case 0 ''serranda aria mandata

                        If xActivateFields("bNotServoComSerrandaAE") Then
                            myPartCode += GetDirectCode("NotCom", _pSection, "Serrande", 1, "", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        ElseIf xActivateFields("bComManualeSerrandaAE") Then
                            myPartCode += GetDirectCode("", _pSection, "Serrande", 1, "Comando manuale", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        Else
                            ' These checks are independent, so more than one option can be active.
                            ' Each one adds to the flags, and the last active one sets the label.
                            ' For example, both modulating options give jsModulante 1,
                            ' jsRitornoMolla 1 and the "R/M" label.
                            If xActivateFields("bModSenzaMollaSerrandaAE") Then  'serranda modulante senza molla (non funziona per C.F interni)
                                jsModulante = 1
                                modulante = "Serranda Mod Aria Esterna"
                                serro.ActuatorSetType("ServocomandoAriaEsterna")
                            End If
                            If xActivateFields("bOnOffSenzaMollaSerrandaAE") Then ' serranda on/off senza molla (solo CF esterni)
                                jsOnOff = 1
                                onoff = "NO-Serranda O/F Aria Esterna"
                                serro.ActuatorSetType("ServocomandoAriaEsterna")
                            End If
                            If xActivateFields("bModConMollaSerrandaAE") Then  'serranda modulante con molla (non funziona per C.F interni)
                                jsModulante = 1
                                jsRitornoMolla = 1
                                modulante = "Serranda Mod Aria Esterna R/M"
                                serro.ActuatorSetType("ServocomandoAriaEsterna")
                            End If
                            If xActivateFields("bOnOffConMollaSerrandaAE") Then ' serranda on/off con molla (solo CF esterni)
                                jsOnOff = 1
                                jsRitornoMolla = 1
                                onoff = "NO-Serranda O/F Aria Esterna R/M"
                                serro.ActuatorSetType("ServocomandoAriaEsterna")
                            End If
                            ' Fixed at -2 for category 0, whatever the section-name preset set
                            ' earlier.
                            serro.ActuatorSetPositionOnCO(-2)
                        End If
                    Case 4 ''serranda espulsione
                        If xActivateFields("bNotServoComSerrandaE") Then
                            myPartCode += GetDirectCode("NotCom", _pSection, "Serrande", 1, "", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        ElseIf xActivateFields("bComManualeSerrandaE") Then
                            myPartCode += GetDirectCode("", _pSection, "Serrande", 1, "Comando manuale", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo

                        Else
                            If xActivateFields("bModSenzaMollaSerrandaE") Then
                                jsModulante = 1
                                modulante = "Serranda Mod Espulsione"
                                serro.ActuatorSetType("ServocomandoAriaEspulsione")
                            End If
                            If xActivateFields("bOnOffSenzaMollaSerrandaE") Then
                                jsOnOff = 1
                                onoff = "NO-Serranda O/F Espulsione"
                                serro.ActuatorSetType("ServocomandoAriaEspulsione")
                            End If
                            If xActivateFields("bModConMollaSerrandaE") Then
                                jsModulante = 1
                                jsRitornoMolla = 1
                                modulante = "Serranda Mod Espulsione R/M"
                                serro.ActuatorSetType("ServocomandoAriaEspulsione")
                            End If
                            If xActivateFields("bOnOffConMollaSerrandaE") Then
                                jsOnOff = 1
                                jsRitornoMolla = 1
                                onoff = "NO-Serranda O/F Espulsione R/M"
                                serro.ActuatorSetType("ServocomandoAriaEspulsione")
                            End If
                            serro.ActuatorSetPositionOnCO(2)
                        End If
                    Case 1 ''serranda MR
                        If xActivateFields("bNotServoComSerrandaMR") Then
                            myPartCode += GetDirectCode("NotCom", _pSection, "Serrande", 1, "", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        ElseIf xActivateFields("bComManualeSerrandaMR") Then
                            myPartCode += GetDirectCode("", _pSection, "Serrande", 1, "Comando manuale", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo

                        Else

                            Dim pid As String = ""
                            Dim airtyp As Integer = -1
                            ' If either lookup throws, airtyp stays -1. Then neither the "= 2" nor
                            ' the "= 4" test below can match.
                            Try
                                pid = O.GetValue("SC" & indexCF & ".pid")
                                airtyp = O.GetValue("OP" & pid & ".OUT.airtyp")
                            Catch ex As Exception

                            End Try
                            ' Examples: UN One with air type 2 gives the Mandata label. UN One
                            ' with air type 4 gives Ripresa. UN Two gives Ripresa for any air
                            ' type. UN One with any other air type sets jsOnOff but leaves onoff
                            ' empty, so no I/O is registered.
                            If xActivateFields("bOnOffSenzaMollaSerrandaMR") Then
                                jsOnOff = 1
                                If _pSection.UN = manageUnit.One And airtyp = 2 Then
                                    onoff = "NO-Serranda O/F Mandata"
                                    serro.ActuatorSetType("ServocomandoAriaMandata")
                                ElseIf _pSection.UN = manageUnit.Two Or airtyp = 4 Then
                                    onoff = "NO-Serranda O/F Ripresa"
                                    serro.ActuatorSetType("ServocomandoAriaRipresa")
                                End If

                            End If
                            If xActivateFields("bOnOffConMollaSerrandaMR") Then
                                jsOnOff = 1
                                jsRitornoMolla = 1
                                If _pSection.UN = manageUnit.One And airtyp = 2 Then
                                    onoff = "NO-Serranda O/F Mandata R/M"
                                    serro.ActuatorSetType("ServocomandoAriaMandata")
                                ElseIf _pSection.UN = manageUnit.Two Or airtyp = 4 Then
                                    onoff = "NO-Serranda O/F Ripresa R/M"
                                    serro.ActuatorSetType("ServocomandoAriaRipresa")
                                End If
                            End If
                            ' For these section names the position preset from the air type is
                            ' kept. Elsewhere UN One gives 2 and any other UN gives -2.
                            Select Case _pSection.name
                                Case "PTD", "PTDF", "RT", "RTCF", "RTC" 'PTD = UTA TUTTO TUBO, RTD = RECUPERATORE RUOTA ENREGIA 

                                Case Else
                                    If _pSection.UN = manageUnit.One Then
                                        serro.ActuatorSetPositionOnCO(2)
                                    Else
                                        serro.ActuatorSetPositionOnCO(-2)

                                    End If
                            End Select
                        End If
                    Case 2 '' bypass damper
                        If xActivateFields("bNotServoComSerrandaBY") Then
                            myPartCode += GetDirectCode("NotCom", _pSection, "Serrande", 1, "", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        ElseIf xActivateFields("bComManualeSerrandaBY") Then
                            myPartCode += GetDirectCode("", _pSection, "Serrande", 1, "Comando manuale", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo

                        Else
                            ' When a suffix is present, a second ActuatorSetType call follows the
                            ' generic bypass type. "Man" is found only in the ExtMan suffix and
                            ' "Rip" only in the ExtRip suffix.
                            If xActivateFields("bOnOffSenzaMollaSerrandaBY") Then
                                jsOnOff = 1
                                onoff = "NO-Serranda O/F ByPass" & Bypass
                                serro.ActuatorSetType("ServocomandoBypass")
                                If Bypass.Contains("Man") Then
                                    serro.ActuatorSetType("BypassExtMan")
                                End If
                                If Bypass.Contains("Rip") Then
                                    serro.ActuatorSetType("BypassExtRip")
                                End If
                            End If
                            If xActivateFields("bOnOffConMollaSerrandaBY") Then
                                jsOnOff = 1
                                jsRitornoMolla = 1
                                onoff = "NO-Serranda O/F ByPass R/M" & Bypass
                                serro.ActuatorSetType("ServocomandoBypass")
                                If Bypass.Contains("Man") Then
                                    serro.ActuatorSetType("BypassExtMan")
                                End If
                                If Bypass.Contains("Rip") Then
                                    serro.ActuatorSetType("BypassExtRip")
                                End If
                            End If
                            If xActivateFields("bModConMollaSerrandaBY") Then
                                jsModulante = 1
                                jsRitornoMolla = 1
                                modulante = "Serranda Mod ByPass R/M" & Bypass
                                serro.ActuatorSetType("ServocomandoBypass")
                                If Bypass.Contains("Man") Then
                                    serro.ActuatorSetType("BypassExtMan")
                                End If
                                If Bypass.Contains("Rip") Then
                                    serro.ActuatorSetType("BypassExtRip")
                                End If
                            End If
                            If xActivateFields("bModSenzaMollaSerrandaBY") Then
                                jsModulante = 1
                                modulante = "Serranda Mod ByPass" & Bypass
                                serro.ActuatorSetType("ServocomandoBypass")
                                If Bypass.Contains("Man") Then
                                    serro.ActuatorSetType("BypassExtMan")
                                End If
                                If Bypass.Contains("Rip") Then
                                    serro.ActuatorSetType("BypassExtRip")
                                End If
                            End If
                        End If
                    ' Without either option, category 5 sets no flags. It still gets numbered and
                    ' searched with all three flags at 0.
                    Case 5
                        If xActivateFields("bNotServoComSerrandaO") Then
                            myPartCode += GetDirectCode("NotCom", _pSection, "Serrande", 1, "", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        ElseIf xActivateFields("bComManualeSerrandaO") Then
                            myPartCode += GetDirectCode("", _pSection, "Serrande", 1, "Comando manuale", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        End If
                    Case 3
                        If xActivateFields("bNotServoComSerrandaRic") Then
                            myPartCode += GetDirectCode("NotCom", _pSection, "Serrande", 1, "", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        ElseIf xActivateFields("bComManualeSerrandaRic") Then
                            myPartCode += GetDirectCode("", _pSection, "Serrande", 1, "Comando manuale", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo

                        Else
                            If xActivateFields("bModSenzaMollaSerrandaRic") Then
                                jsModulante = 1
                                modulante = "Serranda Mod Ricircolo"
                                serro.ActuatorSetType("ServocomandoRicircolo")
                            End If
                            If xActivateFields("bModConMollaSerrandaRic") Then
                                jsModulante = 1
                                jsRitornoMolla = 1
                                modulante = "Serranda Mod Ricircolo R/M"
                                serro.ActuatorSetType("ServocomandoRicircolo")
                            End If
                            ' The recirculation actuator type depends first on
                            ' ControlSectionBeforeOrAfter. Otherwise it depends on the section
                            ' name, and for "UM" on whether a second UM exists. Names other than
                            ' M, UM and M2K keep the type set above.
                            If ControlSectionBeforeOrAfter(_pSection) = True Then
                                serro.ActuatorSetType("RecircleLikeRec")
                            Else
                                If _pSection.name = "M" Or (_pSection.name = "UM" And Exist2ndUM() = False) Then
                                    serro.ActuatorSetType("RecircleSimpleM")
                                ElseIf _pSection.name = "M2K" Or (_pSection.name = "UM" And Exist2ndUM() = True) Then
                                    serro.ActuatorSetType("RecircleDoubleM")
                                End If
                            End If

                        End If
                    Case 6
                        If xActivateFields("bNotServoComFailSafe") Then
                            myPartCode += GetDirectCode("NotCom", _pSection, "Serrande", 1, "", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo
                        ElseIf xActivateFields("bComManualeFailSafe") Then
                            myPartCode += GetDirectCode("", _pSection, "Serrande", 1, "Comando manuale", -1, "", False, "value")
                            firstCompOfTypeSection = True
                            GoTo cicloSuccessivo

                        Else
                            If xActivateFields("bOnOffConMollaFailSafe") Then
                                jsOnOff = 1
                                jsRitornoMolla = 1
                                ' The count is multiplied by 4, e.g. lever 2 gives 8 dampers. The
                                ' per-actuator torque is then divided by that number.
                                numberOfDampers *= 4
                                serro.ActuatorSetType("ServocomandoFailSafe")
                                serro.ActuatorSetPositionOnCO(2)
                                Dim serro2 As New Actuator
                                serro2.ActuatorSetType("ServocomandoFailSafe")
                                serro2.ActuatorSetPositionOnCO(-2)
                                serro2.ActuatorSetUN(_pSection.UN)
                            End If
                            If xActivateFields("bOnOffSenzaMollaFailSafe") Then
                                jsOnOff = 1
                                numberOfDampers *= 4
                                serro.ActuatorSetType("ServocomandoFailSafe")
                                serro.ActuatorSetPositionOnCO(2)
                            End If

                        End If
                End Select
                ' Still False here only if the damper was not diverted by a not-controlled or
                ' manual option.
                If Not firstCompOfTypeSection Then
                    ' Runs only for fail-safe dampers (CFPresent 6) while the fail-safe option
                    ' flags are active.
                    If CFPresent = 6 AndAlso (xActivateFields("bOnOffConMollaFailSafe") Or xActivateFields("bOnOffSenzaMollaFailSafe")) Then
                        ' The second fail-safe actuator is numbered before serro. For example,
                        ' with the counter at 10, serro2 gets 11 and 12, and serro then gets 13
                        ' and 14.
                        Dim serro2 As New Actuator
                        serro2.ActuatorSetType("ServocomandoFailSafe")
                        serro2.ActuatorSetPositionOnCO(-2)
                        serro2.ActuatorSetUN(_pSection.UN)
                        numbServomotori += 1
                        serro2.ActuatorSetNumber(numbServomotori)
                        numbServomotori += 1
                        serro2.ActuatorSetNumber2(numbServomotori)
                        ' Both actuators go to the last entry of PID, serro2 first.
                        PID(PID.Count() - 1).AddActuator(serro2)
                    End If
                    ' serro takes the next number. A fail-safe damper under the fail-safe options
                    ' also takes a second number.
                    numbServomotori += 1
                    serro.ActuatorSetNumber(numbServomotori)

                    If CFPresent = 6 AndAlso (xActivateFields("bOnOffConMollaFailSafe") Or xActivateFields("bOnOffSenzaMollaFailSafe")) Then
                        numbServomotori += 1
                        serro.ActuatorSetNumber2(numbServomotori)
                    End If
                    PID(PID.Count() - 1).AddActuator(serro)
                    Dim exeStr As String = String.Empty
                    ' Any count above 1 adds this suffix to the labels. Fail-safe dampers always
                    ' have a count of at least 4 when lever is at least 1.
                    If numberOfDampers > 1 Then
                        exeStr = " (2 servocomandi per ogni serranda)"
                    End If

                    ' On/off labels are registered as DO and modulating labels as AO on myQE. The
                    ' same labels are also stored on serro.
                    If Not onoff = String.Empty Then
                        myQE.AddActiveIO("DO", onoff & exeStr)
                    End If


                    If Not modulante = String.Empty Then
                        myQE.AddActiveIO("AO", modulante & exeStr)
                    End If
                    If Not onoff = String.Empty Then
                        serro.AddActiveIO(onoff & exeStr)
                    End If


                    If Not modulante = String.Empty Then
                        serro.AddActiveIO(modulante & exeStr)
                    End If
                    ' Linear search over the "Serrande" group, using the count of
                    ' ServoComandiSerrande as its bound. The first candidate whose three flags
                    ' equal this damper's flags and whose ForceNm covers the needed force wins, so
                    ' catalog order decides the choice.
                    For index As Integer = 0 To AllParts.ServoComandiSerrande.Count - 1
                        Dim getCodeSingleAirDamper As SinglePart = AllParts.GetGroupSinglePart("Serrande", index)
                        If getCodeSingleAirDamper.jsRitornoMolla = jsRitornoMolla And getCodeSingleAirDamper.jsModulante = jsModulante And getCodeSingleAirDamper.jsOnOff = jsOnOff Then
                            If CFPresent = 6 Then
                                ' For fail-safe dampers a per-actuator torque above 30 appends
                                ' code "999" with the full count and ends the search as found.
                                ' Example: 320 / 8 = 40 takes this path, while 200 / 8 = 25
                                ' continues.
                                If sizeDamper / numberOfDampers > 30 Then
                                    myPartCode += GetDirectCode("999", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")
                                    boolServoFound = True
                                    Exit For
                                End If

                            End If
                            ' Example: torque 40 with lever 2 needs 20 per actuator. A candidate
                            ' with ForceNm 15 is passed over, and one with ForceNm 20 is accepted.
                            If getCodeSingleAirDamper.ForceNm >= sizeDamper / numberOfDampers Then

                                If CFPresent = 6 Then
                                    ' A fail-safe candidate with interruttoreAux 2 or a volt value
                                    ' other than "1x24Vac" is skipped, and the search moves to the
                                    ' next index.
                                    If getCodeSingleAirDamper.interruttoreAux = 2 Or getCodeSingleAirDamper.volt <> "1x24Vac" Then
                                        GoTo ciclosuccessivo2
                                    Else
                                        ' With interruttoreAux 0, the auxiliary-switch code is
                                        ' added 4 times, or 8 times when the count is exactly 8.
                                        ' Any other value adds none.
                                        If getCodeSingleAirDamper.interruttoreAux = 0 Then
                                            For n As Integer = 1 To 4
                                                myPartCode += GetDirectCode(getCodeSingleAirDamper.codiceInterruttoreAux, _pSection, "Serrande", 1, "", -1, "", False, "value")
                                            Next
                                            If numberOfDampers = 8 Then
                                                For n As Integer = 1 To 4
                                                    myPartCode += GetDirectCode(getCodeSingleAirDamper.codiceInterruttoreAux, _pSection, "Serrande", 1, "", -1, "", False, "value")
                                                Next
                                            End If
                                        End If
                                    End If
                                End If
                                ' The chosen catalog object itself is stamped with the next part
                                ' id, the section reference and the damper count before its string
                                ' is appended.
                                numberOfSinglePart += 1
                                getCodeSingleAirDamper.idP = numberOfSinglePart
                                getCodeSingleAirDamper.rifSE = "SE" & numberOfSection
                                getCodeSingleAirDamper.quantity = numberOfDampers
                                ' When in-field elements are excluded, the part's own string is
                                ' left out, but the wiring and mounting codes below are still
                                ' appended.
                                If escludiElementiInCampo = True And getCodeSingleAirDamper.elementoInCampo = True Then
                                Else
                                    myPartCode += getCodeSingleAirDamper.StringPartAircalc
                                End If
                                ' Only the first comma-separated entry of montaggio is used.
                                ' Wiring and mounting both carry the damper count as quantity.
                                myPartCode += GetDirectCode(getCodeSingleAirDamper.cablaggio, _pSection, "CablMont", numberOfDampers, "", -1, "", False, "value") + GetDirectCode(DrakeUI.Framework.StringEx.Split(getCodeSingleAirDamper.montaggio, ",", False)(0), _pSection, "CablMont", numberOfDampers, "", -1, "", False, "value")
                                boolServoFound = True
                                Exit For
                            End If
                        End If
ciclosuccessivo2:
                    Next
                    ' Code "998" marks a damper for which no catalog part matched. It is not added
                    ' after the fail-safe "999" path, because that path sets boolServoFound.
                    If Not boolServoFound Then
                        myPartCode += GetDirectCode("998", _pSection, "Serrande", 1, "", -1, "", False, "value")
                    End If
                    ' The protection kit needs all three conditions: an air test passed, Apos 0 on
                    ' this damper, and an actuator flag set.
                    If boolAirNLO = True Then
                        If boolDefZeroAposCFModu = True Then
                            If jsModulante = 1 Or jsOnOff = 1 Then
                                myPartCode += GetDirectCode("", _pSection, "Serrande", numberOfDampers, "KIT PROTEZIONE SERVOCOMANDO SERRANDA", -1, "", False, "value")
                            End If
                        End If
                    End If

                    If jsModulante = 1 Or jsOnOff = 1 Then
                        Dim boolServoProtection As Boolean = False
                        ' The servo protection code is added when boolInternational and
                        ' boolDefZeroAposCFModu are equal, both True or both False. A mismatch
                        ' adds nothing.
                        If boolInternational = True And boolDefZeroAposCFModu = True Then
                            boolServoProtection = True
                        ElseIf boolInternational = False And boolDefZeroAposCFModu = False Then
                            boolServoProtection = True
                        End If
                        If boolServoProtection Then
                            ' Only allestimento values 1, 2, 3 and 6 add a code. Any other value
                            ' adds none.
                            Select Case allestimento
                                Case 1

                                    myPartCode += GetDirectCode("9949973", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")
                                Case 2
                                    myPartCode += GetDirectCode("9819010", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")
                                Case 3
                                    myPartCode += GetDirectCode("9819011", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")
                                Case 6
                                    myPartCode += GetDirectCode("9819012", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")

                            End Select
                        End If

                        ' These international kit codes need the same three conditions as the
                        ' protection kit above, plus boolInternational. Each allestimento value
                        ' maps to one code.
                        If boolInternational = True Then
                            If boolAirNLO = True Then
                                If boolDefZeroAposCFModu = True Then
                                    Select Case allestimento
                                        Case 1
                                            myPartCode += GetDirectCode("9819638", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")
                                        Case 2
                                            myPartCode += GetDirectCode("9819635", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")
                                        Case 3
                                            myPartCode += GetDirectCode("9819636", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")
                                        Case 6
                                            myPartCode += GetDirectCode("9819637", _pSection, "Serrande", numberOfDampers, "", -1, "", False, "value")

                                    End Select
                                End If
                            End If

                        End If

                    End If

                    ' Closes the gate again so that the next component must match a damper branch
                    ' before it is processed.
                    firstCompOfTypeSection = True
                End If
            End If

' Target of the not-controlled and manual GoTo jumps. It moves straight to the next component.
cicloSuccessivo:
        Next

        ' The result is the concatenation of every appended code, in component order. It stays
        ' empty when the section has no damper components.
        Return myPartCode
    End Function
End Class
