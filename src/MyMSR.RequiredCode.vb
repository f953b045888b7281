' Builds one concatenated component-code string by walking every section in UTA, appending code
' from per-type helpers and registering a SectionPID entry, with its floor and actuators, for each
' section. While it walks, it records digital I/O, accessories and print elements on myQE and
' keeps local flags and counters. A second pass over UTA counts fan inverters to enlarge the panel
' box. The function then appends the global options, warnings and the QECode result, all anchored
' to one reference section. Finally it raises criticalError when myQE reports a panel it cannot
' price.
Imports SELLENIX.SistemaAircalc
Imports System.Math
Imports System.Linq

Partial Public Class MyMSR

    ''' <summary>
    ''' Besides the returned string, the call grows PID, changes myQE state, increments the shared
    ''' numbSondaT counter and can set criticalError and criticalErrorString.
    ''' </summary>
    Function RequiredCode() As String

        ' Every helper result is appended with &=, so order matters; in power-only mode the whole
        ' value is replaced near the end by myQE's own output.
        Dim sectionsCode As String = String.Empty

        ' Ends up as the last unit One section flagged lastSE, since later matches overwrite
        ' earlier ones; the electrical panel section replaces it after the loop when found, and it
        ' anchors all global codes.
        Dim sectionSEIN1 As New xSection  'aggiungo una section che utilizzo per l'alimentazione unica. 
        ' Holds the last section flagged ElectricalPanel; after the loop its UN > 0 is the test
        ' for whether it replaces sectionSEIN1.
        Dim sectionPannelloElettrico As New xSection  'aggiungo una section che utilizzo per l'alimentazione unica. 

        ' bHum and bBattery only feed the humidification-only warning, which is added when a
        ' humidifier exists but no heating battery was coded.
        Dim bHum As Boolean = False
        Dim bBattery As Boolean = False
        ' Both filter pressure-switch counters end up in myQE.numbElementsForStampListIO, for
        ' example 2 supply switches give "2.M".
        Dim numbPressFiltriMandata As Integer = 0 'variabile tramite la quale Inserisco numeratore di pressostati dei filtri
        Dim numbPressFiltriRipresa As Integer = 0 'variabile tramite la quale Inserisco numeratore di pressostati dei filtri
        ' Counts ERH/ERC sections plus WTH/WTK sections; if it is above zero and no section set
        ' DoAntigelo, a missing freeze-probe warning can be added.
        Dim numbSplitFluid As Integer = 0
        ' Guards RunArroundCoilsCode so it is appended once, however many ERH/ERC sections exist.
        Dim bRunAround As Boolean = False
        Dim DoAntigelo As Boolean = False

        ' Called once before any section adds I/O, accessories or print elements to myQE in this
        ' run.
        myQE.ResetElementPrintQE()

        For Each currentSection As xSection In UTA
            ' Last match wins, so with several lastSE sections of unit One the later one in UTA is
            ' kept.
            If currentSection.lastSE AndAlso currentSection.UN = manageUnit.One Then
                sectionSEIN1 = currentSection
            End If

            If currentSection.ElectricalPanel Then
                sectionPannelloElettrico = currentSection
            End If

            ' The entry is added to PID before the type Select, so branches below attach actuators
            ' to this section through PID(PID.Count - 1).
            Dim newItem As New SectionPID

            newItem.SetUN(currentSection.UN)
            newItem.SetNumberSE(currentSection.numberSection)
            newItem.SetTypeCO(currentSection.name)
            newItem.SetAirDirection(currentSection.direction)

            If currentSection.name = "VF" Then
                ' The fan count is fqta times rqta of the CFANF component, for example 2 and 3
                ' give 6.
                newItem.SetNumbsCO(O.GetValue("CO" & currentSection.NumberOfComponentOf("CFANF") & ".INP.fqta") * O.GetValue("CO" & currentSection.NumberOfComponentOf("CFANF") & ".INP.rqta"))
            End If

            ' Index into the comma-separated initialPos picking the vertical coordinate; when
            ' GD.DES.fmode is 4 the index becomes 1.
            Dim setSecond As Integer = 2 'nei componenti fissi, setto l'indice per individuare il piano in cui posso trovarli.
            If O.GetValue("GD.DES.fmode") = 4 Then
                setSecond = 1
            End If
            Dim heightUta As Integer = O.GetValue("UN1.height")
            Dim heightUta2 As Integer

            ' With two units, the lower of the two heights sets the floor threshold.
            If doubleFlowUta Then
                heightUta2 = O.GetValue("UN2.height")
                heightUta = Min(heightUta, heightUta2)
            End If

            ' Assigning the Double result to an Integer rounds to even, for example 1125 / 2 =
            ' 562.5 becomes 562.
            heightUta = heightUta / 2
            ' Keeps only the integer part of the coordinate, for example "1234.7" gives 1234 and
            ' ".5" leaves 0; a value without a dot is converted as a whole.
            Dim convertInitialPos As String = Split(currentSection.initialPos, ",")(setSecond)
            Dim convertToNumber As Integer = 0
            If convertInitialPos.Contains(".") Then
                If Not Split(convertInitialPos, ".")(0) = "" Then convertToNumber = Split(convertInitialPos, ".")(0)
            Else
                convertToNumber = convertInitialPos
            End If

            ' Below half height a section is on floor 1 except PTD, PTDF, RT and RTCF, which are
            ' always floor 2; with threshold 1000, a section at 600 is floor 1 and one at 1000 is
            ' floor 2.
            If convertToNumber < heightUta Then
                Select Case currentSection.name
                    Case "PTD", "PTDF", "RT", "RTCF"
                        newItem.SetFloor(2)
                    Case Else
                        newItem.SetFloor(1)
                End Select
            Else
                newItem.SetFloor(2)
            End If

            PID.Add(newItem)

            Select Case currentSection.name

                ' A CFE component appends FiltersCode directly and suppresses the pressure switch;
                ' a CFK component with mtpid 35 only suppresses it, adding no filter code here.
                Case "F", "FTH", "FH", "FA"
                    Dim doPressostato As Boolean = True
                    If currentSection.Contains("CFE") Then
                        doPressostato = False
                        sectionsCode &= FiltersCode(currentSection)
                    ElseIf currentSection.Contains("CFK") Then
                        If O.GetValue("CO" & currentSection.NumberOfComponentOf("CFK") & ".OUT.mtpid") = 35 Then doPressostato = False
                    End If

                    If doPressostato Then
                        ' ElseIf order means only the first matching option applies; the switch
                        ' branches append FiltersCode, register a DI, bump the side counter and
                        ' attach a PressostatoFiltri actuator at position 0.
                        If xActivateFields("yesPressostatoFMandata") AndAlso currentSection.UN = manageUnit.One Then
                            sectionsCode &= FiltersCode(currentSection)
                            myQE.AddActiveIO("DI", "Pressostato Filtri Rinnovo-Mandata")
                            numbPressFiltriMandata = numbPressFiltriMandata + 1 'incremento il numeratore

                            Dim pressFiltriMand As New Actuator
                            pressFiltriMand.ActuatorSetType("PressostatoFiltri")
                            pressFiltriMand.ActuatorSetPositionOnCO(0)
                            pressFiltriMand.AddActiveIO("Pressostato Filtri Rinnovo-Mandata")
                            PID(PID.Count - 1).AddActuator(pressFiltriMand)
                        ElseIf xActivateFields("yesPressostatoFRipresa") AndAlso currentSection.UN = manageUnit.Two Then
                            sectionsCode &= FiltersCode(currentSection)
                            myQE.AddActiveIO("DI", "Pressostato Filtri Ripresa-Espulsione")
                            numbPressFiltriRipresa = numbPressFiltriRipresa + 1 'incremento il numeratore

                            Dim pressFiltriRip As New Actuator
                            pressFiltriRip.ActuatorSetType("PressostatoFiltri")
                            pressFiltriRip.ActuatorSetPositionOnCO(0)
                            pressFiltriRip.AddActiveIO("Pressostato Filtri Ripresa-Espulsione")
                            PID(PID.Count - 1).AddActuator(pressFiltriRip)
                        ElseIf xActivateFields("bPresePressFMandata") AndAlso currentSection.UN = manageUnit.One Then
                            ' Without a switch option, the probe code from SondeTrasduttori is
                            ' added instead, with the same arguments for supply unit One and
                            ' extract unit Two.
                            sectionsCode &= GetDirectCode("", currentSection, "SondeTrasduttori", 1, "ylon", -1, "", False, "value")
                        ElseIf xActivateFields("bPresePressFRipresa") AndAlso currentSection.UN = manageUnit.Two Then
                            sectionsCode &= GetDirectCode("", currentSection, "SondeTrasduttori", 1, "ylon", -1, "", False, "value")
                        End If
                    End If
                ' FE and FK add nothing here; they still get damper and probe code after the
                ' Select.
                Case "FE"
                Case "FK"
                Case "RTC", "PTD", "PTD2", "PTB", "PTT", "RT"
                    sectionsCode &= RecuperatorsCode(currentSection)
                ' Several ERH/ERC sections produce one run-around code but each one counts toward
                ' numbSplitFluid.
                Case "ERH", "ERC"

                    If Not bRunAround Then 'evito di discriminare le varie section e di mandare a quel paese
                        sectionsCode &= RunArroundCoilsCode(currentSection)
                        bRunAround = True
                    End If
                    'non metto + resistenze
                    numbSplitFluid = numbSplitFluid + 1

                ' Same filter-switch logic as plain filters, but the actuator type is
                ' PressostatoFiltriRec at position -1, and the recuperator code is appended first.
                Case "PTDF", "RTCF"
                    sectionsCode &= RecuperatorsCode(currentSection)
                    If xActivateFields("yesPressostatoFMandata") AndAlso currentSection.UN = manageUnit.One Then ' me lo deve porre prima della batteria fredda
                        sectionsCode &= FiltersCode(currentSection)
                        myQE.AddActiveIO("DI", "Pressostato Filtri Rinnovo-Mandata")
                        numbPressFiltriMandata = numbPressFiltriMandata + 1 'incremento il numeratore

                        Dim pressRecMand As New Actuator 'Non riuscendo ad inserire un attuatore nel pannello (al pannello mancano i comandi, input output e simili, questo è il motivo per cui non lo faccio inserire nel pannello
                        pressRecMand.ActuatorSetType("PressostatoFiltriRec")
                        pressRecMand.ActuatorSetPositionOnCO(-1)
                        pressRecMand.AddActiveIO("Pressostato Filtri Rinnovo-Mandata")
                        PID(PID.Count - 1).AddActuator(pressRecMand)
                    ElseIf xActivateFields("yesPressostatoFRipresa") AndAlso currentSection.UN = manageUnit.Two Then ' me lo deve porre prima della batteria fredda
                        sectionsCode &= FiltersCode(currentSection)
                        myQE.AddActiveIO("DI", "Pressostato Filtri Ripresa-Espulsione")
                        numbPressFiltriRipresa = numbPressFiltriRipresa + 1 'incremento il numeratore

                        Dim pressRecMand As New Actuator 'Non riuscendo ad inserire un attuatore nel pannello (al pannello mancano i comandi, input output e simili, questo è il motivo per cui non lo faccio inserire nel pannello
                        pressRecMand.ActuatorSetType("PressostatoFiltriRec")
                        pressRecMand.ActuatorSetPositionOnCO(-1)
                        pressRecMand.AddActiveIO("Pressostato Filtri Ripresa-Espulsione")
                        PID(PID.Count - 1).AddActuator(pressRecMand)
                    End If

                Case "WTH", "WTK", "WTE"
                    ' When all three conditions hold, only the pump-consent DO code is added, and
                    ' bBattery stays False, so this section does not count as a heating battery.
                    If O.GetValue("HDR.SLC.slcid") = 10000 And currentSection.antiFreezeRecBa AndAlso xActivateFields("bFirstBaFunctionFreeze") Then
                        sectionsCode &= GetDirectCode("1_DO_BA_FREC", currentSection, "IO", 1, "", -1, "")
                        myQE.AddActiveIO("DO", "Consenso Pompa Batteria Calda Funzione Antigelo Recuperatore")

                    Else
                        bBattery = True 'vera solo se ho un elemento riscaldante che non sia il recuperatore, non mi aggiungere il codice del recuperatore!
                        sectionsCode &= BatteryCode(currentSection)
                    End If

                    'qua deve già decidere se inserire questa cosa o no (in caso di doppio recuperatore con batterie calde main e fre)
                    If currentSection.predForFreezeProbe Then
                        DoAntigelo = True
                    End If

                    ' WTE sections are excluded from numbSplitFluid, which only WTH and WTK
                    ' increment here.
                    Select Case currentSection.name
                        Case "WTH", "WTK"
                            numbSplitFluid = numbSplitFluid + 1
                    End Select

                ' Humidifier types set bHum, which is later checked against bBattery.
                Case "WB", "DB", "HPH"
                    bHum = True 'mi indica se inserire la sonda RH sotto
                    sectionsCode &= HumCode(currentSection)

                Case "VR", "VF"
                    sectionsCode &= FanCode(currentSection)

                    ' The switch accessory note names the supply side for unit One and the extract
                    ' side for any other unit.
                    If currentSection.Contains("Electrical switch for power circuit") Then
                        If currentSection.UN = manageUnit.One Then
                            myQE.AddAccessories("Rappresentare sezionatore, di nostra fornitura, nella sezione di mandata")
                        Else 'attenzione quando devo abbandonare e fare la gestione delle due porte>>> qua deve ritornare un parametro cosi distinguo
                            myQE.AddAccessories("Rappresentare sezionatore, di nostra fornitura, nella sezione di ripresa")
                        End If
                    End If

                    ' Air-quality code needs power-only off, all three damper options and at least
                    ' one VOC or CO2 option; each branch skips QAirTD when its own air-quality
                    ' flag is already set.
                    If xActivateFields("bSoloPotenza") = False Then
                        If xActivateFields("bDamperAE") And xActivateFields("bDamperE") And xActivateFields("bDamperRic") Then
                            If xActivateFields("bVocAmbiente") Or xActivateFields("bVocCanale") Or xActivateFields("bCo2Ambiente") Or xActivateFields("bCo2Canale") Then
                                Select Case currentSection.name
                                    Case "VR"
                                        If xActivateFields("bAirQualityRav") = False Then sectionsCode &= GetDirectCode("QAirTD", currentSection, "CablMont", 1)
                                    Case "VF"
                                        If xActivateFields("bCarel") Then
                                            If xActivateFields("bAirQuality") = False Then sectionsCode &= GetDirectCode("QAirTD", currentSection, "CablMont", 1)
                                        End If

                                        ' The two control-option flags are checked independently,
                                        ' so a VF section can receive QAirTD twice when both are
                                        ' on; unit One tests bAirQualityRip and unit Two
                                        ' bAirQualityMan.
                                        If xActivateFields("bSauter") Then
                                            If currentSection.UN = manageUnit.One Then
                                                If xActivateFields("bAirQualityRip") = False Then sectionsCode &= GetDirectCode("QAirTD", currentSection, "CablMont", 1)
                                            Else
                                                If currentSection.UN = manageUnit.Two Then
                                                    If xActivateFields("bAirQualityMan") = False Then sectionsCode &= GetDirectCode("QAirTD", currentSection, "CablMont", 1)
                                                End If
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    End If

                Case "UVC" 'lampade foto catalitiche
                    ' Total power is lamps times per-lamp power: 4 lamps of 36 give potTot 144,
                    ' powerTerm 0.144 and currentTerm 144 / 24 = 6 at 24 V.
                    If xActivateFields("bAirKnight") Then
                        Dim lQE As String = String.Empty
                        Dim cProcQE As String = String.Empty

                        Dim numberSezione As Integer = currentSection.NumberOfComponentAt(0)
                        Dim numberLampade As Integer = O.GetValue("CO" & numberSezione & ".OUT.lamps")
                        Dim potLampada As Integer = O.GetValue("CO" & numberSezione & ".OUT.lkw")
                        Dim potTot As Integer = numberLampade * potLampada

                        Dim text As String = "Mandata"

                        If currentSection.UN = manageUnit.Two Then
                            text = "Ripresa"
                        End If

                        Dim stringa As String = "UVC - AirKnight in " & text
                        Dim serviceCodeUTA As String = O.GetValue("CO" & numberSezione & ".OUT.code")
                        Dim powerTerm As Double = potTot / 1000
                        Dim tens As Double = 24
                        Dim freq As String = "50/60"
                        Dim numbPh As Double = 1
                        Dim currentTerm As Double = Round(powerTerm * 1000 / 24, 2)
                        Dim currentTerm230 As Double = Round(powerTerm * 1000 / 230, 2)
                        Dim formCurrent As String = currentTerm

                        myQE.AddElementForPrint(stringa, serviceCodeUTA, numberLampade, powerTerm, tens, freq, numbPh, formCurrent)
                        myQE.AddAccessories("Il comando delle lampade Foto Catalitiche UVC dovrà essere interbloccato al flusso di mandata ed ai micro porta. Per le alimentazioni considerare protezione mediante fusibili ed adeguato trasformatore con secondario a 24Vac che dovrà essere dimensionato in base all'assorbimento totale sotto riportato.")

                        ' Cable quantity is the distance to the panel divided by 160, rounded up,
                        ' for example 350 gives 3; the connection code always uses quantity 1.
                        lQE = GetDirectCode("", currentSection, "CablMont", Math.Ceiling(FA_QE_Dist(currentSection.numberSection.ToString) / 160), "CAB.AIR KNIGHT", potTot, "minore")
                        cProcQE = GetDirectCode("", currentSection, "CablMont", 1, "CONNES.AIR KNIGHT", potTot, "minore")

                        ' In power-only mode both codes are also handed to myQE, since
                        ' sectionsCode is later replaced by myQE's output.
                        If xActivateFields("bSoloPotenza") Then 'CIÒ COMUNQUE LA DEVO AGGIUNGERE
                            myQE.AddCodeOutput(lQE)
                            myQE.AddCodeOutput(cProcQE)
                        End If

                        ' The cable code is left out of sectionsCode when bQEProcCaviControllo is
                        ' set, while the connection code is always appended.
                        If xActivateFields("bQEProcCaviControllo") = False Then
                            sectionsCode &= lQE
                        End If

                        sectionsCode &= cProcQE

                    End If

                Case "FR"
                    If xActivateFields("bTermostatoAntigeloBA") Then 'aggiungo un analogico con opportune misure
                        ' Capillary length follows internal height: up to 730 gives 1,8mt, 731 to
                        ' 1850 gives 3mt, 1851 to 2330 gives 6mt; taller sections leave the empty
                        ' string, for example 1200 gives "3mt".
                        Dim heightSezione As Double = O.GetValue("SE" & currentSection.numberSection & ".OUT.intheight")
                        Dim levelCapillare As String = String.Empty

                        If heightSezione <= 730 Then
                            levelCapillare = "1,8mt"
                        ElseIf heightSezione > 730 And heightSezione <= 1850 Then
                            levelCapillare = "3mt"
                        ElseIf heightSezione > 1850 And heightSezione <= 2330 Then
                            levelCapillare = "6mt"
                        End If

                        sectionsCode &= GetDirectCode("", currentSection, "SondeTrasduttori", 1, levelCapillare, -1, "", True)

                        ' The DI and the actuator's IO are registered only for unit One, but the
                        ' actuator itself is attached for any unit.
                        If currentSection.UN = manageUnit.One Then 'INSERIMENTO OUTPUT RELE, COMUNQUE DEVO CONTATTARE COMMON
                            myQE.AddActiveIO("DI", "Termostato Antigelo Batteria Mandata")
                        End If

                        Dim termostatoAntigelo As New Actuator
                        termostatoAntigelo.ActuatorSetType("TermostatoAntigelo")
                        ' numbSondaT is shared outside this function and numbers thermostat
                        ' actuators in order of appearance.
                        numbSondaT += 1
                        termostatoAntigelo.ActuatorSetNumber(numbSondaT)
                        If currentSection.UN = manageUnit.One Then
                            termostatoAntigelo.AddActiveIO("Termostato Antigelo Batteria Mandata")
                        End If

                        PID(PID.Count - 1).AddActuator(termostatoAntigelo)

                    End If

            End Select

            ' Runs for every section whatever its type, after the type-specific code.
            sectionsCode &= DampersCode(currentSection)

            sectionsCode &= ProbeCode(currentSection) 'Dampers code contiene i VAV Flow (simmetricamente devo inserire qua la codifica delle sonde di flusso

        Next


        'AIRFLOW PROBES

        sectionsCode &= ProbeCodeHrsFirstOnExtract()

        ' Written after the loop so the counts cover all sections, for example 1 extract switch
        ' gives "1.R".
        myQE.numbElementsForStampListIO(1) = numbPressFiltriMandata & ".M"
        myQE.numbElementsForStampListIO(2) = numbPressFiltriRipresa & ".R"

        ' The electrical panel section, when found, overrides the lastSE section as anchor for all
        ' global codes below.
        If sectionPannelloElettrico.UN > 0 Then
            sectionSEIN1 = sectionPannelloElettrico
        End If

        'FREE COOLING
        If xActivateFields("bFreeCoolSummer") Then sectionsCode &= GetDirectCode("FreeCoolingEstivo", sectionSEIN1, "CablMont", 1)
        ' Each free-cooling flag is tested independently, so several codes and accessory notes can
        ' be appended in one run.
        If xActivateFields("bFreeHeatWinter") Then sectionsCode &= GetDirectCode("FreeHeatingInvernale", sectionSEIN1, "CablMont", 1)
        If xActivateFields("bFreeCoolHeatSW") Then sectionsCode &= GetDirectCode("FreeCoolHeat", sectionSEIN1, "CablMont", 1)
        If xActivateFields("bNotFreeCool") Then sectionsCode &= GetDirectCode("NoFreeCool", sectionSEIN1, "CablMont", 1)
        If xActivateFields("bFreeCoolT") Then
            sectionsCode &= GetDirectCode("FreeCoolTemp", sectionSEIN1, "CablMont", 1)
            myQE.AddAccessories("Tipologia Freecooling: Temperatura")
        End If
        If xActivateFields("bFreeCoolTH") Then
            sectionsCode &= GetDirectCode("FreeCoolEntalp", sectionSEIN1, "CablMont", 1)
            myQE.AddAccessories("Tipologia Freecooling: Entalpico")
        End If
        ' The humidification-only warning is considered only for a single-flow unit; with two
        ' flows nothing is added.
        If doubleFlowUta = False Then
            If bHum And bBattery = False Then sectionsCode &= GetDirectCode("AvvisoSoloUmidificazione", sectionSEIN1, "CablMont", 1)

        Else
        End If

        ' Discards every code accumulated so far; codes added after this point, such as QECode and
        ' warnings, are still appended.
        If xActivateFields("bSoloPotenza") Then
            sectionsCode = myQE.CodeOutputIfOnlyPower
        End If

        ' Second pass over UTA, used only to size the panel box before QECode runs.
        Dim counterFanInverter As Integer = 0
        For Each currentSection As xSection In UTA

            ' Each section with numberOfCEE equal to 2 enlarges the box by 2.
            If currentSection.numberOfCEE = 2 Then
                myQE.IncreaseSizeBox(2)
            End If

            If currentSection.name = "VF" Or currentSection.name = "VR" Then
                If currentSection.Contains("Frequency controler") Then
                    Dim numberInvCO As Integer = currentSection.NumberOfComponentOf("Frequency controler")
                    Dim simulateFromCO As Boolean = True

                    Dim numberOfCO As Integer = currentSection.NumberOfComponentAt(0)
                    ' numbWay is fqta times rqta of the section's first component, for example 2
                    ' by 2 gives 4.
                    Dim numbWay As Integer = O.GetValue("CO" & numberOfCO & ".INP.fqta") * O.GetValue("CO" & numberOfCO & ".INP.rqta")

                    Dim typeInv As Integer = O.GetValue("SC" & numberInvCO & ".OUT.ipid")
                    ' A zero sglfn counts the inverter as one unit; otherwise it counts numbWay
                    ' inverters.
                    If O.GetValue("SC" & numberInvCO & ".INP.sglfn") = 0 Then
                        simulateFromCO = False
                    End If

                    ' Only inverter types 5 and 12 are counted.
                    If typeInv = 5 Or typeInv = 12 Then
                        'Conto 1 inverter per VF e VR (a differenza delle FC!!!
                        If simulateFromCO = True Then
                            counterFanInverter = counterFanInverter + numbWay
                        Else
                            counterFanInverter = counterFanInverter + 1
                        End If
                    End If
                End If
            End If
        Next

        ' Totals of 0 to 2 leave the box alone; 3 to 6 add 2 to 5, and 7 or more add 6, for
        ' example a VF with 4 plus a VR with 1 gives 5 and IncreaseSizeBox(4).
        If counterFanInverter > 2 Then
            Select Case counterFanInverter
                Case 3
                    myQE.IncreaseSizeBox(2)
                Case 4
                    myQE.IncreaseSizeBox(3)
                Case 5
                    myQE.IncreaseSizeBox(4)
                Case 6
                    myQE.IncreaseSizeBox(5)
                Case Else
                    myQE.IncreaseSizeBox(6)
            End Select
        End If


        ' QECode receives the accumulated string, so it must follow all section code and box
        ' increases; its result is appended to that same string.
        sectionsCode &= QECode(sectionSEIN1, sectionsCode)

        'SONDINE
        If Not DoAntigelo And numbSplitFluid > 0 Then
            ' The empty Then branch means the warning is skipped when either freeze option is set;
            ' it is added only when neither option is set and no section set DoAntigelo.
            If xActivateFields("bSondaAntigeloBA") Or xActivateFields("bTermostatoAntigeloBA") Then
            Else
                sectionsCode &= GetDirectCode("AvvNoFreezeProbe", sectionSEIN1, "CablMont", 1)
            End If
        End If

        ' Without-elements warning, anchored like the other global codes.
        If escludiElementiInCampo Then sectionsCode &= GetDirectCode("WithoutEle", sectionSEIN1, "CablMont", 1)

        ' A missing or zero-priced panel is an error only when manualPrice is below 2000; the
        ' message follows idLanguage, defaulting to English.
        If (myQE.previewComponent.Contains("QE NOT FOUND") Or myQE.finalPrice = 0) And myQE.manualPrice < 2000 Then
            criticalError = True
            Select Case idLanguage
                Case LanguageSelection.Italiano
                    criticalErrorString = "Quadro Elettrico troppo grande. Contattare sede per verifica."
                Case LanguageSelection.French
                    criticalErrorString = "Tableau électrique trop grand. Contacter le siège social pour vérification."
                Case Else
                    criticalErrorString = "Electrical panel too big. Contact headquarters for Check."
            End Select
        End If

        ' The string is returned even when criticalError was set, so callers must check that flag.
        Return sectionsCode
    End Function


End Class
