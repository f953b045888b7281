' Builds the electrical panel section of a quote as one concatenated code string by checking
' option flags in xActivateFields and appending the text GetDirectCode returns for each option
' that is set. Along the way it records accessories, active I/O signals and prices on the shared
' myQE object and writes panel prices into AllParts. QECode handles panel options, enclosure,
' cabling, protocols, displays and pricing. It then calls ControllerCode, which counts the I/O
' gathered in myQE to choose a controller frame and, for two controller families, the controller,
' any expansion boards or an error. ControllerCode reads the I/O lists that QECode fills, so it
' has to run after every addition, as QECode's last step does.
Imports SELLENIX.ModUtility
Imports AclMkWrp
Imports DrakeUI.Framework
Imports Microsoft.VisualBasic.CompilerServices
Imports Parts
Partial Public Class MyMSR

    ''' <summary>
    ''' Returns the panel codes in a fixed order of option checks. The checks are independent, so
    ''' several flags from one group can all fire and each append its line. _stringone is only
    ''' joined to the codes built so far and passed to ControllerCode at the end.
    ''' </summary>
    Function QECode(_psection As xSection, ByVal _stringone As String) As String
        QECode = String.Empty
        ' geoFlag marks the power-only case (bSoloPotenza set). Later it makes the two
        ' power-cabling price slots use PriceOnlyPower instead of FinalPriceQE.
        Dim geoFlag As Boolean = False
        Dim nSupplyMW As Boolean = False
        Dim nExtractMW As Boolean = False
        ' These counters add up MICROW elements per unit: sections on unit One count as supply and
        ' sections on unit Two count as extract.
        Dim nCounterSupplyMw As Integer = 0
        Dim nCounterExtractMw As Integer = 0
        ' Alarm, status and door-open I/O are added only when the panel is not power-only and one
        ' of the two controller flags is set.
        If Not xActivateFields("bSoloPotenza") Then
            If xActivateFields("bCarelPco5") Or xActivateFields("bNoProcessore") Then
                'allarme generale
                QECode = QECode & GetDirectCode("DO Allarme Generale", _psection, "IO", 1, , -1, , False)
                QECode = QECode & GetDirectCode("DO Stato Uta", _psection, "IO", 1, , -1, , False)
                Dim activateMW As Boolean = False
                For index As Integer = 0 To UTA.Count - 1
                    Dim _sect As xSection = UTA(index)
                    If _sect.Contains("MICROW") Then
                        ' The door-open input code is added once, at the first section that holds
                        ' MICROW, while counting continues over every section.
                        If Not activateMW Then
                            QECode = QECode & GetDirectCode("DI Porta Aperta", _psection, "IO", 1, , -1, , False)
                            activateMW = True
                        End If
                        If _sect.UN = manageUnit.One Then
                            nSupplyMW = True
                            nCounterSupplyMw = nCounterSupplyMw + _sect.HowMuchElement("MICROW")
                        ElseIf _sect.UN = manageUnit.Two Then
                            nExtractMW = True
                            nCounterExtractMw = nCounterExtractMw + _sect.HowMuchElement("MICROW")
                        End If
                    End If
                Next
                ' The I/O label and the count text depend on which units have MICROW elements. For
                ' example, 2 on supply and 1 on extract give "2.M + 1.R", and supply alone gives
                ' "2.M". With none, nothing is added and slot 0 keeps its previous value.
                If nSupplyMW And nExtractMW Then
                    myQE.AddActiveIO("DI", "Porta Aperta (micro mandata + ripresa)")
                    myQE.numbElementsForStampListIO(0) = nCounterSupplyMw & ".M + " & nCounterExtractMw & ".R"
                ElseIf nSupplyMW And Not nExtractMW Then
                    myQE.AddActiveIO("DI", "Porta Aperta (micro mandata)")
                    myQE.numbElementsForStampListIO(0) = nCounterSupplyMw & ".M"
                ElseIf Not nSupplyMW And nExtractMW Then
                    myQE.AddActiveIO("DI", "Porta Aperta (micro ripresa)")
                    myQE.numbElementsForStampListIO(0) = nCounterExtractMw & ".R"
                End If
            End If
        Else
            geoFlag = True

        End If
        ' The sensor branch takes priority over the signal-only branch when both flags are set, so
        ' at most one smoke input is recorded.
        If xActivateFields("bCarel") Then
            If xActivateFields("bRilFumoSensCont") Then
                QECode = QECode & GetDirectCode("", _psection, "QE", 1, "rilevatore di fumo", -1, , False)
                QECode = QECode & GetDirectCode("NotaQeSensFumo", _psection, "QE", 1, , -1, , False)
                myQE.AddAccessories("Prevedere alimentazione e spazio per il montaggio in Fast del Kit Sensore Fumo")
                myQE.AddActiveIO("DI", "Fuoco & Fumo + Contatto Esterno")
            ElseIf xActivateFields("bRilFumoSignal") Then
                QECode = QECode & GetDirectCode("Nr 1 Input Digitale RilFumo", _psection, "IO", 1, , -1, , False)
                myQE.AddActiveIO("DI", "Fuoco & Fumo")
            End If
        End If
        ' Reserved-space notices apply to power-only panels and to panels without a processor.
        If xActivateFields("bSoloPotenza") Or xActivateFields("bNoProcessore") Then
            Dim bExistCardinalOptionals As Boolean = True
            Dim nSpaceLevelForStamp As Integer = 1
            Dim _stringaOut As String = String.Empty
            Dim vectorOut() As String
            Dim optString As String = String.Empty
            If xActivateFields("bSoloPotenza") Then
                myQE.AddAccessories("Quadro Elettrico di sola potenza")
            End If
            ' Each space flag is checked in turn and a later one overwrites the level, so the
            ' largest set flag wins. For example, bSpaceL400 and bSpaceL600 both set give level 5,
            ' and ReservedSpace runs for each of them. With bNotSpacePLC or no space flag the
            ' level stays 1, and bNotSpacePLC also skips the "Avviso_Qe_6" notice.
            If xActivateFields("bNotSpacePLC") Then
                bExistCardinalOptionals = False
            Else
                If xActivateFields("bSpaceL340") Then
                    myQE.ReservedSpace(4)
                    nSpaceLevelForStamp = 2
                End If
                If xActivateFields("bSpaceL400") Then
                    myQE.ReservedSpace(4)
                    nSpaceLevelForStamp = 3
                End If
                If xActivateFields("bSpaceL500") Then
                    myQE.ReservedSpace(5)
                    nSpaceLevelForStamp = 4
                End If
                If xActivateFields("bSpaceL600") Then
                    myQE.ReservedSpace(6)
                    nSpaceLevelForStamp = 5
                End If
            End If
            ' The level selects a notice from "Avviso_Qe_1" to "Avviso_Qe_5". The returned code,
            ' after RemoveLeft(1), is split on "|" and field 5 (the sixth) becomes the accessory
            ' text. The code must carry at least six fields or the indexing throws.
            _stringaOut = GetDirectCode("Avviso_Qe_" & nSpaceLevelForStamp, _psection, "QE", 1, , -1, , False)
            vectorOut = Split(_stringaOut.RemoveLeft(1), "|")
            optString = vectorOut(5)
            QECode = QECode & _stringaOut
            myQE.AddAccessories(optString)
            If bExistCardinalOptionals Then
                _stringaOut = GetDirectCode("Avviso_Qe_6", _psection, "QE", 1, , -1, , False)
                vectorOut = Split(_stringaOut.RemoveLeft(1), "|")
                optString = vectorOut(5)
                QECode = QECode & _stringaOut
                myQE.AddAccessories(optString)
            End If
        End If
        ' Each of the four material flags sets materialPlastic and selects the box. If more than
        ' one is set, the last one checked decides materialPlastic and the box selection runs
        ' again.
        If xActivateFields("bPlasticTransparent") Then
            myQE.materialPlastic = True
            QECode = QECode & GetDirectCode("Avviso_Qe_8", _psection, "QE", 1, , -1, , False)
            myQE.SelectBoxByMaterial("Plastic", xActivateFields("bArmadio"))
            myQE.AddAccessories("Materiale Termoplastico con controporta interna e porta esterna trasparente")
        End If
        If xActivateFields("bPlasticCieca") Then
            myQE.materialPlastic = True
            QECode = QECode & GetDirectCode("Avviso_Qe_9", _psection, "QE", 1, , -1, , False)
            myQE.SelectBoxByMaterial("Plastic", xActivateFields("bArmadio"))
            myQE.AddAccessories("Materiale Termoplastico con controporta interna e porta esterna cieca")
        End If
        If xActivateFields("bMetalTransparent") Then
            myQE.materialPlastic = False
            QECode = QECode & GetDirectCode("Avviso_Qe_10", _psection, "QE", 1, , -1, , False)
            myQE.SelectBoxByMaterial("Lamiera zincata", xActivateFields("bArmadio"))
            myQE.AddAccessories("Metallo (lamiera zincata e verniciata) con controporta interna e porta esterna trasparente")
        End If
        If xActivateFields("bMetalCieca") Then
            myQE.materialPlastic = False
            QECode = QECode & GetDirectCode("Avviso_Qe_11", _psection, "QE", 1, , -1, , False)
            myQE.SelectBoxByMaterial("Lamiera zincata", xActivateFields("bArmadio"))
            myQE.AddAccessories("Metallo (lamiera zincata e verniciata) con controporta interna e porta esterna cieca")
        End If
        If xActivateFields("bCassa") Then
            If xActivateFields("bRemotazioneQE") Then
                QECode = QECode & GetDirectCode("AvvisoQeCassaPareteRemota", _psection, "QE", 1, , -1, , False)
                myQE.AddAccessories("Cassa per installazione a parete (Remota)")
            Else
                QECode = QECode & GetDirectCode("AvvisoQeCassaParete", _psection, "QE", 1, , -1, , False)
                myQE.AddAccessories("Cassa per installazione a parete")
            End If
        End If
        ' dimensionBox is read as a string shaped like "H1200L1000P400". The part before "L" minus
        ' the "H" gives 1200, and the part between "L" and "P" gives 1000. When both are at least
        ' 1000, bItsArmadio is set; otherwise it is cleared. An empty dimensionBox leaves the flag
        ' unchanged, and a string missing a marker makes the indexing throw.
        If myQE.dimensionBox <> String.Empty Then
            If CDbl(myQE.dimensionBox.Split("L")(0).Split("H")(1)) >= 1000 And CDbl(myQE.dimensionBox.Split("L")(1).Split("P")(0)) >= 1000 Then
                xActivateFields("bItsArmadio") = True
            Else
                xActivateFields("bItsArmadio") = False
            End If
        End If
        ' The cabinet notice follows the bArmadio option, not the bItsArmadio value derived just
        ' above.
        If xActivateFields("bArmadio") Then
            If xActivateFields("bRemotazioneQE") Then
                QECode = QECode & GetDirectCode("AvvisoQeArmadioConZoccoloRemoto", _psection, "QE", 1, , -1, , False)
                myQE.AddAccessories("Armadio con zoccolo (remoto)")
            Else
                QECode = QECode & GetDirectCode("AvvisoQeArmadioConZoccolo", _psection, "QE", 1, , -1, , False)
                myQE.AddAccessories("Armadio con zoccolo")
            End If
        End If
        ' The heater kit code and its price slot depend on the cabinet flag: 16 with a cabinet, 15
        ' without.
        If xActivateFields("bScaldiglie") Then
            If xActivateFields("bArmadio") Then
                QECode = QECode & GetDirectCode("Kit Ric20-16", _psection, "QE", 1, , -1, , False)
                myQE.AddPrice("heaters", 16)
            Else
                QECode = QECode & GetDirectCode("Kit Ric20-15", _psection, "QE", 1, , -1, , False)
                myQE.AddPrice("heaters", 15)
            End If

        End If
        ' The cable-length flags are not exclusive: each set flag adds its notice and price, and
        ' the last one checked decides GeneralPropertyQE(3). For example, 5 and 10 both set give
        ' "10" while both prices are added.
        If xActivateFields("bCavoAgg5") Then
            QECode = QECode & GetDirectCode("Avviso_Qe_17", _psection, "QE", 1, , -1, , False)
            myQE.AddPrice("extraCable", 5)
            myQE.GeneralPropertyQE(3) = "5"
            myQE.AddAccessories("Lunghezza coda cavi : 5 metri, utilizzare guaine separate per segnali e potenze")
        End If
        If xActivateFields("bCavoAgg10") Then
            QECode = QECode & GetDirectCode("Avviso_Qe_18", _psection, "QE", 1, , -1, , False)
            myQE.AddPrice("extraCable", 10)
            myQE.GeneralPropertyQE(3) = "10"
            myQE.AddAccessories("Lunghezza coda cavi : 10 metri, utilizzare guaine separate per segnali e potenze")
        End If
        If xActivateFields("bCavoAgg15") Then
            QECode = QECode & GetDirectCode("Avviso_Qe_19", _psection, "QE", 1, , -1, , False)
            myQE.AddPrice("extraCable", 15)
            myQE.GeneralPropertyQE(3) = "15"
            myQE.AddAccessories("Lunghezza coda cavi : 15 metri, utilizzare guaine separate per segnali e potenze")
        End If


        If xActivateFields("bOnOffProcConInter") Then
            QECode = QECode & GetDirectCode("OnOff Remoto - Sauter", _psection, "IO", 1, , -1, , False)
            myQE.AddAccessories("On/Off (Interruttore sul Quadro Elettrico)")
            myQE.AddActiveIO("DI", "On/Off (Interruttore sul Quadro Elettrico)")
        End If
        If xActivateFields("bOnOffProcSoloSegnale") Then
            QECode = QECode & GetDirectCode("OnOff Remoto: Nr 1xDI", _psection, "IO", 1, , -1, , False)
            myQE.AddActiveIO("DI", "On/Off Remoto")
        End If

        ' Protocol cards are chosen per controller-brand flag. With this protocol set but neither
        ' brand flag, no card line is added.
        If xActivateFields("bPrBACnetIP") Then
            If xActivateFields("bCarel") Then
                QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "pCOWEB ethernet BACnet IP", -1, , False)
            End If
            If xActivateFields("bSauter") Then
                QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "Sauter BACnet IP", -1, , False)
            End If
        End If

        If xActivateFields("bPrBACnetMS") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "MS/TP", -1, , False)
        End If

        If xActivateFields("bPrModBusTcpIP") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "TCP/IP", -1, , False)
        End If

        If xActivateFields("bPrModBusRTU") Then
            If xActivateFields("bCarel") Then
                QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "Scheda seriale RS485 ModBus RTU", -1, , False)
            End If
            If xActivateFields("bSauter") Then
                QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "Sauter RS485 ModBus RTU", -1, , False)
            End If
        End If
        If xActivateFields("bPrKonnex") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "Konnex", -1, , False)
        End If

        If xActivateFields("bCardiniZinc") Then
            QECode = QECode & GetDirectCode("", _psection, "QE", 1, "GrFissaggioQuadroElettrico in Lamiera zincata", -1, , False)
            myQE.AddPrice("smallCable", 0)
        End If
        If xActivateFields("bCardiniVern") Then
            QECode = QECode & GetDirectCode("", _psection, "QE", 1, "GrFissaggioQuadroElettrico in Lamiera verniciata", -1, , False)
            myQE.AddPrice("smallCable", 0)
        End If
        If xActivateFields("bCardiniInox") Then
            QECode = QECode & GetDirectCode("", _psection, "QE", 1, "GrFissaggioQuadroElettrico in Acciaio Inox", -1, , False)
            myQE.AddPrice("smallCable", 0)
        End If
        If xActivateFields("bBordoMacchina") Then
            QECode = QECode & GetDirectCode("AvvisoQeBordoFisso", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bPVC") Then
            QECode = QECode & GetDirectCode("CanalineInPvc", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bLamZinc") Then
            QECode = QECode & GetDirectCode("CanalineInMetallo", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bPVCPot") Then
            QECode = QECode & GetDirectCode("CanalineDiPotenza", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bLatoAttacchi") Then
            QECode = QECode & GetDirectCode("InfoLatoMontQe", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bLatoAttacchiOpp") Then
            QECode = QECode & GetDirectCode("InfoLatoMontQeOpp", _psection, "QE", 1, , -1, , False)
        End If

        ' Supply control takes priority over extract control, so at most one of the two codes is
        ' added.
        If xActivateFields("bSupplyControl") Then
            QECode = QECode & GetDirectCode("supplyControl", _psection, "QE", 1, , -1, , False)
        ElseIf xActivateFields("bExtractControl") Then
            QECode = QECode & GetDirectCode("extractControl", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bVentForzata") Then
            QECode = QECode & GetDirectCode("Avviso_Qe_20", _psection, "QE", 1, , -1, , False)
            myQE.AddPrice("ventilation", 0)
        End If
        If xActivateFields("bEstInvConInt") Then
            QECode = QECode & GetDirectCode("Est-Inv:Sauter", _psection, "QE", 1, , -1, , False)
            myQE.AddAccessories("Estate/Inverno: Interruttore sul Quadro Elettrico")
            myQE.AddActiveIO("DI", "Estate/Inverno: Interruttore sul Quadro Elettrico")
        End If
        If xActivateFields("bEstInvClient") Then
            QECode = QECode & GetDirectCode("Est-Inv: Nr 1 DI", _psection, "QE", 1, , -1, , False)
            myQE.AddActiveIO("DI", "Estate/Inverno")
        End If


        If xActivateFields("bGrIncasso") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "incasso pGD1", -1, , False)
            myQE.AddAccessories("Presenza del display remoto PGN1000FZ0, da rappresentare cablaggio nello schema e riportare a schema la nota ""cablaggio a cura del cliente""")
        End If
        If xActivateFields("bGrParete") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "parete pGD1", -1, , False)
            myQE.AddAccessories("Presenza del display remoto PGN1000WZ0, da rappresentare cablaggio nello schema e riportare a schema la nota ""cablaggio a cura del cliente""")
        End If
        If xActivateFields("bTouch") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "pGDx", -1, , False)

            myQE.AddAccessories("Presenza del display remoto PGDX, da rappresentare cablaggio nello schema e riportare a schema la nota ""cablaggio a cura del cliente""")
        End If

        If xActivateFields("bDisplaySauter") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 1, "incasso/parete Sauter P34-RDB901F901", -1, , False)
            myQE.AddAccessories("Presenza del display remoto RDB901, da rappresentare cablaggio nello schema e riportare a schema la nota ""cablaggio a cura del cliente""")
        End If
        If xActivateFields("bTerminale200mt") Then
            QECode = QECode & GetDirectCode("", _psection, "TermContrSche", 2, "200mt", -1, , False)
        End If
        If xActivateFields("bQE230Vac") Then
            QECode = QECode & GetDirectCode("", _psection, "QE", 1, "230Vac", -1, , True)
        End If
        If xActivateFields("bQE24Vac") Then
            QECode = QECode & GetDirectCode("", _psection, "QE", 1, "230/400Vac-24V-1Ph", -1, , True)
        End If

        ' The phase count is the first character of numbPhaseAndVoltUTA, which must be non-empty.
        ' For example, a value starting with "3" gives "3Ph + N + PE" with a neutral cable and
        ' "3Ph + PE" without one.
        If xActivateFields("bCavoNeutro") Then
            QECode = QECode & GetDirectCode("Avviso_Qe_21", _psection, "QE", 1, , -1, , False)
            myQE.GeneralPropertyQE(6) = numbPhaseAndVoltUTA.Substring(0, 1) & "Ph + N + PE"
        Else
            QECode = QECode & GetDirectCode("Avviso_Qe_24", _psection, "QE", 1, , -1, , False)
            myQE.GeneralPropertyQE(6) = numbPhaseAndVoltUTA.Substring(0, 1) & "Ph + PE"
        End If
        ' Frequency controler components are scanned only for power-only panels. With
        ' bNoProcessore alone the loop adds nothing and nInvertor stays 0, which is the quantity
        ' then passed to the 0-10 code.
        If xActivateFields("bNoProcessore") Or xActivateFields("bSoloPotenza") Then
            Dim nInvertor As Integer = 0
            For index As Integer = 0 To UTA.Count - 1
                Dim _sect As xSection = UTA(index)
                If xActivateFields("bSoloPotenza") Then
                    For index1 As Integer = 0 To _sect.components.Count - 1
                        If _sect.ComponentAt(index1) = "Frequency controler" Then
                            ' The component's slot number builds the lookup key; for example, slot
                            ' 2 reads "SC2.OUT.ipid". A value of 3 or 32 places that inverter
                            ' outside the panel, and any other value places it inside.
                            Dim nSlot As Integer = _sect.NumberOfComponentAt(index1)
                            Dim tipoSc As Integer = CInt(O.GetValue("SC" & nSlot & ".OUT.ipid"))
                            If tipoSc = 3 Or tipoSc = 32 Then
                                QECode = QECode & GetDirectCode("PosInvFuoriQe", _sect, "QE", 1, , -1, , False)
                                myQE.AddAccessories("Posizionamento Inverter\s all'esterno del Quadro Elettrico")
                            Else
                                QECode = QECode & GetDirectCode("PosInvNelQe", _sect, "QE", 1, , -1, , False)
                                myQE.AddAccessories("Posizionamento Inverter\s all'interno del Quadro Elettrico")
                            End If
                            ' nInvertor counts inverters across all sections and becomes the
                            ' quantity of the 0-10 code below. For example, two sections with one
                            ' inverter each give quantity 2.
                            nInvertor = nInvertor + 1
                        End If
                    Next
                End If
            Next
            If xActivateFields("bInv10V") Then QECode = QECode & GetDirectCode("", _psection, "QE", nInvertor, "0-10", -1, , False)
            If xActivateFields("bSoloPotenza") Then
                QECode = QECode & GetDirectCode("CanalineDiPotenza", _psection, "QE", 1, , -1, , False)
            End If
        End If

        If xActivateFields("bSauter") Then
            myQE.AddAppSauter("950F")
        End If

        ' Each price option writes to AllParts under its own slot key ("12", "13", "14", "15",
        ' "16", "23"). With bManPriceQE the manual price is stored and the pricing method still
        ' runs without its result being stored; otherwise the computed result is stored.
        If xActivateFields("bScatolaEle") Then
            If xActivateFields("bManPriceQE") Then
                AllParts.SetPrice(myQE.manualPrice, "12")
                myQE.PriceScatola()
            Else
                AllParts.SetPrice(myQE.PriceScatola, "12")
            End If
            QECode = QECode & GetDirectCode("Avviso_Qe_12", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bQEProcCaviControllo") Then
            If xActivateFields("bManPriceQE") Then
                AllParts.SetPrice(myQE.manualPrice, "13")
                If xActivateFields("bPlasticTransparent") Or xActivateFields("bPlasticCieca") Then
                    myQE.FinalPriceQE()
                Else
                    myQE.FinalPriceQE()
                End If
            Else
                If xActivateFields("bPlasticTransparent") Or xActivateFields("bPlasticCieca") Then
                    AllParts.SetPrice(myQE.FinalPriceQE(), "13")
                Else
                    AllParts.SetPrice(myQE.FinalPriceQE, "13")
                End If
            End If
            QECode = QECode & GetDirectCode("Avviso_Qe_13", _psection, "QE", 1, , -1, , False)
            'se cablato quadri non c'è prezzo su modulo excel POS44
            QECode = QECode & GetDirectCode("Avviso_No_Cabl", _psection, "QE", 1, , -1, , False)
        End If

        ' Here geoFlag, which is set only for power-only panels, switches the computed price to
        ' PriceOnlyPower. Every other panel uses FinalPriceQE.
        If xActivateFields("bQECaviPotNoSpazio") Then
            If xActivateFields("bManPriceQE") Then
                AllParts.SetPrice(myQE.manualPrice, "14")
                If geoFlag Then
                    myQE.PriceOnlyPower()
                Else
                    myQE.FinalPriceQE()
                End If

            Else
                If geoFlag Then
                    AllParts.SetPrice(myQE.PriceOnlyPower(), "14")
                Else
                    AllParts.SetPrice(myQE.FinalPriceQE, "14")
                End If
            End If
            QECode = QECode & GetDirectCode("Avviso_Qe_14", _psection, "QE", 1, , -1, , False)
        End If

        If xActivateFields("bQECaviPotSiSpazio") Then
            If xActivateFields("bManPriceQE") Then
                AllParts.SetPrice(myQE.manualPrice, "15")
                If geoFlag Then
                    myQE.PriceOnlyPower()
                Else
                    myQE.FinalPriceQE()
                End If
            Else
                If geoFlag Then
                    AllParts.SetPrice(myQE.PriceOnlyPower(), "15")
                Else
                    AllParts.SetPrice(myQE.FinalPriceQE, "15")
                End If
            End If
            QECode = QECode & GetDirectCode("Avviso_Qe_15", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bQECaviPotControllo") Then
            If xActivateFields("bManPriceQE") Then
                AllParts.SetPrice(myQE.manualPrice, "16")
                myQE.FinalPriceQE()
            Else
                AllParts.SetPrice(myQE.FinalPriceQE, "16")
            End If
            QECode = QECode & GetDirectCode("Avviso_Qe_16", _psection, "QE", 1, , -1, , False)
        End If
        If xActivateFields("bQESoloPot") Then
            If xActivateFields("bManPriceQE") Then
                AllParts.SetPrice(myQE.manualPrice, "23")
                myQE.PriceOnlyPower()
            Else
                AllParts.SetPrice(myQE.PriceOnlyPower, "23")
            End If
            QECode = QECode & GetDirectCode("Avviso_Qe_23", _psection, "QE", 1, , -1, , False)
        End If
        ' ControllerCode must come last because it counts the I/O the blocks above added to myQE.
        ' Its codes are appended to QECode.
        QECode = QECode & ControllerCode(QECode & _stringone)
    End Function

    ''' <summary>
    ''' Picks a reference section, counts the active I/O and adds a controller frame sized by the
    ''' total. For the two controller families it then adds the controller and any expansion lines;
    ''' for any other setup only the frame line is returned.
    ''' </summary>
    Function ControllerCode(ByVal _finalString As String) As String
        ControllerCode = String.Empty
        Dim secReferenceQe As xSection
        ' The first section flagged ElectricalPanel ends the search. Without one, the last section
        ' on unit One with lastSE set is used. If no section matches, secReferenceQe is Nothing
        ' when it is passed on.
        For Each sez As xSection In UTA
            If sez.ElectricalPanel Then
                secReferenceQe = sez
                Exit For
            ElseIf sez.UN = manageUnit.One And sez.lastSE Then
                secReferenceQe = sez
            End If
        Next
        Dim nDO As Integer = 0
        Dim nDI As Integer = 0
        Dim nAO As Integer = 0
        Dim nAI As Integer = 0
        Dim bFound As Boolean = False
        Dim nIO As Integer = 0
        Dim nIOOrig As Integer = 0
        ' ControlListIO runs before the four lists are counted, so the counts reflect the lists as
        ' that call leaves them.
        myQE.ControlListIO()
        nAO = myQE.activeListAO.Count
        nAI = myQE.activeListAI.Count
        nDO = myQE.activeListDO.Count
        nDI = myQE.activeListDI.Count
        ' The frame total is the four counts plus 3. For example, 2 AO, 3 AI, 4 DO and 5 DI give
        ' 17, which falls in the <=28 case and adds "frame 3". Five or fewer signals (total <=8)
        ' give "frame 1".
        nIO = nAO + nAI + nDO + nDI + 3
        ' The kit adds 1 DI, 1 AI, 4 DO and 1 AO to the per-type counts used by the limit checks
        ' below. nIO is already fixed at this point, so these additions do not change the frame.
        If xActivateFields("bAhuKit") Then
            nDI = nDI + 1
            nAI = nAI + 1
            nDO = nDO + 4
            nAO = nAO + 1
        End If
        Select Case nIO
            Case Is <= 8
                ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "QE", 1, "frame 1", -1, , True)
            Case Is <= 16
                ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "QE", 1, "frame 2", -1, , True)
            Case Is <= 28
                ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "QE", 1, "frame 3", -1, , True)
            Case Is <= 43
                ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "QE", 1, "frame 4", -1, , True)
            Case Else
                ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "QE", 1, "frame 5", -1, , True)
        End Select
        If xActivateFields("bCarelPco5") Then
            ' Up to 18 DO, 6 AO, 18 DI and 10 analogue inputs need no expansion. Above any of
            ' these limits one expansion is added, above 22/7/22/14 two, and above 26/8/26/18 the
            ' setup is out of range. For example, 20 DO gives one expansion and 24 DO gives two.
            ' 27 DO sets bNumbIOoutOfRange and returns only the frame line, without the controller
            ' line and without setting valid.
            If nDO > 18 Or nAO > 6 Or nDI > 18 Or nIOOrig + nAI > 10 Then
                Dim nEspansioni As Integer = 1
                ' The out-of-range flag is cleared only once a base limit is exceeded; within the
                ' base limits it keeps its earlier value.
                xActivateFields("bNumbIOoutOfRange") = False
                If nDO > 22 Or nAO > 7 Or nDI > 22 Or nIOOrig + nAI > 14 Then
                    nEspansioni = nEspansioni + 1
                    If nDO > 26 Or nAO > 8 Or nDI > 26 Or nIOOrig + nAI > 18 Then
                        xActivateFields("bNumbIOoutOfRange") = True
                        Return ControllerCode
                    End If
                End If
                myQE.AddAccessories("n^" & nEspansioni & " scheda/e di espansione pCOE")
                ' nEspansioni is the quantity of the expansion line. The controller line below is
                ' added whether or not expansions were needed.
                ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "TermContrSche", nEspansioni, "pCOe", 0, "diverso", False, "voltID")
            End If
            ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "TermContrSche", 1, "pCO5+", 0, "diverso", False, "voltID")

            valid = True
        ElseIf xActivateFields("bSauterRDT") Then
            'CONTROLLO NUMERO pccode
            If nDO > 11 Or nAO > 6 Or nDI > 11 Or nIOOrig + nAI > 10 Then
                ' Above 11 DO, 6 AO, 11 DI or 10 analogue inputs, criticalError and a message in
                ' the selected language are set, with English for any other language. The
                ' controller line is still added and valid is still set.
                criticalError = True
                Select Case SistemaAircalc.idLanguage
                    Case LanguageSelection.Italiano  'Italian
                        criticalErrorString = "Troppi segnali in/out. Cambiare marca regolazione o diminuire/cambiare modo di regolare i componenti."
                    Case LanguageSelection.French  'French
                        criticalErrorString = "Trop de signaux d'E/S. Changer de marque de régulation ou réduire/modifier le mode de régulation des composants."
                    Case Else   'English
                        criticalErrorString = "Too many I/O signals. Change the control brand or reduce/change the component control mode."
                End Select
            End If
            valid = True
            ControllerCode = ControllerCode & GetDirectCode("", secReferenceQe, "TermContrSche", 1, "P34-RDT940F902", 0, "diverso", False, "voltID")
        Else
            ' Any other controller setup returns only the frame line and leaves valid untouched.
            Return ControllerCode
        End If
    End Function
End Class
