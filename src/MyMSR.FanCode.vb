' Builds the text of price-list codes for one fan section of a unit and, along the way, records
' the section's electrical data in myQE and its actuators in the last entry of PID. FanCode first
' scans the section's components to find the fan, the motor and an optional frequency controller,
' then reads their outputs through O. It derives a differential pressure from the fan's airflow
' and K factor and adds transducers, cabling and IO codes chosen by the xActivateFields options
' and the unit side. A lookup failure or an out-of-range pressure sets criticalError and a
' localized criticalErrorString, but the method carries on. PID must already hold at least one
' entry, because every actuator is added to PID(PID.Count - 1).
Imports SELLENIX.Prezziario

Partial Public Class MyMSR


    ''' <summary>
    ''' Determina il tipo di FAN e la sua posizione
    ''' </summary>
    ''' <param name="_pSection">Sezione Trattamento</param>
    ''' <returns>Stringa di retorno(soggetta a cambiamenti)</returns>
    Public Function FanCode(ByVal _pSection As xSection) As String
        ' Accumulates every code returned by GetDirectCode; it is returned empty when the fan or
        ' the motor is missing.
        Dim strReturnCode As String = String.Empty
        Dim dblKwFan As Double = 0
        ' The three -1 values mean "not found". The component numbers are later tested against -1,
        ' and the motor power stays -1 when O reports "?" for it.
        Dim dblNumberFanMandata As Double = -1
        Dim dblNumberMotoreFanMandata As Double = -1
        Dim dblKwMotoreFanMandata As Double = -1
        ' Becomes "CON INV" only when a frequency controller component exists. It is appended to
        ' the cable lookup type at the end and decides whether the inverter block runs.
        Dim strControlloFAN As String = "NO INV"
        Dim strProduttoreINV As String = String.Empty
        Dim dblDeltaP As Double = 0
        Dim dblAirFlowFAN As Double = 0
        Dim dblKFan As Double = 0
        Dim dblQEPow As Double = 0
        ' Starts True and is changed only inside the inverter block, so a section without an
        ' inverter passes Not True = False to AddBoxFeature.
        Dim bIsCerPTO As Boolean = True
        Dim intNumberInverter As Integer = 0
        Dim intIpId As Integer = 0
        Dim intFabID As Integer = 0
        Dim bTrasducerPressEC As Boolean = False
        Dim bIsECON As Boolean = False
        Dim strVentilAggiuntivo As String = String.Empty
        ' Default operating state; later branches overwrite it, and the last assignment made is
        ' the one sent to the IO code.
        Dim strStatoFunzFan As String = " Velocità manuale (dalla tastiera dell'Inverter)"
        ' Cleared when the fan component is "CFANR". This switches the PTO rule, the K-factor
        ' lookup table and nothing else.
        Dim bIsFan As Boolean = True
        Dim strMarcaFan As String = String.Empty
        Dim strCodicePrezziario As String = String.Empty

        ' Unit One and any other side keep "Mandata"; only unit Two becomes "Ripresa". The text is
        ' embedded in accessory and IO labels.
        Dim strTipoFan As String = "Mandata"
        If _pSection.UN = manageUnit.Two Then strTipoFan = "Ripresa"

        'cerco il numero ventilatore
        For i As Integer = 0 To _pSection.components.Count - 1

            ' If a section lists several components of the same kind, the last one in the list
            ' wins, because each match overwrites the stored number.
            Select Case _pSection.ComponentAt(i)
                Case "CFANF", "CFANR"
                    dblNumberFanMandata = _pSection.NumberOfComponentAt(i)
                    If _pSection.ComponentAt(i) = "CFANR" Then bIsFan = False
                Case "CMOT"
                    dblNumberMotoreFanMandata = _pSection.NumberOfComponentAt(i)
                    ' An ecmot output equal to 1 marks the motor as EC. This later selects the EC
                    ' transducer items and the fan-head handling.
                    If O.GetValue("CO" & dblNumberMotoreFanMandata & ".OUT.ecmot") = 1 Then
                        bIsECON = True
                    End If
                ' The Inverter actuator is added to the last PID entry at once, so it is recorded
                ' even if the method later returns early for a missing fan or motor.
                Case "Frequency controler"
                    strControlloFAN = "CON INV"
                    intNumberInverter = _pSection.NumberOfComponentAt(i)
                    Dim NewActuator As Actuator = New Actuator()
                    NewActuator.ActuatorSetType("Inverter")
                    NewActuator.ActuatorSetPositionOnCO(0)
                    PID(PID.Count - 1).AddActuator(NewActuator)
            End Select

        Next

        'calcolo la potenza
        If dblNumberFanMandata = -1 Then Return strReturnCode
        ' Both the fan and the motor numbers are needed to build the O keys below. Without either,
        ' nothing more is added to myQE.
        If dblNumberMotoreFanMandata = -1 Then Return strReturnCode

        Dim strNameMotore As String = String.Empty
        Dim strNameInverter As String = String.Empty

        ' Any side other than One gets the "Ripresa" names. strNameMotore is therefore never empty
        ' when the element is printed below.
        If _pSection.UN = manageUnit.One Then
            strNameMotore = "Motore di Mandata"
            strNameInverter = "Inverter di Mandata"
        Else
            strNameMotore = "Motore di Ripresa"
            strNameInverter = "Inverter di Ripresa"
        End If

        'trovo il tipo di Fan
        Dim tipoFan As String = O.GetValue("CO" & dblNumberFanMandata & ".OUT.Name")

        'trovo la potenza elettrica ( -> dblKwMotoreFanMandata)
        If O.GetValue("CO" & dblNumberMotoreFanMandata & ".OUT.STP1.power").ToString().Trim() <> "?" Then
            ' The trimmed text is converted implicitly to Double and passed to myQE.KwFan. When O
            ' reports "?", the value stays -1 and is still used by the PTO rules and the cable
            ' lookups.
            dblKwMotoreFanMandata = O.GetValue("CO" & dblNumberMotoreFanMandata & ".OUT.STP1.power").ToString().Trim()
            myQE.KwFan(dblKwMotoreFanMandata)
        End If

        ' Evaluates the product of the fan's fqta and rqta inputs. The result, kept at 0 on "?",
        ' is used below as the divisor for pressure and as the quantity for cables and inverters.
        If O.ExecuteString("{MI:EVAL;{CO" & dblNumberFanMandata & ".INP.fqta}*{CO" & dblNumberFanMandata & ".INP.rqta};}") <> "?" Then
            dblQEPow = O.ExecuteString("{MI:EVAL;{CO" & dblNumberFanMandata & ".INP.fqta}*{CO" & dblNumberFanMandata & ".INP.rqta};}")
        End If

        'trovo l' AirFlow fan
        If O.GetValue("CO" & dblNumberFanMandata & ".OUT.airflow").ToString().Trim() <> "?" Then dblAirFlowFAN = O.GetValue("CO" & dblNumberFanMandata & ".OUT.airflow").ToString().Trim()
        ' The motor's voltage, frequency, phases and full-load current are read here only so they
        ' can be printed with the motor element.
        Dim strVoltagFan As String = O.GetValue("CO" & dblNumberMotoreFanMandata & ".OUT.volt")
        ' The frequency is looked up in tblEEFreq by the motor's frqid; despite its prefix, the
        ' variable holds a String.
        Dim dblFrequencyFan As String = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={CO" & dblNumberMotoreFanMandata & ".OUT.frqid}}")
        Dim PhasesFan = O.GetValue("CO" & dblNumberMotoreFanMandata & ".OUT.phases")
        Dim FullLoadAmp As String = O.GetValue("CO" & dblNumberMotoreFanMandata & ".OUT.STP1.amp")

        ' FAB stays "-" unless one of the PTO rules below applies; it is printed with the motor
        ' element.
        Dim FAB As String = "-"

        If bIsFan Then
            ' For a normal fan, PTO requires fabid 2 and more than 7.5 kW. For example, 11 kW with
            ' fabid 2 gives "PTO", while 5.5 kW does not.
            If O.GetValue("CO" & dblNumberFanMandata & ".OUT.FAB.fabid") = 2 And dblKwMotoreFanMandata > 7.5 Then
                FAB = "PTO"
            End If
        Else
            ' For a CFANR component the rule is reversed: 7.5 kW or less gives "PTO". An unread
            ' power of -1 also satisfies it.
            If dblKwMotoreFanMandata <= 7.5 Then
                FAB = "PTO"
            End If
        End If


        ' When neither rule matched, an actuator on the fan or on the motor whose textext is "PTO"
        ' can still set FAB.
        If Not FAB = "PTO" Then
            Dim listActuator As String = O.GetValue("CO" & dblNumberFanMandata & ".ac")
            ' The ac value is a comma-separated list of actuator numbers, each turned into an "AC"
            ' key.
            Dim listActuatorN() As String = Split(listActuator, ",")

            For n As Integer = 0 To listActuatorN.Length - 1
                If O.GetValue("AC" & listActuatorN(n) & ".OUT.textext") = "PTO" Then
                    FAB = "PTO"
                End If
            Next

            listActuator = O.GetValue("CO" & dblNumberMotoreFanMandata & ".ac")
            listActuatorN = Split(listActuator, ",")

            For i As Integer = 0 To listActuatorN.Length - 1
                If O.GetValue("AC" & listActuatorN(i) & ".OUT.textext") = "PTO" Then
                    FAB = "PTO"
                End If
            Next
        End If

        ' Records the motor row for printing, with dblQEPow as the quantity and the FAB tag
        ' decided above.
        If Not strNameMotore = String.Empty Then myQE.AddElementForPrint(strNameMotore, tipoFan, dblQEPow, dblKwMotoreFanMandata, strVoltagFan, dblFrequencyFan, PhasesFan, FullLoadAmp, 0, FAB, "", "", 0, "")

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Settaggio dei PARAMETRI DI FASE PER Le MM/RR
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If bIsFan Then
            ' The K factor is looked up by fan name, in tblFanFAusVk for a fan and in tblFanRAusVk
            ' for a CFANR component.
            strCodicePrezziario = O.ExecuteString("{MI:Lookup;FanFavNzCoe;tblFanFAusVk;FanFavName=""{CO" & dblNumberFanMandata & ".OUT.name}""}")
        Else
            strCodicePrezziario = O.ExecuteString("{MI:Lookup;FanRavNzCoe;tblFanRAusVk;FanRavName=""{CO" & dblNumberFanMandata & ".OUT.name}""}")
        End If

        ' "ERROR" or an empty result raises a critical error. dblDeltaP and intFabID then keep
        ' their initial 0 for the rest of the method, so the brand selections later yield an empty
        ' brand.
        If strCodicePrezziario = "ERROR" Or strCodicePrezziario = "" Then
            criticalError = True

            Select Case SistemaAircalc.idLanguage
                Case LanguageSelection.Italiano
                    criticalErrorString = "Il k factor del ventilatore non è definito. Contattare l'ufficio tecnico."
                Case LanguageSelection.French
                    criticalErrorString = "Le factor K du ventilateur n’est pas défini. Contacter le dpt technique."
                Case Else
                    criticalErrorString = "The fan K factor is undefined. Please contact the factory."
            End Select
        Else
            ' Implicit conversion of the looked-up text to Double.
            dblKFan = strCodicePrezziario

            ' PRESSIONE DIFFERENZIALE PER IL CONTROLLO DEL FAN "Trasduttore PT per FAN Mandata"
            If O.GetValue("CO" & dblNumberFanMandata & ".INP.fsdesign") <> 1 Then
                ' For example, airflow 10000 with dblQEPow 2 and K 100 gives ((10000 / 2) / 100)^2
                ' = 2500. When fsdesign is 1, the airflow is not divided by the quantity.
                dblDeltaP = ((dblAirFlowFAN / dblQEPow) / dblKFan) ^ 2
            Else
                dblDeltaP = ((dblAirFlowFAN / 1) / dblKFan) ^ 2
            End If

            ' Also used to pick the transducer brand in both branches further down.
            intFabID = O.GetValue("CO" & dblNumberFanMandata & ".OUT.FAB.fabid")

            Select Case intFabID
                Case 2, 109
                    Dim batchCode As String = O.GetValue("CO" & dblNumberFanMandata & ".OUT.name")

                    ' Substring(0, 3) expects the fan name to have at least three characters.
                    ' Names starting with "PFP" skip the density scaling.
                    If batchCode.Substring(0, 3) <> "PFP" Then
                        Dim density As Double = 1.2

                        ' Density falls back to 1.2 unless GD.BASE.density is returned as a
                        ' Double. For example, 2500 * 1.2 / 2 = 1500.
                        If (TypeOf O.GetValue("GD.BASE.density") Is Double) Then
                            density = O.GetValue("GD.BASE.density")
                        End If

                        dblDeltaP = dblDeltaP * density / 2
                    End If
            End Select

            ' Values inside the 900–1000 and 2350–2500 bands are pushed just above them. For
            ' example, 950 becomes 1001 and 2400 becomes 2501; 1500 is left as is.
            If (dblDeltaP >= 900 And dblDeltaP <= 1000) Then
                dblDeltaP = 1001
            ElseIf (dblDeltaP >= 2350 And dblDeltaP <= 2500) Then
                dblDeltaP = 2501
            End If

            If O.GetValue("CO" & dblNumberFanMandata & ".INP.fsdesign") <> 1 Then
                ' After the band adjustment, a pressure above 5000 is reported as a critical
                ' error. The transducer codes are still generated with that value.
                If dblDeltaP > 5000 And O.GetValue("CO" & dblNumberFanMandata & ".INP.fsdesign") <> 1 Then
                    criticalError = True

                    Select Case SistemaAircalc.idLanguage
                        Case LanguageSelection.Italiano
                            criticalErrorString = "Differenza di pressione per il trasduttore non corretta. Contattare l'ufficio tecnico."
                        Case LanguageSelection.French
                            criticalErrorString = "La pression différentielle mesurée est incorrect. Contacter le dpt technique"
                        Case Else
                            criticalErrorString = "Incorrect differential pressure detected. Please contact the factory."
                    End Select
                End If
            End If
        End If
        ' FINE DELLA PARTE SUL CALCOLO DEL DELTA P PER IL TRASDUTTORE DI PRESSIONE

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' COSE ACCESSORIE DEL FAN
        '+++++++++++++++++++++++

        If O.GetValue("CO" & dblNumberFanMandata & ".INP.fsdesign") <> 1 Then

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'PRESENZA DELLO STATO OPERATIVO FUNZIONAMENTI DEI FAN
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            If (_pSection.UN = manageUnit.One And xActivateFields("bPressostatoFanAM")) Or (_pSection.UN = manageUnit.Two And xActivateFields("bPressostatoFanAR") Or xActivateFields("bSauter") And xActivateFields("bPressostatoObb") And _pSection.UN = manageUnit.One Or xActivateFields("bSauter") And xActivateFields("bPressostatoObb1") And _pSection.UN = manageUnit.Two) Then '"Flussostato/i Ventilatore Consensi"
                ' The And terms bind before Or, and all flags are evaluated. The switch is added
                ' for side One with bPressostatoFanAM or with bSauter plus bPressostatoObb, and
                ' for side Two with bPressostatoFanAR or with bSauter plus bPressostatoObb1.
                strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Pressostato differenziale aria", 100, "compreso", True, "value")

                'aggiungo informazioni
                Dim NewActuator As New Actuator

                ' The flow-switch IO and the actuator type follow the side. A section that is
                ' neither One nor Two still adds an actuator, without a type or IO.
                If _pSection.UN = manageUnit.One Then
                    myQE.AddActiveIO("DI", "Flussostato Ventilatore Mandata")
                    NewActuator.AddActiveIO("Flussostato Ventilatore Mandata")
                    NewActuator.ActuatorSetType("PressostatoFanMandata")
                ElseIf _pSection.UN = manageUnit.Two Then
                    myQE.AddActiveIO("DI", "Flussostato Ventilatore Ripresa")
                    NewActuator.AddActiveIO("Flussostato Ventilatore Ripresa")
                    NewActuator.ActuatorSetType("PressostatoFanRipresa")
                End If
                ' This actuator is placed at position 3, while the inverter and pressure
                ' transducer actuators use position 0.
                NewActuator.ActuatorSetPositionOnCO(3)
                PID(PID.Count - 1).AddActuator(NewActuator)
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'LE RICHIESTE PER GESTIRE LA VELOCITA' DEI VENTILATORI
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            If xActivateFields("bFixSpeed") = True Or xActivateFields("bOnOffCentrifugal") = True Then
                ' Fixed speed applies from the global flags on either side, or from the
                ' side-specific flag matching this section. Both paths add the same IO code and
                ' set the same suffix.
                strReturnCode += GetDirectCode("Nr1 AOperFanDaProc", _pSection, "IO", 1, "", -1, "", False, "value")
                strVentilAggiuntivo = ": Velocità Fissa (dal Controllore)"
                strStatoFunzFan = " Velocità Fissa (dal Controllore)"
            ElseIf (xActivateFields("bFixSpeedMan") = True And _pSection.UN = manageUnit.One) Or (xActivateFields("bFixSpeedRip") = True And _pSection.UN = manageUnit.Two) Then
                strReturnCode += GetDirectCode("Nr1 AOperFanDaProc", _pSection, "IO", 1, "", -1, "", False, "value")
                strVentilAggiuntivo = ": Velocità Fissa (dal Controllore)"
                strStatoFunzFan = " Velocità Fissa (dal Controllore)"
            End If

            ' The potentiometer accessory note is added only if myQE.Accessories does not already
            ' hold it, so several sections share one note.
            If xActivateFields("bHandSpeedPot") = True Or xActivateFields("bHandSpeedPotRav") = True Then  'Trasduttore di posizione Mandata/Ripresa + Accessorio potenziometro"
                strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore di posizione", -1, "", False, "value")
                myQE.AddAccessories("Settaggio Ventilatore/i " & strTipoFan & ": Velocità manuale (dal Potenziomentro Esterno)")
                strStatoFunzFan = " Velocità manuale (dal Potenziomentro Esterno)"
                If Not myQE.Accessories.Contains("Per il montaggio dei potenziometri, prevedere forature e cablaggi sulla controporta interna") Then myQE.AddAccessories("Per il montaggio dei potenziometri, prevedere forature e cablaggi sulla controporta interna")
            ElseIf (xActivateFields("bHandSpeedPotMan") = True And _pSection.UN = manageUnit.One) Or (xActivateFields("bHandSpeedPotRip") = True And _pSection.UN = manageUnit.Two) Then 'Trasduttore di posizione Mandata + Accessorio potenziometro"
                ' The side-specific potentiometer flags produce the same items as the global ones;
                ' only the flag test differs.
                strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore di posizione", -1, "", False, "value")
                strStatoFunzFan = " Velocità manuale (dal Potenziomentro Esterno)"
                myQE.AddAccessories("Settaggio Ventilatore/i " & strTipoFan & ": Velocità manuale (dal Potenziomentro Esterno)")
                If Not myQE.Accessories.Contains("Per il montaggio dei potenziometri, prevedere forature e cablaggi sulla controporta interna") Then myQE.AddAccessories("Per il montaggio dei potenziometri, prevedere forature e cablaggi sulla controporta interna")
            End If

            ' blnActuator is True for any constant airflow or constant pressure option that
            ' applies to this section. The global and Rav flags apply to either side; the Man and
            ' Rip flags apply only to their own side.
            Dim blnActuator As Boolean = False

            If xActivateFields("bConstantAirflow") = True Or xActivateFields("bConstantInChannel") = True Or xActivateFields("bConstantInEnvironment") = True Then
                blnActuator = True
            ElseIf xActivateFields("bConstantInChannelRav") = True Or xActivateFields("bConstantInEnvironmentRav") = True Then
                blnActuator = True
            ElseIf (xActivateFields("bConstantAirflowMan") = True Or xActivateFields("bConstantInChannelMan") = True Or xActivateFields("bConstantInEnvironmentMan") = True) And _pSection.UN = manageUnit.One Then
                blnActuator = True
            ElseIf (xActivateFields("bConstantAirflowRip") = True Or xActivateFields("bConstantInChannelRip") = True Or xActivateFields("bConstantInEnvironmentRip") = True) And _pSection.UN = manageUnit.Two Then
                blnActuator = True
            End If

            If blnActuator Then
                ' The pressure transducer actuator is registered before the codes are chosen, so
                ' it is added whichever of the branches below runs.
                Dim NewActuator2 As New Actuator
                NewActuator2.ActuatorSetType("TrasduttorePressione")
                NewActuator2.ActuatorSetPositionOnCO(0)
                PID(PID.Count - 1).AddActuator(NewActuator2)

                ' tmpCD is False only for constant pressure in the room. In that mode the fixed
                ' room-pressure probe is used instead of a transducer sized by dblDeltaP.
                Dim tmpCD As Boolean = True
                If xActivateFields("bConstantInEnvironment") = True Or xActivateFields("bConstantInEnvironmentRav") = True Then
                    tmpCD = False
                ElseIf (xActivateFields("bConstantInEnvironmentMan") = True And _pSection.UN = manageUnit.One) Then
                    tmpCD = False
                ElseIf (xActivateFields("bConstantInEnvironmentRip") = True And _pSection.UN = manageUnit.Two) Then
                    tmpCD = False
                End If

                Dim strBrand As String = String.Empty
                Dim bIsInverter As Boolean = False

                If strControlloFAN = "CON INV" Then bIsInverter = True

                ' Maps intFabID to a brand tag: 2 and 79 give "FAN", 9 gives "Z", and 25 and 109
                ' give "EN". Any other id, including 0 after a failed K-factor lookup, leaves the
                ' brand empty.
                Select Case intFabID
                    Case 2
                        strBrand = "FAN"
                    Case 9
                        strBrand = "Z"
                    Case 25
                        strBrand = "EN"
                    Case 79
                        strBrand = "FAN"
                    Case 109
                        strBrand = "EN"
                End Select

                '  Nuova opzione cha aggiunge il codice per inserire i cavi per i trasduttori di pressione differenziale Ventilatore

                If xActivateFields("bNoProcessore") = True Then
                    ' The EC transducer is chosen only without a processor, for an EC motor
                    ' without an inverter, and when strBrand is "EBM", "ZIEHL" or "NICOTRA". Any
                    ' other brand leaves bTrasducerPressEC False.
                    If bIsECON And Not bIsInverter Then
                        If Not strBrand = "EBM" AndAlso Not strBrand = "ZIEHL" AndAlso Not strBrand = "NICOTRA" Then
                        Else
                            bTrasducerPressEC = True
                        End If
                    End If
                End If

                If tmpCD Then
                    If bTrasducerPressEC = True Then

                        ' The transducer is sized with dblDeltaP. The cable quantity is the
                        ' distance divided by 160, rounded up; for example, a distance of 350
                        ' gives Ceiling(2.1875) = 3.
                        strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore pressione differenziale ventilatore EC " & strBrand, dblDeltaP, "compreso", True, "value")
                        strReturnCode += GetDirectCode("3600924", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160), "", -1, "", False, "value")
                        strReturnCode += GetDirectCode("3600925", _pSection, "CablMont", dblQEPow, "", -1, "", False, "value")
                        myQE.AddAccessories("Cablaggi dedicati 3x1 schermato per i trasduttori di pressione")

                    Else
                        ' Constant pressure in the duct is the default. Any applicable constant
                        ' airflow flag switches the suffix and the state to constant airflow.
                        Dim bIsConstantAirFlow As Boolean = False
                        strVentilAggiuntivo = " PaCanale"
                        strStatoFunzFan = " Pressione Costante sul Canale"

                        If xActivateFields("bConstantAirflow") = True Then
                            bIsConstantAirFlow = True
                            strVentilAggiuntivo = " Portata Costante"
                            strStatoFunzFan = " Portata Costante"
                        ElseIf xActivateFields("bConstantAirflowMan") = True And _pSection.UN = manageUnit.One Then
                            bIsConstantAirFlow = True
                            strVentilAggiuntivo = " Portata Costante"
                            strStatoFunzFan = " Portata Costante"
                        ElseIf xActivateFields("bConstantAirflowRip") = True And _pSection.UN = manageUnit.Two Then
                            bIsConstantAirFlow = True
                            strVentilAggiuntivo = " Portata Costante"
                            strStatoFunzFan = " Portata Costante"
                        End If

                        If bIsConstantAirFlow Then
                            ' dblQEPow picks the cable set. Values 1–4 add one "per N" item, 6
                            ' adds two "per 3", 8 adds two "per 4", and any other quantity adds
                            ' none.
                            Select Case dblQEPow
                                Case 1
                                    strReturnCode += GetDirectCode("", _pSection, "CablMont", 1, "per 1", -1, "", False, "value")
                                Case 2
                                    strReturnCode += GetDirectCode("", _pSection, "CablMont", 1, "per 2", -1, "", False, "value")
                                Case 3
                                    strReturnCode += GetDirectCode("", _pSection, "CablMont", 1, "per 3", -1, "", False, "value")
                                Case 4
                                    strReturnCode += GetDirectCode("", _pSection, "CablMont", 1, "per 4", -1, "", False, "value")
                                Case 6
                                    strReturnCode += GetDirectCode("", _pSection, "CablMont", 2, "per 3", -1, "", False, "value")
                                Case 8
                                    strReturnCode += GetDirectCode("", _pSection, "CablMont", 2, "per 4", -1, "", False, "value")
                            End Select
                        Else
                            ' In duct-pressure mode, the transducer is sized from the fan's
                            ' external pressure dpext instead of the airflow formula. The value is
                            ' moved out of the same two bands; for example, 980 becomes 1001.
                            dblDeltaP = O.GetValue("CO" & dblNumberFanMandata & ".OUT.dpext")

                            If dblDeltaP >= 900 And dblDeltaP <= 1000 Then
                                dblDeltaP = 1001
                            ElseIf dblDeltaP >= 2350 And dblDeltaP <= 2500 Then
                                dblDeltaP = 2501
                            End If
                        End If

                        ' Sized with whichever dblDeltaP the branch above left: the airflow
                        ' formula for constant airflow, dpext for duct pressure.
                        strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore di pressione differenziale FAN", dblDeltaP, "compreso", True, "value")
                        strReturnCode += GetDirectCode("3600924", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160), "", -1, "", False, "value")
                        strReturnCode += GetDirectCode("3600925", _pSection, "CablMont", dblQEPow, "", -1, "", False, "value")
                        myQE.AddAccessories("Cablaggi dedicati 3x1 schermato per i trasduttori di pressione")
                    End If
                Else
                    ' Room pressure uses the fixed probe code without a pressure value, followed
                    ' by the same cable pair as the other modes.
                    strVentilAggiuntivo = " PaInAmbiente"
                    strStatoFunzFan = " Pressione Costante in Ambiente"
                    strReturnCode += GetDirectCode("6831220", _pSection, "SondeTrasduttori", 1, "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600924", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160), "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600925", _pSection, "CablMont", dblQEPow, "", -1, "", False, "value")
                    myQE.AddAccessories("Cablaggi dedicati 3x1 schermato per i trasduttori di pressione")
                End If


                ' True whenever a suffix was set. The AI signal is then recorded both in myQE and
                ' on the last PID entry, with the side in its label.
                If Not strVentilAggiuntivo = "" Or strVentilAggiuntivo = ": Velocità Fissa (dal Controllore)" Then
                    If _pSection.UN = manageUnit.One Then
                        myQE.AddActiveIO("AI", "Trasduttore Differenziale Mandata" & strVentilAggiuntivo)
                        PID(PID.Count - 1).AddActiveIO("Trasduttore Differenziale Mandata" & strVentilAggiuntivo)
                    ElseIf _pSection.UN = manageUnit.Two Then
                        myQE.AddActiveIO("AI", "Trasduttore Differenziale Ripresa" & strVentilAggiuntivo)
                        PID(PID.Count - 1).AddActiveIO("Trasduttore Differenziale Ripresa" & strVentilAggiuntivo)
                    End If
                End If

            End If

            'tipo, uno solo
            If xActivateFields("bAirQuality") = True Or xActivateFields("bAirQualityRav") = True Or (xActivateFields("bAirQualityRip") = True And _pSection.UN = manageUnit.Two) Or (xActivateFields("bAirQualityMan") = True And _pSection.UN = manageUnit.One) Then
                ' Air-quality control overrides any suffix and state chosen above, because it is
                ' assigned last.
                strVentilAggiuntivo = ": In Base alla Qualità dell'Aria"
                strStatoFunzFan = " In Base alla Qualità dell'Aria"
            End If

            ' The AO modulation signal exists only when some speed mode set a suffix. The
            ' potentiometer options alone do not set one.
            If Not strVentilAggiuntivo = "" Then myQE.AddActiveIO("AO", "Modulazione Ventilatore " & strTipoFan & strVentilAggiuntivo)

            Dim strReturnAggiuntivo As String = String.Empty

            ' The state IO code joins the side and the final state. For example, "Mandata" & "
            ' Portata Costante" gives "Mandata Portata Costante".
            If Not (xActivateFields("bNoProcessore") = True Or xActivateFields("bSoloPotenza") = True) Then
                strReturnCode += GetDirectCode("", _pSection, "IO", 1, strTipoFan & strStatoFunzFan, -1, "", False, "value")
                strReturnCode += GetDirectCode("DI+DO Motore " & strTipoFan, _pSection, "IO", 1, "", -1, "", False, "value")
            End If

            ' Alarm and consent signals are recorded unless only power is required.
            If Not xActivateFields("bSoloPotenza") = True Then
                myQE.AddActiveIO("DI", "Allarme Ventilatore " & strTipoFan)
                myQE.AddActiveIO("DO", "Consenso Ventilatore " & strTipoFan)
            End If
        Else
            ' When fsdesign is 1, items are appended in pairs. This matches the numbered alarm and
            ' consent signals 1 and 2 registered at the end of this branch.
            Dim bDeltaPTroppoAlto As Boolean = False
            Dim strBrand As String = String.Empty
            Dim bIsCerTego As Boolean = False

            ' bIsCerTego is set when GD.CER.id is 3, or when the GD.AC list contains a ROOF or
            ' ROOFS code. Each LISTTEST result is used directly as a Boolean condition.
            If CInt(O.GetValue("GD.CER.id").ToString().Trim()) = 3 Then
                bIsCerTego = True
            End If

            If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOF}") Then
                bIsCerTego = True
            End If

            If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOFS}") Then
                bIsCerTego = True
            End If

            ' Same id-to-brand mapping as in the other branch; only "EN" and "Z" have pressure
            ' limits below.
            Select Case intFabID
                Case 2
                    strBrand = "FAN"
                Case 9
                    strBrand = "Z"
                Case 25
                    strBrand = "EN"
                Case 79
                    strBrand = "FAN"
                Case 109
                    strBrand = "EN"
            End Select

            ' Only the AM and AR pressure-switch flags apply here. The Sauter combinations used in
            ' the other branch are not checked.
            If (_pSection.UN = manageUnit.One And xActivateFields("bPressostatoFanAM")) Or (_pSection.UN = manageUnit.Two And xActivateFields("bPressostatoFanAR")) Then '"Flussostato/i Ventilatore Consensi"
                strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Pressostato differenziale aria", 100, "compreso", True, "value")
                strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Pressostato differenziale aria", 100, "compreso", True, "value")
                Dim NewActuator2 As New Actuator
                NewActuator2.ActuatorSetType("FlussostatoDTestaVentilante")

                If _pSection.UN = manageUnit.One Then
                    myQE.AddActiveIO("DI", "Flussostato Ventilatore Mandata")
                    NewActuator2.AddActiveIO("Flussostato Ventilatore Mandata")
                End If

                If _pSection.UN = manageUnit.Two Then
                    myQE.AddActiveIO("DI", "Flussostato Ventilatore Ripresa")
                    NewActuator2.AddActiveIO("Flussostato Ventilatore Ripresa")
                End If
                PID(PID.Count - 1).AddActuator(NewActuator2)
            End If

            ' Only one mode applies, in this order of priority: potentiometer, room pressure,
            ' inverter hand speed, then the automatic transducer. With bHandSpeedInv set, none of
            ' the transducer items are added.
            If xActivateFields("bHandSpeedPot") = True Then
                strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore di posizione", -1, "", False, "value")
                strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore di posizione", -1, "", False, "value")
                myQE.AddAccessories("Settaggio Ventilatore/i " & strTipoFan & ": Velocità manuale (dal Potenziomentro Esterno)")
                strStatoFunzFan = " Velocità manuale (dal Potenziomentro Esterno)"
                If Not myQE.Accessories.Contains("Per il montaggio dei potenziometri, prevedere forature e cablaggi sulla controporta interna") Then myQE.AddAccessories("Per il montaggio dei potenziometri, prevedere forature e cablaggi sulla controporta interna")
            ElseIf xActivateFields("bConstantInEnvironment") = True Then
                strVentilAggiuntivo = " PaInAmbiente"
                strStatoFunzFan = " Pressione Costante in Ambiente"
                strReturnCode += GetDirectCode("AvvDTventConstPa", _pSection, "CablMont", 1, "", -1, "", False, "value")
                strReturnCode += GetDirectCode("6831220", _pSection, "SondeTrasduttori", 1, "", -1, "", False, "value")
                strReturnCode += GetDirectCode("6831220", _pSection, "SondeTrasduttori", 1, "", -1, "", False, "value")
                Dim NewActuator3 As New Actuator
                NewActuator3.ActuatorSetType("TrasduttorePressioneDTV")
                NewActuator3.ActuatorSetPositionOnCO(0)
                PID(PID.Count - 1).AddActuator(NewActuator3)
            ElseIf xActivateFields("bHandSpeedInv") = True Then
            Else
                ' For EC motors, dblDeltaP comes from the airflow formula without the quantity
                ' divisor. Values under 200 are raised to 250; for example, 150 becomes 250 while
                ' 300 is kept.
                If bIsECON Then
                    If dblDeltaP < 200 Then dblDeltaP = 250

                    ' Only "EN" (above 4000) and "Z" (above 6000) have limits. Any other brand,
                    ' including an empty one, is never flagged.
                    If strBrand = "EN" And dblDeltaP > 4000 Then
                        bDeltaPTroppoAlto = True
                    ElseIf strBrand = "Z" And dblDeltaP > 6000 Then
                        bDeltaPTroppoAlto = True
                    End If

                    If bDeltaPTroppoAlto Then
                        criticalError = True

                        Select Case SistemaAircalc.idLanguage
                            Case LanguageSelection.Italiano
                                criticalErrorString = "Portata troppo grande per il trasduttore. Contattare l'ufficio tecnico. (Fail-safe Option)"
                            Case LanguageSelection.French
                                criticalErrorString = "Débit d'air trop important pour le transducteur. Contacter le service technique (Fail-safe Option) "
                            Case Else
                                criticalErrorString = "Airflow too large for transducer. Contact technical Department. (Fail-safe Option)"
                        End Select
                    End If

                    ' The EC transducer label carries the brand, for example "Trasduttore
                    ' pressione differenziale ventilatore EC EN".
                    strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore pressione differenziale ventilatore EC " & strBrand, dblDeltaP, "compreso", True, "value")
                    strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore pressione differenziale ventilatore EC " & strBrand, dblDeltaP, "compreso", True, "value")
                    strReturnCode += GetDirectCode("3600924", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160), "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600924", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160), "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600925", _pSection, "CablMont", dblQEPow, "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600925", _pSection, "CablMont", dblQEPow, "", -1, "", False, "value")
                    Dim NewActuator As New Actuator
                    NewActuator.ActuatorSetType("TrasduttorePressioneDTV")
                    NewActuator.ActuatorSetPositionOnCO(0)
                    PID(PID.Count - 1).AddActuator(NewActuator)

                    'Tegolino su copertura
                    If bIsCerTego Then
                        Dim strTegolino As String = "Tegolino controllo pressione differenziale ventilatore"
                        Dim strMateriale As String = String.Empty

                        ' "EN" and "Z" add their tag; any other brand, including "FAN" or an empty
                        ' one, adds " EC" and skips the material suffix.
                        Select Case strBrand
                            Case "EN"
                                strTegolino += " EN"
                            Case "Z"
                                strTegolino += " Z"
                            Case Else
                                strTegolino += " EC"
                        End Select

                        If Not strTegolino.Contains("EC") Then
                            ' If both ROOF and ROOFS are present, the ROOFS material read second
                            ' is the one kept. An unlisted material id adds no suffix; for
                            ' example, "Z" with material "4" ends in " Z IX304".
                            If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Cgrp;ROOF}") Then strMateriale = O.ExecuteString("{MI:COLFIELD;GD.AC;OUT.Cgrp;ROOF;OUT.MatID}")
                            If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Cgrp;ROOFS}") Then strMateriale = O.ExecuteString("{MI:COLFIELD;GD.AC;OUT.Cgrp;ROOFS;OUT.MatID}")

                            Select Case strMateriale
                                Case "2"
                                    strTegolino += " PE"
                                Case "4"
                                    strTegolino += " IX304"
                                Case "42"
                                    strTegolino += " PV"
                                Case "6"
                                    strTegolino += " RAL9003"
                            End Select
                        End If

                        strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, strTegolino, -1, "", False, "value")
                        strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, strTegolino, -1, "", False, "value")
                    End If
                Else
                    '2) Gestione Standard
                    strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore di pressione differenziale FAN", dblDeltaP, "compreso", True, "value")
                    strReturnCode += GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Trasduttore di pressione differenziale FAN", dblDeltaP, "compreso", True, "value")
                    ' The standard transducer uses the same rounded-up cable quantity and the
                    ' dblQEPow quantity as the EC path, and adds the shielded-cable accessory
                    ' note.
                    strReturnCode += GetDirectCode("3600924", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160), "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600924", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160), "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600925", _pSection, "CablMont", dblQEPow, "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600925", _pSection, "CablMont", dblQEPow, "", -1, "", False, "value")
                    myQE.AddAccessories("Cablaggi dedicati 3x1 schermato per i trasduttori di pressione")
                    Dim NewActuator As New Actuator
                    NewActuator.ActuatorSetType("TrasduttorePressioneDTV")
                    NewActuator.ActuatorSetPositionOnCO(0)
                    PID(PID.Count - 1).AddActuator(NewActuator)
                End If

                ' Both flags may be set. The duct-pressure block runs second, so its suffix and
                ' state win while both sets of codes are added.
                If xActivateFields("bConstantAirflow") = True Then
                    strVentilAggiuntivo = " Portata Costante"
                    strStatoFunzFan = " Portata Costante"
                    strReturnCode += GetDirectCode("AvvDTventConstAirflow", _pSection, "CablMont", 1, "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600911", _pSection, "CablMont", 1, "", -1, "", False, "value")
                    strReturnCode += GetDirectCode("3600911", _pSection, "CablMont", 1, "", -1, "", False, "value")
                End If

                If xActivateFields("bConstantInChannel") = True Then
                    strVentilAggiuntivo = " PaCanale"
                    strStatoFunzFan = " Pressione Costante sul Canale"
                    strReturnCode += GetDirectCode("AvvDTventConstPa", _pSection, "CablMont", 1, "", -1, "", False, "value")
                End If
            End If

            ' The state IO code is added once, and the motor IO code twice.
            If Not (xActivateFields("bNoProcessore") = True Or xActivateFields("bSoloPotenza") = True) Then
                strReturnCode += GetDirectCode("", _pSection, "IO", 1, strTipoFan & strStatoFunzFan, -1, "", False, "value")
                strReturnCode += GetDirectCode("DI+DO Motore " & strTipoFan, _pSection, "IO", 1, "", -1, "", False, "value")
                strReturnCode += GetDirectCode("DI+DO Motore " & strTipoFan, _pSection, "IO", 1, "", -1, "", False, "value")
            End If

            If Not xActivateFields("bSoloPotenza") = True Then
                myQE.AddActiveIO("DI", "Allarme Ventilatore 1 " & strTipoFan)
                myQE.AddActiveIO("DI", "Allarme Ventilatore 2 " & strTipoFan)
                myQE.AddActiveIO("DO", "Consenso Ventilatore 1 " & strTipoFan)
                myQE.AddActiveIO("DO", "Consenso Ventilatore 2 " & strTipoFan)

                ' A single actuator stands for both numbered alarm and consent pairs.
                Dim NewActuator4 As New Actuator
                NewActuator4.ActuatorSetType("AllarmeConsensoDTestaVentilanteOnlyPower")
                PID(PID.Count - 1).AddActuator(NewActuator4)
            End If
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++
        ' Analisi di potenze da distrubuire a VENTILATORI
        '++++++++++++++++++++++++++++++++++++++++++++++++
        If PhasesFan = 1 Then strMarcaFan = " monoPhase"

        ' The motor power is saved so the 3.5 kW override below affects only the two cable
        ' lookups. It is restored before AddBoxFeature.
        Dim dblKwMotoreOriginale As Double = dblKwMotoreFanMandata

        If tipoFan = "K3G560-PB31-61" Then
            dblKwMotoreFanMandata = 3.5
        End If

        Dim fanCodes() As String = {"VBH0310CTRLS/L", "VBH0355CTRLS/L", "VBH0400CTRNS/L", "VBH0400CTTLS/L", "VBH0450CTRNS/L", "VBH0450CTTLS/L", "VBH0500CTRNS/L", "VBH0500CTTLS/L", "VBH0560CTTPS/L", "VBH0630CTTPS/L"}
        ' The fixed-speed model names listed here, like the single K3G model above, are cabled as
        ' 3.5 kW. For example, VBH0400CTRNS/L at 5.5 kW gets 3.5 kW cable codes but still reports
        ' 5.5 kW to the box feature.
        If fanCodes.Any(Function(code) code = tipoFan) Then dblKwMotoreFanMandata = 3.5

        ' The load cable quantity is the rounded-up distance divided by 160, times dblQEPow; for
        ' example, 350 and 2 give 3 * 2 = 6. The type is the control text plus the phase text,
        ' such as "CON INV monoPhase".
        Dim strReturnLoadCable As String = GetDirectCode("", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString()) / 160) * dblQEPow, "GR.CABL. MOT.", dblKwMotoreFanMandata, strControlloFAN & strMarcaFan, False, "cabl") 'Cablaggio motore FAN (3x2.5mm2)
        Dim strReturnConnectionCable As String = GetDirectCode("", _pSection, "CablMont", dblQEPow, "GR.CONNESSIONE MOT.", dblKwMotoreFanMandata, strControlloFAN & strMarcaFan, False, "cabl") 'Cablaggio assorbimento diretto collegamento motore FAN (3x1.5mm2)

        dblKwMotoreFanMandata = dblKwMotoreOriginale

        ' The load cable code is left out of the returned text when bQEProcCaviControllo is set.
        ' The connection cable is always included, and both are still passed to
        ' myQE.AddCodeOutput.
        If xActivateFields("bQEProcCaviControllo") = False Then
            strReturnCode += strReturnLoadCable
        End If
        strReturnCode += strReturnConnectionCable

        myQE.AddCodeOutput(strReturnLoadCable)
        myQE.AddCodeOutput(strReturnConnectionCable)

        'separare Fan da Schede inverter , non vi è mutua esclusione , possono esservi fan senza inverter e viceversa.  

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++
        '=== Inverter associati al Ventilatore Principale ===
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        If strControlloFAN = "CON INV" Then

            ' The inverter is read from the SC entry whose number was taken from the frequency
            ' controller component.
            intIpId = O.GetValue("SC" & intNumberInverter & ".OUT.ipid")
            strProduttoreINV = O.GetValue("SC" & intNumberInverter & ".OUT.name")

            ' The implicit conversion rounds dblQEPow to the nearest integer, with ties going to
            ' the even value.
            Dim intCablMontHP As Integer = dblQEPow

            ' An ipid of 3 or 32 places the inverter outside the panel. Any other id keeps it
            ' inside and adds the cable item whose name matches ACS or ACH; neither match adds
            ' nothing.
            If intIpId = 3 Or intIpId = 32 Then
                bIsCerPTO = True
            Else
                bIsCerPTO = False
                If strProduttoreINV.Contains("ACS") Then
                    strReturnCode += GetDirectCode("", _pSection, "CablMont", intCablMontHP, "ACS", -1, "", False, "value")
                ElseIf strProduttoreINV.Contains("ACH") Then
                    strReturnCode += GetDirectCode("", _pSection, "CablMont", intCablMontHP, "ACH", -1, "", False, "value")
                End If
            End If

            For j As Integer = 0 To UTA.Count - 1
                Dim sec As xSection = UTA(j)
                ' Only for side One: the placement code is charged to the first section in UTA
                ' that is the last one and on side One, then the search stops. Side Two inverters
                ' add no placement code.
                If sec.lastSE = True And sec.UN = manageUnit.One And _pSection.UN = manageUnit.One Then
                    If bIsCerPTO Then
                        strReturnCode += GetDirectCode("PosInvFuoriQe", sec, "QE", 1, "", -1, "", False, "value")
                        myQE.AddAccessories("Posizionamento Inverter\s all'esterno del Quadro Elettrico")
                    Else
                        strReturnCode += GetDirectCode("PosInvNelQe", sec, "QE", 1, "", -1, "", False, "value")
                        myQE.AddAccessories("Posizionamento Inverter\s all'interno del Quadro Elettrico")
                    End If
                    Exit For
                End If
            Next

            Dim strNomeInverter As String = O.GetValue("SC" & intNumberInverter & ".OUT.name")
            Dim dblPotenzaInverter As Double = O.GetValue("SC" & intNumberInverter & ".OUT.powm")
            Dim strVoltInverter As String = O.GetValue("Sc" & intNumberInverter & ".OUT.volt")
            Dim strFrequencyInverter As String = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={SC" & intNumberInverter & ".OUT.frqid}}")
            Dim PhasesInverter As Object = O.GetValue("SC" & intNumberInverter & ".OUT.phases")
            Dim AmpInverter As Object = O.GetValue("SC" & intNumberInverter & ".OUT.ian")
            Dim strIpInverter As String = O.ExecuteString("{MI:LOOKUP;IpText;tblEEIp;IpID={SC" & intNumberInverter & ".OUT.ipid}}")
            Dim intWidthInverter As Integer = O.GetValue("SC" & intNumberInverter & ".OUT.width")
            Dim intHeightInverter As Integer = O.GetValue("SC" & intNumberInverter & ".OUT.height")

            ' One input by default. With more than one fan and sglfn equal to 1, the count equals
            ' dblQEPow; for example, 3 fans give 3.
            Dim powerInputInverter As Integer = 1
            If dblQEPow > 1 And O.GetValue("Sc" & intNumberInverter & ".INP.sglfn") = 1 Then powerInputInverter = dblQEPow

            myQE.AddElementForPrint(strNameInverter, strNomeInverter, powerInputInverter, dblPotenzaInverter, strVoltInverter, strFrequencyInverter, PhasesInverter, AmpInverter, 0, "", strIpInverter, "", 0, "")

            '=============================================
            ' Calcolo del valore in Uscita al QUADRO ELETTRICO
            '=============================================
            If Not bIsCerPTO Then
                ' Only inverters inside the panel contribute dimensions, one width/height/name
                ' entry per counted input. For example, a count of 3 adds three identical entries.
                For i As Integer = 1 To powerInputInverter
                    Dim _dimensions() As String = {CStr(intWidthInverter), CStr(intHeightInverter), strNomeInverter}
                    myQE.invertersDimensions.Add(_dimensions)
                Next
            End If

        End If

        ' The first argument is 6 for side One and 0 for side Two. The restored motor power is
        ' passed, and Not bIsCerPTO is True only for an inverter inside the panel.
        If _pSection.UN = manageUnit.One Then
            myQE.AddBoxFeature(6, dblKwMotoreFanMandata, dblQEPow, Not bIsCerPTO)
        ElseIf _pSection.UN = manageUnit.Two Then
            myQE.AddBoxFeature(0, dblKwMotoreFanMandata, dblQEPow, Not bIsCerPTO)
        End If

        ' All codes are joined in the order they were appended; nothing separates them apart from
        ' what GetDirectCode returns.
        Return strReturnCode
    End Function
End Class
