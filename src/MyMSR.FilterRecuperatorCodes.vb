' Turns the configured air-handling unit into concatenated equipment-code strings from
' GetDirectCode. The methods cover room and return probes, filter pressure switches, heat-recovery
' wheels and run-around coil pumps. Along the way they register side effects on myQE: active I/O
' points, accessory notes, print elements and box features. Input comes from O, read by key or by
' expression, and the xActivateFields flags choose between variants. RecuperatorsCode attaches
' actuators to the last entry of PID, so PID must already hold at least one item, and it also
' advances the shared numbSondaT counter.
Option Explicit On
Imports SELLENIX.airCalcMacroWrapper
Imports System.Text.RegularExpressions
Imports System.Math
Imports DrakeUI.Framework


Partial Public Class MyMSR


#Region "Metodi Funzionali"

    ''' <summary>
    ''' Returns the probe codes for at most one section of UTA, the first one that passes both the
    ''' section-name filter and the class check on the section referenced by UN2.se; an empty string
    ''' means no section qualified.
    ''' </summary>
    Public Function ProbeCodeHrsFirstOnExtract() As String


        Dim PSCode As String = String.Empty

        Dim sonda As String = String.Empty
        '''' devo capire in quale sezione va la sonda dell'umidità ed entalpia 
        ''cerco la prima immssione con la varibaile sondehr
        For Each s As xSection In UTA
            ' Only sections named PTD, PTDF, RT, RTCF or RTC are candidates; every other section
            ' is skipped.
            If s.name <> "PTD" AndAlso s.name <> "PTDF" AndAlso s.name <> "RT" AndAlso s.name <> "RTCF" AndAlso s.name <> "RTC" Then Continue For
            'leggo la chiave
            Dim sondetemphr As String = O.GetValue("UN2.se")

            ' The UN2.se key does not depend on s, so when it is "?" or blank every candidate is
            ' skipped and the method returns an empty string.
            If sondetemphr.Trim = "?" Or sondetemphr.Trim = "" Then Continue For
            ' Takes the text before the first comma as the referenced section number; for example
            ' "3,1" looks up SE3.OUT.classkz.
            Dim psez As String = sondetemphr.Split(",")(0)
            Dim sezclass As String = O.GetValue("SE" & psez & ".OUT.classkz")
            ' The referenced section must carry one of the same five classes, otherwise this
            ' candidate is skipped.
            If sezclass <> "PTD" AndAlso sezclass <> "PTDF" AndAlso sezclass <> "RT" AndAlso sezclass <> "RTCF" AndAlso sezclass <> "RTC" Then Continue For
            sonda = String.Empty
            ' The combined temperature and humidity probe excludes all of the separate temperature
            ' and humidity probes below.
            If xActivateFields("bSondaHumTempAmb") Then
                sonda = "Sonda temperatura ed umidità in ambiente"
                PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ambiente/Ripresa")
                myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                myQE.AddAccessories("Sonda temperatura+umidità da ambiente/ripresa mod. TTUA-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema: lunghezza massima cablaggio 30 mt.)")
            Else
                ' Only one temperature probe is added, chosen in priority order: wire, then duct,
                ' then room.
                If xActivateFields("bSondaTempARfilo") Then
                    sonda = "Sonda temperatura a filo"
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                ElseIf xActivateFields("bSondaTempARcanale") Then
                    sonda = "Sonda temperatura a canale"
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                ElseIf xActivateFields("bSondaTempARambiente") Then
                    sonda = "Sonda temperatura in ambiente"
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                End If

                ' The duct humidity probe is checked on its own, so it can be added together with
                ' any of the temperature probes above.
                If xActivateFields("bSondaHumARcanale") Then
                    sonda = "Sonda umidità a canale 4-20mA"
                    ' With bSauter set, the whole description is replaced by the 0-10V text rather
                    ' than having text appended to it.
                    If xActivateFields("bSauter") Then
                        sonda = "a canale 0-10V"
                    End If
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ripresa")
                End If
            End If

            ' A combined VOC+CO2 probe is used only when both sensors are duct-mounted or both are
            ' room-mounted.
            If xActivateFields("bVocCanale") And xActivateFields("bCo2Canale") Then
                sonda = "Sonda Voc+CO2 a canale"
                PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                myQE.AddAccessories("Sonda VOC+CO2 mod. DB-KLQ-CO2 (da rappresentare come unica sonda)")
            ElseIf xActivateFields("bVocAmbiente") And xActivateFields("bCo2Ambiente") Then
                sonda = "Sonda Voc+CO2 in ambiente"
                PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                myQE.AddAccessories("Sonda VOC+CO2 mod. DB-RLQ-CO2 (da rappresentare come unica sonda)")
            Else
                ' In mixed cases each sensor is handled separately; for example bVocCanale with
                ' bCo2Ambiente adds a duct VOC probe and a room CO2 probe. Room mounting wins over
                ' duct for each sensor.
                If xActivateFields("bVocAmbiente") Then
                    sonda = "Sonda Voc in ambiente"
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                    myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")
                ElseIf xActivateFields("bVocCanale") Then
                    sonda = "Sonda Voc a canale"
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                    myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")
                End If
                If xActivateFields("bCo2Ambiente") Then
                    sonda = "Sonda CO2 in ambiente"
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                    myQE.AddAccessories("Sonda CO2+temperatura da ambiente mod. TCO2A-D-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema che la lunghezza massima del cablaggio è di 30 mt.)")
                ElseIf xActivateFields("bCo2Canale") Then
                    sonda = "Sonda CO2 a canale"
                    PSCode &= GetDirectCode("", s, "SondeTrasduttori", 1, sonda, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                    myQE.AddAccessories("Sonda CO2 da canale mod. TCV0106")
                End If
            End If
            ' Leaving the loop here ensures that probes and I/O points are registered for only one
            ' section.
            Exit For
        Next

        Return PSCode

    End Function

    ''' <summary>
    ''' Walks the section's components in order and sums the EndPa values of the CFT, CFH, CFA and
    ''' CFK filters into one differential pressure switch code. It returns an empty string early in
    ''' two cases: at a CFK whose mtpid is 35, or at the first CFE.
    ''' </summary>
    Public Function FiltersCode(_pSection As xSection) As String
        Dim CodFiltri As String = String.Empty
        Dim numbSz As Integer = _pSection.numberSection
        Dim posContrFiltro As Integer = -1
        Dim sFilterClass As String = String.Empty
        Dim perHrxSomma As Double = 0
        Dim posContrRecupHr As Integer = -1
        Dim i As Integer

        For i = 0 To _pSection.components.Count - 1
            Dim pComp As String = _pSection.ComponentAt(i)

            Select Case pComp
                Case "CFT", "CFH", "CFA", "CFK"
                    ' The component number forms the CO<n> key prefix for every value read for
                    ' this filter.
                    posContrFiltro = _pSection.NumberOfComponentAt(i)
                    If pComp = "CFK" Then
                        ' The return happens at this point, so any filters already summed produce
                        ' no code.
                        If O.GetValue("CO" & posContrFiltro & ".OUT.mtpid") = 35 Then
                            Return CodFiltri
                        End If
                    End If
                    If O.GetValue("CO" & posContrFiltro & ".OUT.Fclass").ToString.Trim <> "?" Then

                        sFilterClass = O.GetValue("CO" & posContrFiltro & ".OUT.Fclass").ToString.Trim

                    End If

                    If O.GetValue("CO" & posContrFiltro & ".OUT.EndPa").ToString.Trim <> "?" Then

                        ' Values of "?" are skipped and the trimmed text is converted implicitly
                        ' to Double; for example, filters with 250 and 300 give 550.
                        perHrxSomma += O.GetValue("CO" & posContrFiltro & ".OUT.EndPa").ToString.Trim

                    End If

                    If O.GetValue("CO" & posContrFiltro & ".OUT.FAB.fabid").ToString.Trim <> "?" Then

                        posContrRecupHr = O.GetValue("CO" & posContrFiltro & ".OUT.FAB.fabid").ToString.Trim

                    End If
                    Continue For

                ' An electrostatic filter is registered as a 230 V print element, with an
                ' accessory note whose wording depends on bRemotazioneQE.
                Case "CFE"
                    posContrFiltro = _pSection.NumberOfComponentAt(i)

                    myQE.AddElementForPrint("Filtro Elettrostatico", O.GetValue("CO" & posContrFiltro & ".OUT.FAB.name"), 0, O.GetValue("CO" & posContrFiltro & ".OUT.pabs"), 230, "", 0, "", 0, "", "", "", 0, "")

                    ''''accessori
                    If xActivateFields("bRemotazioneQE") Then
                        myQE.AddAccessories("Presenza filtro elettrostatico, utilizzare flusso aria e micro porta per abilitare l'alimentazione 230V, protezione con fusibile 2A. Prevedere il cablaggio di potenza nella coda cavi")
                    Else
                        myQE.AddAccessories("Presenza filtro elettrostatico, utilizzare flusso aria e micro porta per abilitare l'alimentazione 230V, protezione con fusibile 2A")
                    End If

                    ' Returns the still-empty code, so no pressure switch is emitted even when
                    ' filters before it were summed.
                    Return CodFiltri
            End Select
        Next


        ' One switch code for the whole section, with the summed end pressures passed as the
        ' numeric argument; when nothing was summed, 0 is passed.
        CodFiltri = GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Pressostato differenziale aria", perHrxSomma, "compreso", True, "value")

        Return CodFiltri
    End Function


    ''' <summary>
    ''' Adds an optional anti-freeze probe, then, for rotary sections (RT, RTCF, RTC), the print
    ''' element, cabling codes, I/O and actuator of the first CRT or CRTCF component.
    ''' </summary>
    Public Function RecuperatorsCode(_pSection As xSection) As String
        Dim Code As String = String.Empty
        Dim pump As Actuator
        ' The probe's actuator is numbered from the shared numbSondaT counter, so each call with
        ' this flag set consumes the next number.
        If xActivateFields("bSondaAntigeloREC") Then
            Code &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, "Sonda temperatura a filo", -1, "", True, "value")
            myQE.AddActiveIO("AI", "Sonda Antigelo Recuperatore")
            pump = New Actuator
            pump.ActuatorSetType("SondaAntigeloRec")
            pump.ActuatorSetPositionOnCO(1)
            pump.ActuatorSetUN(2)
            numbSondaT += 1
            pump.ActuatorSetNumber(numbSondaT)
            pump.AddActiveIO("Sonda Antigelo Recuperatore")

            ' Attaches to the last entry of PID, which must exist or indexing at Count - 1 fails.
            PID.Item(PID.Count - 1).AddActuator(pump)
            pump = New Actuator
        End If

        If _pSection.name = "PTD" Or _pSection.name = "PTDF" Then
        End If


        If _pSection.name = "RT" Or _pSection.name = "RTCF" Or _pSection.name = "RTC" Then
            Dim devrc As String = String.Empty
            Dim gc As String = String.Empty
            Dim aux As String = String.Empty

            Dim brandDeviceRc As String = "MicroMax"
            Dim i As Integer
            For i = 0 To _pSection.components.Count - 1
                Dim pcomp As String = _pSection.ComponentAt(i)
                If pcomp <> "CRT" And pcomp <> "CRTCF" Then Continue For

                Dim ncomp As Integer = _pSection.NumberOfComponentAt(i)
                If pcomp = "CRT" Or pcomp = "CRTCF" Then

                    ' When ctrlid is "?", devrc stays empty and the fixed-speed branch below is
                    ' taken.
                    If O.GetValue("CO" & ncomp & ".INP.REG.ctrlid").ToString <> "?" Then
                        If O.ExecuteString("{MI:LOOKUP;RtcVar;tblRotReg;RtcID={CO" & ncomp & ".INP.REG.ctrlid}}") = 1 Then
                            devrc = "var"
                        Else
                            devrc = "fix"
                        End If
                    End If

                    Dim desc As String = "Recuperatore Rotativo"
                    Dim group As String = O.ExecuteString("{CO" & ncomp & ".INP.REG.ctrlid,FT}")
                    Dim ms As String = O.GetValue("CO" & ncomp & ".OUT.name")
                    Dim pw As Double = O.GetValue("CO" & ncomp & ".OUT.MOT.power")
                    Dim vl As Double = O.GetValue("CO" & ncomp & ".OUT.MOT.volt")
                    Dim fq As String = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={GD.DES.fqrid}}")
                    Dim phs As Integer = O.GetValue("CO" & ncomp & ".OUT.MOT.phases")
                    Dim ip As Double = O.GetValue("CO" & ncomp & ".OUT.MOT.amp")

                    ' For fabid 111, motor data read above is replaced by values from the shared
                    ' rotary lookup in CondiviseF.
                    If O.GetValue("CO" & ncomp & ".OUT.FAB.fabid") = 111 Then
                        ' Uses the sixth dash-separated segment of the component name, so the name
                        ' needs at least six segments.
                        Dim brn_mdl As String = ms.Split("-")(5)
                        Dim sizeFanRecupHr As String = String.Empty
                        ' Prefers the second comma field of rgtyp and falls back to the first when
                        ' it is blank; rgtyp must contain a comma for index 1 to exist.
                        If O.GetValue("CO" & ncomp & ".OUT.rgtyp").split(",")(1).ToString.Trim <> "" Then
                            sizeFanRecupHr = O.GetValue("CO" & ncomp & ".OUT.rgtyp").split(",")(1).ToString.trim
                        Else
                            sizeFanRecupHr = O.GetValue("CO" & ncomp & ".OUT.rgtyp").split(",")(0).ToString.trim
                        End If
                        ' The lookup is called with column 3 (voltage) as a presence test, then
                        ' columns 1, 2, 6 and 4 fill the brand, phases, current and frequency.
                        If Condivise_.CondiviseF.HovalRotRec(brn_mdl, sizeFanRecupHr, 3) <> String.Empty Then
                            brandDeviceRc = Condivise_.CondiviseF.HovalRotRec(brn_mdl, sizeFanRecupHr, 1)
                            vl = Condivise_.CondiviseF.HovalRotRec(brn_mdl, sizeFanRecupHr, 3)
                            phs = Condivise_.CondiviseF.HovalRotRec(brn_mdl, sizeFanRecupHr, 2)
                            ip = Condivise_.CondiviseF.HovalRotRec(brn_mdl, sizeFanRecupHr, 6)
                            fq = Condivise_.CondiviseF.HovalRotRec(brn_mdl, sizeFanRecupHr, 4)
                            group = "Velocità costante " & phs & "x" & vl & "V"
                        Else
                            ' When the lookup finds nothing, -1 marks voltage, phases, current and
                            ' frequency as missing on the printed element.
                            group = "Velocità variabile -> CONTROLLARE I DATI MANCANTI"
                            vl = "-1"
                            phs = "-1"
                            ip = "-1"
                            fq = "-1"
                        End If

                    End If
                    ' Only a positive motor power adds box feature 19.
                    If pw > 0 Then
                        myQE.AddBoxFeature(19, pw, 1, False)
                    End If

                    myQE.AddElementForPrint(desc, ms, 1, pw, vl, fq, phs, ip, 0, "", "", "", 0, group)

                End If

                If devrc = "var" Then
                    ' The cabling quantity is the panel distance divided by 160 and rounded up;
                    ' for example, a distance of 350 gives 2.1875, so 3.
                    aux &= GetDirectCode("", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString) / 160), "GR.CABL. REC ROT VEL VAR 0,25 MOD", -1, "", False, "value")
                    gc &= GetDirectCode("", _pSection, "CablMont", 1, "GR.CONNESSIONE REC ROT VEL VAR", -1, "", False, "value")
                    myQE.AddActiveIO("AO", "Regolazione Recuperatore Rotativo")
                    pump = New Actuator
                    pump.ActuatorSetType("VariableSpeed")
                    pump.AddActiveIO("Regolazione Recuperatore Rotativo")

                    PID.Item(PID.Count - 1).AddActuator(pump)
                    myQE.AddAccessories("Allarme recuperatore da dispositivo " & brandDeviceRc & ", prevedere segnalazione visiva sulla controporta interna e contatto pulito in morsettiera.")

                Else
                    aux &= GetDirectCode("", _pSection, "CablMont", Math.Ceiling(FA_QE_Dist(_pSection.numberSection.ToString) / 160), "GR.CABL. REC ROT VEL COST 0,25 MOD", -1, "", False, "value")
                    gc &= GetDirectCode("", _pSection, "CablMont", 1, "GR.CONNESSIONE REC ROT VEL COST", -1, "", False, "value")

                    myQE.AddActiveIO("DO", "Consenso Recuperatore Rotativo")

                    pump = New Actuator
                    pump.ActuatorSetType("FixSpeed")
                    pump.AddActiveIO("Consenso Recuperatore Rotativo")

                    PID.Item(PID.Count - 1).AddActuator(pump)
                    myQE.AddAccessories("Allarme recuperatore derivante da interblocco elettrico con il suo salvamotore, prevedere segnalazione visiva sulla controporta interna e contatto pulito in morsettiera.")
                End If
                ' The cabling code goes into the returned string only without
                ' bQEProcCaviControllo, but myQE receives both codes in every case.
                If Not xActivateFields("bQEProcCaviControllo") Then Code &= aux
                Code &= gc
                myQE.AddCodeOutput(aux)
                myQE.AddCodeOutput(gc)
                ' The loop body runs only once, for the first CRT or CRTCF component, so devrc,
                ' the cabling codes and the actuator come from that component alone.
                Exit For
            Next

        End If

        Return Code
    End Function


    ''' <summary>
    ''' With bDOPompaCKV set, adds the two run-around IO codes and one digital output for the pump;
    ''' otherwise it returns an empty string.
    ''' </summary>
    Public Function RunArroundCoilsCode(_pSection As xSection) As String
        Dim cod As String = String.Empty
        If xActivateFields("bDOPompaCKV") Then
            cod &= GetDirectCode("PredRunAround", _pSection, "IO", 1, "", -1, "", False, "value")
            cod &= GetDirectCode("AvvRunAround", _pSection, "IO", 1, "", -1, "", False, "value")
            myQE.AddActiveIO("DO", "Consenso Pompa Recupero-Reintegro")

        End If

        Return cod
    End Function

#End Region

End Class
