' Builds one section's coil equipment as a single string of part codes. In the same pass it
' registers inputs, outputs, printed elements and accessory notes with myQE, and adds actuators to
' the last PID entry. The function first adds temperature probes, then scans the section's
' components to record the coil type and its component number and to process any UV stick lamps.
' It then branches by coil: CH2, CK2 and CH3 add fixed control parts, CEE adds electric step
' parts, and CH1/CK1 continue to choose and size a control valve. Decisions come from Boolean
' flags in xActivateFields and from values read through O. The counters numbSondaT, numbValvola
' and numberOfSinglePart are not local, so call order decides the numbers handed out.
Imports SELLENIX.ai_interface_mk5
Imports SELLENIX.Errors
Imports SELLENIX.ModCommon
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports System.Net.Security


Partial Public Class MyMSR


    ''' <summary>
    ''' The result is the concatenation of every code appended along the chosen path, in the order
    ''' appended. The function also changes state outside the string: the myQE lists, the last PID
    ''' entry and the external counters. Calling it twice for the same section repeats all of those
    ''' calls.
    ''' </summary>
    Public Function BatteryCode(_pSection As xSection) As String
        Dim Code As String = String.Empty
        '
        Dim idCO As Integer = -1
        ' Inputs for valve sizing. MedFlow and MedPa are read from the coil outputs and combined
        ' into KvCC. kvsvalve holds the kvs of the catalogue valve being examined in the search
        ' loop.
        Dim MedFlow As Double = 0
        Dim MedPa As Double = 0
        Dim KvCC As Double = 0
        Dim kvsvalve As Double = 0
        '
        Dim intSE As Integer = _pSection.numberSection
        '
        Dim TendRif As Integer = 0
        ' ValveDN keeps the DN of the last valve examined, which is the chosen one when a match is
        ' found. dnRaccordoFilettato is the coil connection value prefixed with "DN". Both are
        ' only passed on to BatteryRaccTube.
        Dim ValveDN As String = String.Empty
        Dim dnRaccordoFilettato As String = String.Empty
        Dim ValveServocomando As String = String.Empty
        ' Valve type taken from the flags. 0 means nothing selected and the function exits, 1
        ' means predisposition only, and 2 or 3 is the number of ways. The value is compared with
        ' Valve.nWayValve and is also used as the quantity of threaded fittings.
        Dim controllo As Integer = 0

        ' Set to True when any "Racc" flag variant is selected. When True, pipe fittings are added
        ' at the end; when False, the "senza raccordi idraulici" code is added instead.
        Dim esclusioneRaccordoFilettato As Boolean = False
        Dim FindValve As Boolean = False
        Dim ValveFound As Boolean = False
        ' Holds the coil component found in the section. If it stays empty, the coil Select below
        ' takes Case Else and goes straight to the exit.
        Dim idCompCoil As String = String.Empty
        '
        ' **********************************************
        ' valori assicurativi
        Dim medteSystem As Double = 10.0
        ' Default media temperatures, used when the coil outputs carry no medte value. 10.0 is
        ' above the 3.0 low-temperature threshold and below the 110.0 high-temperature threshold
        ' checked later, so the defaults trigger neither extra part.
        Dim medtaSystem As Double = 10.0
        ' **********************************************
        '
        If _pSection.UN = manageUnit.Two Then
            ' Early exit for this unit kind. Nothing is registered and the empty string is
            ' returned.
            Return Code
        End If
        '
        'sonda a filo per controllo percentuale miscelazione
        'corpo valvola sonda saturazione
        If _pSection.predForSatProbe Then
            ' The saturation probe needs both the section predisposition and the flag. It appends
            ' the probe code, registers an analog input with myQE and attaches a numbered
            ' SondaTfilo actuator.
            If xActivateFields.Item("bSondaSatSi") Then
                '
                Code = Code & GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Sonda temperatura a filo", -1, "", True, "value")
                '
                Call myQE.AddActiveIO("AI", "Sonda Temperatura di Saturazione")
                '
                Dim SondaT As New Actuator
                ' numbSondaT is not local, so probe numbers continue across sections and calls. It
                ' is incremented before being assigned, so the first probe in a run gets the
                ' counter's start value plus one.
                numbSondaT = numbSondaT + 1
                SondaT.ActuatorSetType("SondaTfilo")
                SondaT.ActuatorSetNumber(numbSondaT)
                SondaT.ActuatorSetPositionOnCO(0)
                SondaT.AddActiveIO("Sonda Temperatura di Saturazione")
                ' Actuators are added to the last PID entry. PID must already contain an entry for
                ' this section, otherwise the index PID.Count - 1 is invalid.
                PID(PID.Count - 1).AddActuator(SondaT)
                SondaT = New Actuator
            End If
        End If
        '
        ' Sonda a filo ("NTC") controllo soglia Te per preCH
        If _pSection.preBattery Then
            ' The pre-heating and pre-cooling flags trigger the same probe set. Either way it is
            ' registered under the pre-heating label.
            If xActivateFields.Item("bPreCH1") Or xActivateFields.Item("bPreCK1") Then
                '
                Code = Code & GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Sonda temperatura a filo", -1, "", True, "value")
                '
                Call myQE.AddActiveIO("AI", "Sonda Temperatura Pre-Riscaldo")
                '
                Dim SondaT As New Actuator
                numbSondaT = numbSondaT + 1
                SondaT.ActuatorSetType("SondaTfilo")
                SondaT.ActuatorSetNumber(numbSondaT)
                SondaT.ActuatorSetPositionOnCO(0)
                SondaT.AddActiveIO("Sonda Temperatura Pre-Riscaldo")
                PID(PID.Count - 1).AddActuator(SondaT)
                SondaT = New Actuator
            End If
        End If
        '
        ' ***********************************************
        ' NTC sonda ANTIGELO SICUREZZA
        'sonda a filo ("NTC") ANTIGELO 
        If _pSection.predForFreezeProbe Then
            ' The freeze probe also appends a separate wiring code, which the other probes do not.
            ' If the probe is not selected but bNotAntigeloBA is, a notice code is added instead.
            ' With neither flag set, nothing is added.
            If xActivateFields.Item("bSondaAntigeloBA") Then
                '
                Code = Code & GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Sonda temperatura a filo", -1, "", False, "value")
                Code = Code & GetDirectCode("", _pSection, "CablMont", 1, "Cablaggio sonda NTC a filo", -1, "", False, "value")
                '
                Call myQE.AddActiveIO("AI", "Sonda Antigelo Batteria Mandata")
                '
                Dim SondaT As New Actuator
                numbSondaT = numbSondaT + 1
                SondaT.ActuatorSetType("SondaTfilo")
                SondaT.ActuatorSetNumber(numbSondaT)
                SondaT.ActuatorSetPositionOnCO(0)
                SondaT.AddActiveIO("Sonda Antigelo Batteria Mandata")
                PID(PID.Count - 1).AddActuator(SondaT)
                SondaT = New Actuator
            ElseIf xActivateFields.Item("bNotAntigeloBA") Then
                ' Notice code used when the freeze probe is explicitly excluded. It takes its key
                ' from the first argument rather than from a description.
                Code = Code & GetDirectCode("AvvNoFreezeProbe", _pSection, "CablMont", 1, "", -1, "", False, "value")
            End If
        End If

        ' Walks every component of the section. The coil identifier and number are overwritten on
        ' each coil match, so with several coils only the last one in the list drives the rest of
        ' the function.
        For myIndex As Integer = 0 To _pSection.components.Count - 1

            Select Case _pSection.ComponentAt(myIndex)
                '
                Case "CH1", "CK1", "CEE", "CH3", "CH2", "CK2" 'Batterie
                    ' idCO builds every "CO" & idCO key used for coil data reads below. It stays
                    ' -1 when the section has no coil.
                    idCompCoil = _pSection.ComponentAt(myIndex)
                    idCO = _pSection.NumberOfComponentAt(myIndex)
                    '

                Case "UVSTICK"
                    '******************************************
                    '
                    Dim UvcCodeSt As String = String.Empty


                    Dim UVCDesc As String = "UVC - Stick"
                    'vedo se sezione contiene uno o due UVSTICK
                    Dim numberstick As String = O.GetValue("SE" & _pSection.numberSection & ".CAD.xuvstick")
                    Dim num_uv As String = String.Empty
                    Dim type_uv As String = "HIGH"
                    ' The stick-count text is tested for "1" before "2", so text containing both
                    ' digits takes the L1/HIGH choice. Text containing neither leaves num_uv
                    ' empty, so the key ends in "_L".
                    If numberstick.Contains("1") Then
                        num_uv = "1"
                    ElseIf numberstick.Contains("2") Then
                        num_uv = "2"
                        type_uv = "VERY HIGH"
                    End If

                    Dim x_uvwidth As String = O.GetValue("SE" & _pSection.numberSection & ".OUT.intwidth")
                    Dim x_uvheight As String = O.GetValue("SE" & _pSection.numberSection & ".OUT.intheight")
                    Dim x_uvname As String
                    ' Lookup key built from the raw width and height strings. For example, 1200
                    ' and 900 with one stick give "UV_1200_900_L1". Every xtblUVStick lookup below
                    ' uses this key.
                    x_uvname = "UV_" & x_uvwidth & "_" & x_uvheight & "_L" & num_uv

                    Dim num_uvsticks As Integer
                    Dim L2 As Integer = 0
                    Dim L3 As Integer = 0
                    ' QtaL1 must be numeric or CInt throws. QtaL2 and QtaL3 are optional and are
                    ' added only when their lookup returns non-empty text. For example, 2, 1 and
                    ' empty give num_uvsticks = 3.
                    num_uvsticks = CInt(O.ExecuteString("{MI:LOOKUP;QtaL1;xtblUVStick;Sigla=""" & x_uvname & """}"))
                    '
                    If O.ExecuteString("{MI:LOOKUP;QtaL2;xtblUVStick;Sigla=""" & x_uvname & """}") <> "" Then L2 = CInt(O.ExecuteString("{MI:LOOKUP;QtaL2;xtblUVStick;Sigla=""" & x_uvname & """}"))
                    If O.ExecuteString("{MI:LOOKUP;QtaL3;xtblUVStick;Sigla=""" & x_uvname & """}") <> "" Then L3 = CInt(O.ExecuteString("{MI:LOOKUP;QtaL3;xtblUVStick;Sigla=""" & x_uvname & """}"))
                    num_uvsticks = num_uvsticks + L2 + L3
                    ' Each description is cut to a short token. When the character at index 12 is
                    ' "H", the four characters from index 9 are kept; otherwise five are kept. So
                    ' DescL1, and any non-empty DescL2/DescL3, must be at least 13 characters
                    ' long, or 14 when that character is not "H", or Substring throws.
                    Dim desploc As String = O.ExecuteString("{MI:LOOKUP;DescL1;xtblUVStick;Sigla=""" & x_uvname & """}")
                    Dim desploc2 As String = O.ExecuteString("{MI:LOOKUP;DescL2;xtblUVStick;Sigla=""" & x_uvname & """}")
                    Dim desploc3 As String = O.ExecuteString("{MI:LOOKUP;DescL3;xtblUVStick;Sigla=""" & x_uvname & """}")
                    'verifico dimensioni
                    If desploc.Substring(12, 1) = "H" Then
                        desploc = desploc.Substring(9, 4)
                    Else
                        desploc = desploc.Substring(9, 5)
                    End If
                    If desploc2 <> "" Then
                        If desploc2.Substring(12, 1) = "H" Then
                            desploc2 = desploc2.Substring(9, 4)
                        Else
                            desploc2 = desploc2.Substring(9, 5)
                        End If
                    End If
                    If desploc3 <> "" Then
                        If desploc3.Substring(12, 1) = "H" Then
                            desploc3 = desploc3.Substring(9, 4)
                        Else
                            desploc3 = desploc3.Substring(9, 5)
                        End If
                    End If

                    Dim UVdescr As String = desploc
                    Dim UVdescr2 As String = ""
                    Dim UVdescr3 As String = ""
                    If desploc2 <> "" Then UVdescr2 = desploc2
                    If desploc3 <> "" Then UVdescr3 = desploc3
                    Dim UVCDescTot As String
                    UVCDescTot = UVdescr
                    If UVdescr2 <> "" Then UVCDescTot = UVCDescTot & " + " & UVdescr2
                    If UVdescr3 <> "" Then UVCDescTot = UVCDescTot & " + " & UVdescr3
                    ' Tokens are joined with " + " and the type is appended. For example, tokens A
                    ' and B with type VERY HIGH give "A + B VERY HIGH".
                    UVCDescTot = UVCDescTot & " " & type_uv
                    '
                    Dim UVPotenzaSt As Double = O.ExecuteString("{MI:LOOKUP;Potenza;xtblUVStick;Sigla=""" & x_uvname & """}")
                    Dim uvvoltage As Double = 230
                    Dim UVCFreq As String = "50/60"
                    Dim stepUvc As Integer = 1
                    ' Current is computed from the raw table value before the power is scaled: 460
                    ' / 230 gives 2.0. The power is then divided by 1000, giving 0.46, and that
                    ' scaled value is what gets printed.
                    Dim uvcurr As Double = Round(UVPotenzaSt / uvvoltage, 2)
                    UVPotenzaSt = UVPotenzaSt / 1000

                    ' The UV line is printed with the total stick count from all three quantity
                    ' columns and a single step.
                    myQE.AddElementForPrint(UVCDesc, UVCDescTot, num_uvsticks, UVPotenzaSt, uvvoltage, UVCFreq, stepUvc, uvcurr, 0, "", "", "", 0, "")

                    ' The interlock note depends on the fan-proof option. bPressostatoFanAM is
                    ' checked first and wins over bNoPressMand; with neither flag only the door
                    ' interlock is mentioned.
                    If xActivateFields.Item("bPressostatoFanAM") Then
                        Call myQE.AddAccessories("L'abilitazione al funzionamento della/e lampada/e UV STICK dovrà essere interbloccata al micro porta/e e al flusso aria mandata")
                    ElseIf xActivateFields.Item("bNoPressMand") Then
                        Call myQE.AddAccessories("L'abilitazione al funzionamento della/e lampada/e UV STICK dovrà essere interbloccata al micro porta/e e al consenso ventilatore di mandata")
                    Else
                        Call myQE.AddAccessories("L'abilitazione al funzionamento della/e lampada/e UV STICK dovrà essere interbloccata al micro porta/e")
                    End If
                    ' Cable quantity is the FA_QE_Dist value for this section divided by 160 and
                    ' rounded up. For example, 350 gives 2.19, so 3; a distance of 0 gives 0.
                    UvcCodeSt = GetDirectCode("", _pSection, "CablMont", CInt(System.Math.Ceiling(FA_QE_Dist((_pSection.numberSection).ToString) / 160)), "GR.CABL.LAMP.UVC STICK", -1, "", False, "value")
                    '
                    If xActivateFields.Item("bSoloPotenza") Then
                        Call myQE.AddCodeOutput(UvcCodeSt)
                    End If
                    ' The two destinations are independent. With bSoloPotenza the code goes to
                    ' myQE's output list; unless bQEProcCaviControllo is set, it is also returned.
                    ' So the code can end up in both places, one, or neither.
                    If Not xActivateFields.Item("bQEProcCaviControllo") Then
                        Code = Code & UvcCodeSt
                    End If
                    '
                    '***********************************************************************************
                    '                                ELETTRICI
                    '***********************************************************************************
            End Select
        Next

            '***********************************************************************************************************************************
            'IF/ELSE per prendere correttamente tipo elettrico in caso di batteria modulante
            If idCompCoil <> "CEE" Then
            ' Non-electric coils. CH2, CK2 and CH3 add their fixed control parts and leave. Only
            ' CH1 and CK1 fall out of this Select into the valve section. Any other value,
            ' including an empty idCompCoil, exits.
            Select Case idCompCoil
                Case "CH2"
                    Code = Code & GetDirectCode("AvvCH2", _pSection, "CablMont", 1, "", -1, "", False, "value")
                    GoTo uscita
                Case "CK2"
                    ' A CK2 pre-battery gets no control parts at all.
                    If _pSection.preBattery Then
                        GoTo uscita
                    End If

                    ' comSte1 encodes the command for the battery's position: -1 none, 0
                    ' modulating, 1 to 4 on-off steps. Within each position, later checks override
                    ' earlier ones. For positions 1 and 2 the modulating flag is checked last and
                    ' wins; for position 3 the 3- and 4-step flags are checked last and win.
                    Dim comSte1, comSte2 As Integer
                    comSte1 = -1
                    comSte2 = -1
                    '
                    Select Case _pSection.numberBatteryInOrder
                        Case 1
                            If xActivateFields.Item("b1DOprimaCK2") Or xActivateFields.Item("b1DOprimaCH2") Then
                                comSte1 = 1
                            End If
                            If xActivateFields.Item("b2DOprimaCK2") Or xActivateFields.Item("b2DOprimaCH2") Then
                                comSte1 = 2
                            End If
                            If xActivateFields.Item("b3DOprimaCK2") Then
                                comSte1 = 3
                            End If
                            If xActivateFields.Item("b4DOprimaCK2") Then
                                comSte1 = 4
                            End If
                            If xActivateFields.Item("bModprimaCK2") Or xActivateFields.Item("bModprimaCH2") Then
                                comSte1 = 0
                            End If
                        Case 2
                            ' prendo i comandi off
                            If xActivateFields.Item("b1DOCK2") Or xActivateFields.Item("b1DOCH2") Then
                                comSte1 = 1
                            End If
                            If xActivateFields.Item("b2DOCK2") Or xActivateFields.Item("b2DOCH2") Then
                                comSte1 = 2
                            End If
                            If xActivateFields.Item("b3DOCK2") Then
                                comSte1 = 3
                            End If
                            If xActivateFields.Item("b4DOCK2") Then
                                comSte1 = 4
                            End If
                            If xActivateFields.Item("bModCK2") Or xActivateFields.Item("bModCH2") Then
                                comSte1 = 0
                            End If
                        Case 3
                            If xActivateFields.Item("b1DOterzaCK2") Or xActivateFields.Item("b1DOterzaCH2") Then
                                comSte1 = 1
                            End If
                            If xActivateFields.Item("b2DOterzaCK2") Or xActivateFields.Item("b2DOterzaCH2") Then
                                comSte1 = 2
                            End If
                            If xActivateFields.Item("bModterzaCK2") Or xActivateFields.Item("bModterzaCH2") Then
                                comSte1 = 0
                            End If
                            If xActivateFields.Item("b3DOterzaCK2") Then
                                comSte1 = 3
                            End If
                            If xActivateFields.Item("b4DOterzaCK2") Then
                                comSte1 = 4
                            End If
                    End Select

                    ' The AhuKit IO code is added before the command check, so it is included even
                    ' when no command is selected.
                    If xActivateFields.Item("bAhuKit") Then
                        Dim codenable As String = GetDirectCode("AhuKit", _pSection, "IO", 1, "", -1, "", False, "value")
                        Code = Code & codenable
                    End If
                    '
                    If comSte1 < 0 Then
                        ' With no command selected, nothing more is added for CK2.
                        GoTo uscita
                    End If
                    '
                    If Not xActivateFields.Item("bAhuKit") Then
                        If comSte1 = 0 Then
                            ' Searches the IO catalogue for the first part noted "Batterie
                            ' espansione diretta". For modulating control it needs P01 and P02
                            ' both equal to 1; otherwise it needs P01 equal to the step count.
                            ' Only the first match is used, and nothing is added if there is no
                            ' match.
                            For ioIndex As Integer = 0 To AllParts.InputOutput.Count - 1
                                Dim ioPart As SinglePart = AllParts.GetGroupSinglePart("IO", ioIndex)
                                If ioPart.P01 = 1 And ioPart.P02 = 1 And ioPart.pNotes = "Batterie espansione diretta" Then
                                    ' numberOfSinglePart is shared, so each appended part gets the
                                    ' next number for the whole run. The part is tagged with this
                                    ' section and quantity 1 before its string is taken.
                                    numberOfSinglePart = numberOfSinglePart + 1
                                    ioPart.idP = numberOfSinglePart
                                    ioPart.rifSE = "SE" & intSE
                                    ioPart.quantity = 1
                                    Code = Code & ioPart.StringPartAircalc
                                    Exit For
                                End If
                            Next
                        Else
                            For ioIndex As Integer = 0 To AllParts.InputOutput.Count - 1
                                Dim ioPart As SinglePart = AllParts.GetGroupSinglePart("IO", ioIndex)
                                If ioPart.P01 = comSte1 And ioPart.pNotes = "Batterie espansione diretta" Then
                                    numberOfSinglePart = numberOfSinglePart + 1
                                    ioPart.idP = numberOfSinglePart
                                    ioPart.rifSE = "SE" & intSE
                                    ioPart.quantity = 1
                                    Code = Code & ioPart.StringPartAircalc
                                    Exit For
                                End If
                            Next
                        End If
                        '
                        Call myQE.AddAccessories("Il consenso alla batteria ad espansione diretta ""batteria freddo"" dovrà essere interbloccato dal flusso aria mandata")
                        If comSte1 = 0 Then
                            Call myQE.AddActiveIO("DO", "Consenso Batteria Fredda (batteria evaporante)")
                        Else
                            ' One digital output per step: comSte1 = 3 registers Step 1, Step 2
                            ' and Step 3. Modulating control registers a single output without a
                            ' step number.
                            For stepIndex As Integer = 1 To comSte1
                                Call myQE.AddActiveIO("DO", "Consenso Batteria Fredda (batteria evaporante) Step " & stepIndex)
                            Next
                        End If
                    End If
                    GoTo uscita
                    '
                    'in campo
                Case "CH3"
                    ' A CH3 pre-battery gets nothing.
                    If _pSection.preBattery Then
                        GoTo uscita
                    End If

                    ' For other CH3 coils, predisposition parts and their digital/analog I/O are
                    ' added when any of the three position flags is set. The name element below is
                    ' added whether or not a flag is set.
                    If xActivateFields.Item("bPredispCH3") Or xActivateFields.Item("bPredispPrimaCH3") Or xActivateFields.Item("bPredispTerzaCH3") Then

                        Code = Code & GetDirectCode("", _pSection, "IO", 1, "Predisposizione valvola vapore e servocomando modulante", -1, "", False, "value")
                        Code = Code & GetDirectCode("", _pSection, "CablMont", 1, "Cablaggio servocomando modulante valvola batteria ad acqua/vapore", -1, "", False, "value")

                        '
                        Call myQE.AddActiveIO("DO", "Consenso Batteria Vapore (predisposizione)")
                        '
                        Call myQE.AddActiveIO("AO", "Valvola Batteria Vapore (predisposizione)")
                    End If
                    '
                    If _pSection.UN = manageUnit.One Then
                        ' Only unit kind One goes to the Mand list; every other kind goes to the
                        ' Rip list. Kind Two never gets here because of the early return.
                        Call myQE.AddNameElementsMand("le Batterie a vapore")
                    Else
                        Call myQE.AddNameElementsRip("le Batterie a vapore")
                    End If
                    GoTo uscita
                Case "CH1", "CK1"
                    ' batterie ad acqua: gestione valvola di regolazione
                Case Else
                    GoTo uscita
            End Select
            '***********************************************************************************************************************************
            Else
                ' ********************************
                '      Batteria elettrica (CEE)
                '   sono potenza su stadi, innesti
                ' ********************************
                Dim comEst As Integer = -1
                ' comEst encodes the electric command: -1 none, 1 to 4 on-off, 5 modulating.
                ' comOff is not read anywhere in this function.
                Dim comOff As Integer = -1
                ' Electric coil data come from the coil outputs. CEEPerStadio splits the max power
                ' over the steps; for example, maxp 12 with 3 steps gives 4 per step.
                Dim NumStadiCEE As Integer = O.GetValue("CO" & idCO & ".OUT.steps")
                Dim NumStadiPhCEE As Integer = O.GetValue("CO" & idCO & ".OUT.phases")
                ' The voltage goes through CInt before being stored in a Double, so any fractional
                ' part is rounded away.
                Dim TensEE As Double = CInt(O.GetValue("CO" & idCO & ".OUT.volt"))
                Dim PotkWCEE As Double = O.GetValue("CO" & idCO & ".OUT.power")
                Dim PotCEE As Double = O.GetValue("CO" & idCO & ".OUT.maxp")
                Dim CEEPerStadio As Double = PotCEE / NumStadiCEE
                Dim descrPotStadio As Double = CEEPerStadio * NumStadiCEE
                Dim CEExPre = String.Empty
                Dim digCEE As New Actuator
                digCEE.ActuatorSetType("CEE")
                '
                If _pSection.preBattery Then
                    ' A pre-battery uses only the step flags, and the last one set wins. Otherwise
                    ' only the flags of the set matching numberOfCEE (1 or 2) count, and the
                    ' modulating flag, checked last, wins. With any other numberOfCEE nothing
                    ' matches and comEst stays -1.
                    If xActivateFields.Item("b1DOCEEpre") Then
                        comEst = 1
                    End If
                    If xActivateFields.Item("b2DOCEEpre") Then
                        comEst = 2
                    End If
                    If xActivateFields.Item("b3DOCEEpre") Then
                        comEst = 3
                    End If
                    If xActivateFields.Item("b4DOCEEpre") Then
                        comEst = 4
                    End If
                Else
                    'COMANDO ON-OFF CEE MULTIPLA
                    If xActivateFields.Item("b1DOCEE") And _pSection.numberOfCEE = 1 Then
                        comEst = 1
                    End If
                    If xActivateFields.Item("b2DOCEE") And _pSection.numberOfCEE = 1 Then
                        comEst = 2
                    End If
                    If xActivateFields.Item("b3DOCEE") And _pSection.numberOfCEE = 1 Then
                        comEst = 3
                    End If
                    If xActivateFields.Item("b4DOCEE") And _pSection.numberOfCEE = 1 Then
                        comEst = 4
                    End If
                    If xActivateFields.Item("bModCEE") And _pSection.numberOfCEE = 1 Then
                        comEst = 5
                    End If
                    If xActivateFields.Item("b1DOCEE2") And _pSection.numberOfCEE = 2 Then
                        comEst = 1
                    End If
                    If xActivateFields.Item("b2DOCEE2") And _pSection.numberOfCEE = 2 Then
                        comEst = 2
                    End If
                    If xActivateFields.Item("b3DOCEE2") And _pSection.numberOfCEE = 2 Then
                        comEst = 3
                    End If
                    If xActivateFields.Item("b4DOCEE2") And _pSection.numberOfCEE = 2 Then
                        comEst = 4
                    End If
                    If xActivateFields.Item("bModCEE2") And _pSection.numberOfCEE = 2 Then
                        comEst = 5
                    End If
                End If
                '
                If _pSection.postBattery Then
                    ' This suffix is later appended to every step output name. Both extra flags
                    ' can add to it, giving "PostRiscEst+RiscInv+IntegrInv" when both are set.
                    CEExPre = "PostRiscEst"
                    If xActivateFields.Item("bPostEstivoInvernale") Then
                        CEExPre = CEExPre & "+RiscInv"
                    End If
                    If xActivateFields.Item("bPostEstivoIntegrazioneInvernale") Then
                        CEExPre = CEExPre & "+IntegrInv"
                    End If
                End If

                Dim typeBatt As String = "Batteria elettrica"
                If _pSection.numberOfCEE = 2 Then
                    typeBatt = typeBatt & " 2"
                End If
                Dim Descrcee As String = O.GetValue("CO" & idCO & ".OUT.name")
                Dim FrqHz As String = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={CO" & idCO & ".OUT.frqid}}")
                ' Current from max power and voltage, rounded to two decimals. For example, 12 at
                ' 400 gives 12000 / 692 = 17.34.
                Dim AEE As Double = Round((PotCEE * 1000) / (1.73 * TensEE), 2)
                '
                Dim contDesc As String = ""
                ' The printed control text follows comEst: 5 modulating, negative means manual or
                ' none, anything from 1 to 4 is on-off.
                If comEst = 5 Then
                    contDesc = "Modulante"
                ElseIf comEst < 0 Then
                    contDesc = "Comando manuale oppure nessun comando"
                Else
                    contDesc = "On-Off"
                End If

                ' This print and the alarm input below happen before the command check. They are
                ' therefore registered even when comEst is -1.
                Call myQE.AddElementForPrint(typeBatt, Descrcee, 1, PotCEE, TensEE,
                                    FrqHz, NumStadiPhCEE, AEE, 0, "", "", contDesc,
                                      NumStadiCEE, "")
                If _pSection.UN = manageUnit.One Then
                    Call myQE.AddAccessories("Il comando per le Batterie Elettriche dovrà essere interbloccato dal flusso di mandata e direttamente dal termostato")
                Else
                    Call myQE.AddNameElementsRip("le Batterie Elettriche")
                End If

                '************************************************************************
                '              segnale allarme e switch CEE predisposizione
                '************************************************************************
                Dim typeAllarme As String = String.Empty
                ' A post battery gets its own alarm input name and one note for each function flag
                ' that is set, so several flags produce several notes.
                If _pSection.postBattery Then
                    Call myQE.AddActiveIO("DI", "Allarme Batteria Elettrica di Post")
                    'testo wording extra
                    If xActivateFields.Item("bPostEstivo") Then
                        Call myQE.AddAccessories("Batteria Elettrica con funzione di Solo Post Riscaldamento Estivo")
                    End If
                    '
                    If xActivateFields.Item("bPostEstivoInvernale") Then
                        Call myQE.AddAccessories("Batteria Elettrica con funzione di Post Riscaldamento Estivo + Riscaldamento Invernale")
                    End If
                    '
                    If xActivateFields.Item("bPostEstivoIntegrazioneInvernale") Then
                        Call myQE.AddAccessories("Batteria Elettrica con funzione di Solo Post Riscaldamento Estivo + Integrazione Invernale")
                    End If
                    '
                    If xActivateFields.Item("bIntegrazioneInvernale") Then
                        Call myQE.AddAccessories("Batteria Elettrica con funzione di Solo Integrazione Invernale")
                    End If
                    '
                    If xActivateFields.Item("bPostInvernale") Then
                        Call myQE.AddAccessories("Batteria Elettrica con funzione di Solo Riscaldamento Invernale")
                    End If
                Else
                    Call myQE.AddActiveIO("DI", "Allarme Batteria Elettrica")
                End If

                ' Se solo Potenza non introduce i codici
                If xActivateFields.Item("bSoloPotenza") Then
                    ' Power-only mode sends the cable and connection codes to myQE's output
                    ' instead of the result, then returns immediately. That skips the control I/O,
                    ' the PID actuator and the protection codes. If neither bCEEaStadi nor
                    ' bCEEModulante is set, empty strings are still passed to AddCodeOutput.
                    Dim outputCode As String = String.Empty
                    Dim outputCode2 As String = String.Empty
                    If xActivateFields.Item("bCEEaStadi") Then
                        ' Staged cabling: the rounded-up distance over 160 is multiplied by the
                        ' step count, each run at the per-step power. For example, distance 200
                        ' with 3 steps gives 2 * 3 = 6. One connection is added per step.
                        outputCode = GetDirectCode("", _pSection, "CablMont", CInt(System.Math.Ceiling(FA_QE_Dist((_pSection.numberSection).ToString) / 160) * NumStadiCEE), "GR.CABL. BE",
                                                   CEEPerStadio, "compreso", False, "value")
                        outputCode2 = GetDirectCode("", _pSection, "CablMont", NumStadiCEE, "GR.CONNESSIONE BE", CEEPerStadio, "compreso", False, "value")
                        myQE.AddBoxFeature(3, CEEPerStadio, NumStadiCEE, False)
                    ElseIf xActivateFields.Item("bCEEModulante") Then
                        outputCode = GetDirectCode("", _pSection, "CablMont", CInt(System.Math.Ceiling(FA_QE_Dist((_pSection.numberSection).ToString) / 160)), "GR.CABL. BE",
                                                   PotCEE, "compreso", False, "value")
                        outputCode2 = GetDirectCode("", _pSection, "CablMont", 1, "GR.CONNESSIONE BE", PotCEE, "compreso", False, "value")
                        myQE.AddBoxFeature(5, PotCEE, 1, False)
                    End If
                    Call myQE.AddCodeOutput(outputCode)
                    Call myQE.AddCodeOutput(outputCode2)
                    Return Code
                End If
                '
                If comEst < 0 Then
                    ' With no command, nothing beyond the print and alarm entries is added.
                    GoTo uscita
                End If
                '
                If comEst = 5 Then
                    '
                    ' *****************************************************************************************************************************
                    '
                    '                   BATTERIA MODULANTE
                    '
                    ' *****************************************************************************************************************************
                    '
                    '
                    Code = Code & GetDirectCode("", _pSection, "IO", 1, "Output Digitale+Analogico per Batteria Elettrica Modulante", -1, "", False, "value")
                    '
                    'Cavi montanti
                    If NumStadiCEE > 1 Then
                        ' The extra control wiring is added only when the modulating coil has more
                        ' than one step.
                        Code = Code & GetDirectCode("", _pSection, "CablMont", 1, "controllo modulante", -1, "", False, "value")
                    End If
                    '
                    Call myQE.AddAccessories("Per le batterie modulanti installare relè allo stato solido")
                    '
                    ' inserisco output analogico per regolazione BE modulante
                    Call myQE.AddActiveIO("DO", "Consenso Accensione Bat. Elettrica Mod.")
                    If _pSection.postBattery Then
                        Call myQE.AddActiveIO("AO", "Regolazione Batteria Elettrica Modulante di Post")
                    Else
                        Call myQE.AddActiveIO("AO", "Regolazione Batteria Elettrica Modulante")
                    End If
                    Call myQE.AddBoxFeature(5, PotCEE, 1, False)

                    If Not xActivateFields.Item("bQEProcCaviControllo") Then
                        ' Modulating cabling counts runs for the whole power, not per step. The
                        ' connection code below is added even when bQEProcCaviControllo suppresses
                        ' the cables.
                        Code = Code & GetDirectCode("", _pSection, "CablMont", CInt(System.Math.Ceiling(FA_QE_Dist((_pSection.numberSection).ToString) / 160)), "GR.CABL. BE",
                                                PotCEE, "compreso", False, "value")
                    End If
                    Code = Code & GetDirectCode("", _pSection, "CablMont", 1, "GR.CONNESSIONE BE", PotCEE, "compreso", False, "value")
                    '
                Else
                    '*******************************************************
                    ' caso Vrv o Bosch vari stadi consecutivi
                    '*******************************************************
                    For si As Integer = 1 To NumStadiCEE
                        ' The on-off path adds one IO code and one output per step, counted from
                        ' NumStadiCEE rather than from comEst. So 2 steps with the 4-step flag
                        ' still give two of each.
                        Code = Code & GetDirectCode("9_Nr 1 DO BatEl", _pSection, "IO", 1, "", -1, "", False, "value")
                    Next
                    'caso Vrv o Bosch vari stadi consecutivi
                    For X As Integer = 1 To NumStadiCEE
                        If CEExPre <> String.Empty Then
                            myQE.AddActiveIO("DO", "Consenso Batteria Elettrica Step " & X & " " & CEExPre)
                        Else
                            myQE.AddActiveIO("DO", "Consenso Batteria Elettrica Step " & X)
                        End If
                    Next

                    '
                    Call myQE.AddBoxFeature(3, CEEPerStadio, NumStadiCEE, False)
                    '
                    ' *****************************************************************************************************************************
                    '
                    '                   BATTERIA
                    '
                    ' *****************************************************************************************************************************
                    '
                    If Not xActivateFields.Item("bQEProcCaviControllo") Then
                        ' Same cable formula as the power-only staged case, gated by
                        ' bQEProcCaviControllo. The connection code is added in either case.
                        Code = Code & GetDirectCode("", _pSection, "CablMont", CInt(System.Math.Ceiling(FA_QE_Dist((_pSection.numberSection).ToString) / 160) * NumStadiCEE), "GR.CABL. BE",
                        CEEPerStadio, "compreso", False, "value")
                    End If
                    Code = Code & GetDirectCode("", _pSection, "CablMont", NumStadiCEE, "GR.CONNESSIONE BE", CEEPerStadio, "compreso", False, "value")

                End If

                ' digCEE is attached only on command paths that get this far, and it carries only
                ' its type.
                PID(PID.Count - 1).AddActuator(digCEE)

                'cavi montanti BE-QE
                Code = Code & GetDirectCode("", _pSection, "CablMont", CInt(System.Math.Ceiling(FA_QE_Dist((_pSection.numberSection).ToString) / 160)), "PROTEZIONE BE", -1, "", False, "value")
                ' The protection codes close the electric branch. The cable one scales with the
                ' rounded-up distance over 160; the second is a single item. Control then jumps to
                ' the exit, so electric coils never reach the valve section.
                Code = Code & GetDirectCode("", _pSection, "CablMont", 1, "PROT. BE", -1, "", False, "value")

                GoTo uscita



                ' ********************************
                '      Batteria idraulica
                ' ********************************
            End If
        
        '
        If O.GetValue("CO" & idCO & ".OUT.medte").ToString.Trim <> "" Then
            ' The temperatures are overwritten only when medte is non-empty. medta is then read as
            ' well, so it must be numeric whenever medte is set.
            medteSystem = CDbl(O.GetValue("CO" & idCO & ".OUT.medte"))
            medtaSystem = CDbl(O.GetValue("CO" & idCO & ".OUT.medta"))
        End If
        If _pSection.predForFreezeProbe And xActivateFields.Item("bSondaAntigeloBA") Then
            ' An extra probe part is added when either temperature exceeds 110.0. With the 10.0
            ' defaults it is not added.
            If medteSystem > 110.0 Or medtaSystem > 110.0 Then
                Code = Code & GetDirectCode("", _pSection, "SondeTrasduttori", 1, "FreezeProbe", -1, "", False, "value")
            End If
        End If


        '
        ' ***************************************************************************************************************************
        '
        '               INDIVIDUAZIONE TIPIZZAZIONE VALVOLA DI REGOLAZIONE
        '
        ' ***************************************************************************************************************************
        '
        If _pSection.preBattery Then  'preCalda
            '
            If xActivateFields.Item("b3vieServoPre") Or xActivateFields.Item("b3vieServoRaccPre") Then
                ' Valve type comes from the pre-battery flags first, then from the position flags.
                ' In each group later checks override earlier ones, so 2-way beats 3-way and
                ' predisposition beats both.
                controllo = 3
            End If
            If xActivateFields.Item("b2vieServoPre") Or xActivateFields.Item("b2vieServoRaccPre") Then
                controllo = 2
            End If
            If xActivateFields.Item("b3vieServoRaccPre") Or xActivateFields.Item("b2vieServoRaccPre") Then
                ' Any "Racc" variant also requests the pipe fittings added at the end of the
                ' function.
                esclusioneRaccordoFilettato = True
            End If
            If xActivateFields.Item("bPredispPre") Then
                controllo = 1
            End If

        End If

            ' This Select runs for pre-batteries too and can override their choice; positions
            ' other than 1 to 3 leave the value unchanged. CH1 and CK1 flags are tested together,
            ' so a flag for either coil kind counts for whichever coil the section holds.
            Select Case _pSection.numberBatteryInOrder
                Case 1
                    If xActivateFields.Item("b3vieServoPrimaCH1") Or xActivateFields.Item("b3vieServoRaccPrimaCH1") Then
                        controllo = 3
                    End If
                    If xActivateFields.Item("b3vieServoPrimaCK1") Or xActivateFields.Item("b3vieServoRaccPrimaCK1") Then
                        controllo = 3
                    End If
                    If xActivateFields.Item("b2vieServoPrimaCH1") Or xActivateFields.Item("b2vieServoRaccPrimaCH1") Then
                        controllo = 2
                    End If
                    If xActivateFields.Item("b2vieServoPrimaCK1") Or xActivateFields.Item("b2vieServoRaccPrimaCK1") Then
                        controllo = 2
                    End If
                    If xActivateFields.Item("b3vieServoRaccPrimaCH1") Or xActivateFields.Item("b2vieServoRaccPrimaCH1") Then
                        esclusioneRaccordoFilettato = True
                    End If
                    If xActivateFields.Item("b3vieServoRaccPrimaCK1") Or xActivateFields.Item("b2vieServoRaccPrimaCK1") Then
                        esclusioneRaccordoFilettato = True
                    End If
                    If xActivateFields.Item("bPredispPrimaCH1") Or xActivateFields.Item("bPredispPrimaCK1") Then
                        controllo = 1
                    End If
                Case 2
                    If xActivateFields.Item("b3vieServoCH1") Or xActivateFields.Item("b3vieServoRaccCH1") Then
                        controllo = 3
                    End If
                    If xActivateFields.Item("b3vieServoCK1") Or xActivateFields.Item("b3vieServoRaccCK1") Then
                        controllo = 3
                    End If
                    If xActivateFields.Item("b2vieServoCH1") Or xActivateFields.Item("b2vieServoRaccCH1") Then
                        controllo = 2
                    End If
                    If xActivateFields.Item("b2vieServoCK1") Or xActivateFields.Item("b2vieServoRaccCK1") Then
                        controllo = 2
                    End If
                    If xActivateFields.Item("b3vieServoRaccCH1") Or xActivateFields.Item("b2vieServoRaccCH1") Then
                        esclusioneRaccordoFilettato = True
                    End If
                    If xActivateFields.Item("b3vieServoRaccCK1") Or xActivateFields.Item("b2vieServoRaccCK1") Then
                        esclusioneRaccordoFilettato = True
                    End If
                    If xActivateFields.Item("bPredispCH1") Or xActivateFields.Item("bPredispCK1") Then
                        controllo = 1
                    End If
                Case 3
                    If xActivateFields.Item("b3vieServoTerzaCH1") Or xActivateFields.Item("b3vieServoRaccTerzaCH1") Then
                        controllo = 3
                    End If
                    If xActivateFields.Item("b3vieServoTerzaCK1") Or xActivateFields.Item("b3vieServoRaccTerzaCK1") Then
                        controllo = 3
                    End If
                    If xActivateFields.Item("b2vieServoTerzaCH1") Or xActivateFields.Item("b2vieServoRaccTerzaCH1") Then
                        controllo = 2
                    End If
                    If xActivateFields.Item("b2vieServoTerzaCK1") Or xActivateFields.Item("b2vieServoRaccTerzaCK1") Then
                        controllo = 2
                    End If
                    If xActivateFields.Item("b3vieServoRaccTerzaCH1") Or xActivateFields.Item("b2vieServoRaccTerzaCH1") Then
                        esclusioneRaccordoFilettato = True
                    End If
                    If xActivateFields.Item("b3vieServoRaccTerzaCK1") Or xActivateFields.Item("b2vieServoRaccTerzaCK1") Then
                        esclusioneRaccordoFilettato = True
                    End If
                    If xActivateFields.Item("bPredispTerzaCH1") Or xActivateFields.Item("bPredispTerzaCK1") Then
                        controllo = 1
                    End If
            End Select

        '
        If controllo = 0 Then
            '
            GoTo uscita
            '
        End If
        ' *********************************************

        Dim typePred As String = String.Empty

        ' **********************************************************************************************************
        '               PREDISPOSIZIONE
        ' **********************************************************************************************************
        '
        If controllo = 1 Then
            '
            typePred = " (predisposizione)"
            ' Predisposition adds digital and analog IO and servo wiring but no valve. typePred
            ' marks the I/O names registered below.
            Code = Code & GetDirectCode("Nr 1 Output Digitale ValvolaH2O", _pSection, "IO", 1, "", -1, "", False, "value")
            Code = Code & GetDirectCode("Nr 1 Output Analogico ValvePred", _pSection, "IO", 1, "", -1, "", False, "value")
            Code = Code & GetDirectCode("", _pSection, "CablMont", 1, "Cablaggio servocomando modulante valvola batteria ad acqua/vapore", -1, "", False, "value")
            '
            ' **********************************************************************************************************
            '               QUOTATE
            ' **********************************************************************************************************
        Else
            ' A quoted valve creates an actuator typed by its way count, e.g. controllo 3 gives
            ' "Valvola3Vie". It is numbered from the shared numbValvola counter. The last PID
            ' entry's CO type becomes PROM or the section's battery type.
            Dim ValveTrad As New Actuator
            numbValvola = numbValvola + 1
            ValveTrad.ActuatorSetType("Valvola" & controllo & "Vie")
            ValveTrad.ActuatorSetNumber(numbValvola)
            ValveTrad.ActuatorSetPositionOnCO(0)
            PID(PID.Count - 1).AddActuator(ValveTrad)


            If _pSection.promBattery Then
                PID(PID.Count - 1).SetTypeCO("PROM")
            Else
                PID(PID.Count - 1).SetTypeCO(_pSection.batteryType)
            End If
            '
        End If
        '
        '************************************************************************
        'AGGIUNTO PER COMMI PRODUZIONE
        ' 
        Dim strExtWires As String = String.Empty
        ' valvole di miscelazione acqua-vapore
        If _pSection.postBattery Then
            If xActivateFields.Item("bPostEstivo") Then
                ' strExtWires keeps the value from the last matching flag. bPostInvernale adds its
                ' note but leaves the suffix unchanged.
                strExtWires = " PostRiscEst"
                Call myQE.AddAccessories("Batteria Calda con funzione di Solo Post Riscaldamento Estivo")
            End If
            '
            If xActivateFields.Item("bPostEstivoInvernale") Then
                strExtWires = " PostRiscEst+RiscInv"
                Call myQE.AddAccessories("Batteria Calda con funzione di Post Riscaldamento Estivo + Riscaldamento Invernale")
            End If
            '
            If xActivateFields.Item("bPostEstivoIntegrazioneInvernale") Then
                strExtWires = " PostRiscEst+IntegrInv"
                Call myQE.AddAccessories("Batteria Calda con funzione di Solo Post Riscaldamento Estivo + Integrazione Invernale")
            End If
            '
            If xActivateFields.Item("bIntegrazioneInvernale") Then
                strExtWires = " Solo Integrazione Invernale"
                Call myQE.AddAccessories("Batteria Calda con funzione di Solo Integrazione Invernale")
            End If
            '
            If xActivateFields.Item("bPostInvernale") Then
                Call myQE.AddAccessories("Batteria Calda con funzione di Solo Riscaldamento Invernale")
            End If
            '
        End If
        ' **************************************************************************************************
        '      consenso pompa CALDA-FREDDA
        ' **************************************************************************************************

        If O.GetValue("CO" & idCO & ".INP.MOD2.active") = 1 Then
            ' When MOD2 is active, the outputs get the combined hot/cold name whatever the coil
            ' kind. Otherwise the name depends on CH1 or CK1, and only the hot one carries the
            ' post suffix. The analog name is also added to the last PID entry.
            Call myQE.AddActiveIO("DO", "Consenso Pompa Batteria Fredda/Calda" & typePred)
            Call myQE.AddActiveIO("AO", "Valvola Batteria Fredda/Calda" & typePred)
            PID(PID.Count - 1).AddActiveIO("Valvola Batteria Fredda/Calda" & typePred)
        Else
            '
            If idCompCoil = "CH1" Then
                Call myQE.AddActiveIO("DO", "Consenso Pompa Batteria Calda" & strExtWires & typePred)
                Call myQE.AddActiveIO("AO", "Valvola Batteria Calda" & strExtWires & typePred)
                PID(PID.Count - 1).AddActiveIO("Valvola Batteria Calda" & strExtWires & typePred)
            End If

            '
            If idCompCoil = "CK1" Then
                Call myQE.AddActiveIO("DO", "Consenso Pompa Batteria Fredda" & typePred)
                Call myQE.AddActiveIO("AO", "Valvola Batteria Fredda" & typePred)
                PID(PID.Count - 1).AddActiveIO("Valvola Batteria Fredda" & typePred)
            End If
        End If

        ' Predisposition stops here, with no sizing and no valve part.
        If controllo = 1 Then
            '
            GoTo uscita
            '
        End If
        '
        ' ***************************************************************************************************************************************
        '     dimensionamento di massima per gestione valvola
        ' ***************************************************************************************************************************************
        '
        MedFlow = CDbl(O.GetValue("CO" & idCO & ".OUT.medflow"))
        MedPa = CDbl(O.GetValue("CO" & idCO & ".OUT.medpa"))
        ' TendRif and the DN string are used only as arguments to BatteryRaccTube.
        TendRif = CInt(O.GetValue("CO" & idCO & ".OUT.saqta"))
        dnRaccordoFilettato = "DN" & O.GetValue("CO" & idCO & ".OUT.conin")

        ' KvCC = MedFlow * 3.6 / sqrt(MedPa / 100); for example, flow 1.0 and pressure drop 400
        ' give 3.6 / 2 = 1.8. If either value is 0, KvCC stays 0. Then kvsvalve / 0 is positive
        ' infinity in Double arithmetic, so no valve matches and ValveNotFound is added.
        If MedFlow <> 0 And MedPa <> 0 Then
            '
            KvCC = MedFlow * 3.6 / Sqrt(MedPa / 100)

        End If

        Dim Valve As SinglePart
        ' Valve starts at the first "Valvole" entry and is reassigned on each loop pass. After the
        ' loop it holds the chosen valve when ValveFound is True.
        Valve = AllParts.GetGroupSinglePart("Valvole", 0)
        '
        '
        Dim k As Integer
        For k = 0 To AllParts.ValvoleBatterie.Count - 1
            '
            '
            Valve = AllParts.GetGroupSinglePart("Valvole", k)
            ' Entries with kvs 0 or an empty DN are skipped. This also keeps kvsvalve non-zero in
            ' the ratio below.
            If Valve.kvs = 0 Or Valve.DN = String.Empty Then
                'errore in dimensionamento valvola
                Continue For
            End If

            ValveDN = Valve.DN

            kvsvalve = Valve.kvs

            '
            If Valve.nWayValve = controllo Then
                '
                Dim kvsrequired As Double = kvsvalve / KvCC
                '
                'quotate minori come dalla libreria 0.5 -> 3.75 e nessun check su DZZ
                FindValve = True
                '
                If kvsrequired > 0.75 And kvsrequired < 1.5 Then
                    ' The first valve with the same number of ways whose kvs / KvCC ratio lies
                    ' strictly between 0.75 and 1.5 is chosen. With KvCC 1.8, kvs 2.5 gives 1.39
                    ' and is taken, while kvs 1.2 gives 0.67 and is passed over. Catalogue order
                    ' decides between several fits.
                    ValveFound = True '0.75
                    Exit For
                End If
            End If

        Next
        '
        If ValveFound = False Then
            '
            Code = Code & GetDirectCode("ValveNotFound", _pSection, "Valvole", 1, "", -1, "", False, "value")
            ' With no fitting valve, only the not-found code is added and the function ends.
            GoTo uscita
            '
        End If
        '
        numberOfSinglePart = numberOfSinglePart + 1
        ' The chosen valve is numbered from the shared counter and tagged with the section, in the
        ' same way as the IO parts above.
        Valve.idP = numberOfSinglePart
        Valve.rifSE = "SE" & intSE
        Valve.quantity = 1
        '
        If escludiElementiInCampo And Valve.elementoInCampo Then
            '
        Else
            '
            Code = Code & Valve.StringPartAircalc
            '
            Code = Code & GetDirectCode(Valve.valveServoComando, _pSection, "Valvole", 1, "", -1, "", False, "value")
            ' The servo and threaded fittings use codes stored on the chosen valve, with fittings
            ' counted by the way count, 2 or 3. All of these are skipped when in-field elements
            ' are excluded and this valve is one.
            Code = Code & GetDirectCode(Valve.valveRaccordoFilettato, _pSection, "Valvole", controllo, "", -1, "", False, "value")
            ' The low-temperature fitting and its note are added when either media temperature is
            ' 3.0 or below.
            If medteSystem <= 3.0 Or medtaSystem <= 3.0 Then
                Code = Code & GetDirectCode(Valve.valveRaccordoLowT, _pSection, "Valvole", 1, "", -1, "", False, "value")
                Call myQE.AddAccessories("Presenza del riscaldatore premistoppa")

            End If
        End If

        ' The valve wiring is added even when the valve itself was left out as an excluded
        ' in-field element.
        Code = Code & GetDirectCode(Valve.cablaggio, _pSection, "CablMont", 1, "", -1, "", False, "value")

        If Not esclusioneRaccordoFilettato Then
            ' Without a "Racc" flag, the valve is quoted without hydraulic fittings and the
            ' function ends here.
            Code = Code & GetDirectCode("", _pSection, "Valvole", 1, "senza raccordi idraulici", -1, "", False, "value")
            GoTo uscita
        End If
        '
        If escludiElementiInCampo And Valve.elementoInCampo Then
            '
        Else
            '
            Code = Code & BatteryRaccTube(_pSection, TendRif, controllo, dnRaccordoFilettato, ValveDN)

        End If
        ' Pipe fittings come from BatteryRaccTube unless the valve is an excluded in-field
        ' element. The fitted-assembly code is added in both cases.
        Code = Code & GetDirectCode("", _pSection, "Valvole", 1, "Raccordi Idraulici, forniti montati", -1, "", False, "value")

uscita:
        ' Shared exit for every path except the two early returns. It returns whatever has been
        ' accumulated, which may be empty.
        Return Code
        '
    End Function
    '
End Class
