' Chooses the temperature, humidity, VOC and CO2 probes for one section and records each choice in
' three ways: a GetDirectCode text fragment appended to the returned string, analog-input and
' accessory entries on myQE, and a numbered Actuator attached to the entry at index Me.PID.Count -
' 1. What gets placed depends on boolean flags read through xActivateFields, on the section's
' firstSE, lastSE, UN and name, on doubleFlowUta, and on per-component air types looked up with
' O.GetValue. The steps run in a fixed order: component scan, first/last-section branches, damper
' pass, then the both-first-and-last block. The counters numbSondaQ, numbSondaT and numbSondaH are
' never reset here, so numbering continues across calls.
Imports System.Windows.Forms
Imports System.Math
Imports SELLENIX.GlobalStuff
Imports SELLENIX.M
Imports SELLENIX.C
Imports SELLENIX.Z


Partial Public Class MyMSR

#Region "ProbeCode"

    ''' <summary>
    ''' Returns the GetDirectCode text of every probe placed for _pSection, in placement order, or
    ''' an empty string when no flag selects a probe. Nothing here checks whether a section was
    ''' already processed. Calling it twice for the same section therefore registers every probe, IO
    ''' entry and accessory a second time, and the actuators get new numbers.
    ''' </summary>
    Public Function ProbeCode(_pSection As xSection) As String
        Dim msg As String = String.Empty
        ' Holds only the description of the probe currently being placed and is overwritten before
        ' each GetDirectCode call, so it carries nothing from one probe to the next.
        Dim elencoSonde As String = String.Empty
        ' One variable is reused for every probe. Each branch takes a new Actuator before
        ' configuring it, so one probe's settings are never written into an object already passed
        ' to AddActuator.
        Dim newActuator As Actuator

        ' Set to True when a combined ambient temperature and humidity probe is placed by one of
        ' the first/last-section branches. It is read only by the damper pass, which it switches
        ' off, so no damper can then add another combined ambient probe in the same call. The
        ' assignments in the both-first-and-last block run after the damper pass and do not affect
        ' it.
        Dim bUTAsonda1 As Boolean = False

        ' The component scan runs only when doubleFlowUta is False. Otherwise VOC and CO2 probes
        ' can come only from the unit-Two first-section branch and from the both-first-and-last
        ' block.
        If Not doubleFlowUta Then
            '----------------------------
            '           SONDE
            '----------------------------
            For Each s() As String In _pSection.components
                ' Each component entry is a string array with at least two elements. Element 0 is
                ' the text tested for "amper" and element 1 is the position used to build the
                ' lookup key.
                Dim Key As String = s(0)
                Dim Pos As String = s(1)
                ' The local PID string shadows the class member of the same name, which is why
                ' every attachment inside this loop is written Me.PID. The key is built from the
                ' position; for example, Pos "4" gives "SC4.pid". The value read back forms part
                ' of the next key.
                Dim PID As String = O.GetValue("SC" & Pos & ".pid")

                ' String.Contains compares ordinally and case-sensitively, so "Damper" and
                ' "damper" both match and "DAMPER" does not.
                Dim bRAP As Boolean = Key.Contains("amper")
                ' sType stays a string and is compared with the texts "5" and "2" below. A value
                ' such as "05" or " 5" matches neither test, and the component is skipped.
                Dim sType As String = O.GetValue("OP" & PID & ".OUT.airtyp")

                ' Created before the type tests. If the component matches neither test, this
                ' instance is never attached and is replaced on the next iteration.
                newActuator = New Actuator
                ' Requires both the "amper" key and air type "5". A component with type "5" but
                ' another key falls through to the "2" test, fails it, and the loop moves on to
                ' the next component.
                If bRAP AndAlso sType = "5" Then 'Sonda Voc + Co2
                    ' The duct VOC+CO2 pair is tried first, then the ambient pair, and otherwise
                    ' VOC and CO2 are chosen separately. Example: with bVocCanale and bCo2Ambiente
                    ' set and the others clear, neither pair matches, so a duct VOC probe and then
                    ' an ambient CO2 probe are placed and numbSondaQ rises by 2. With
                    ' bVocAmbiente, bVocCanale and bCo2Canale all set, the duct pair wins and the
                    ' ambient VOC flag is ignored.
                    If xActivateFields("bVocCanale") And xActivateFields("bCo2Canale") Then
                        elencoSonde = "Sonda Voc+CO2 a canale"
                        ' Each probe's text is appended to msg before its IO and accessory entries
                        ' are registered. The returned string therefore lists probes in the same
                        ' order as the actuators added to Me.PID.
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                        myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                        myQE.AddAccessories("Sonda VOC+CO2 mod. DB-KLQ-CO2 (da rappresentare come unica sonda)")

                        ' The counter is a member shared by every call and is incremented before
                        ' use, so the actuator gets the new value. A counter at 0 gives the first
                        ' Q probe the number 1, and Q probes placed in later calls continue from
                        ' there.
                        numbSondaQ += 1 'incrementa conteggio sonda Q
                        newActuator.ActuatorSetType("SondaVoc+Co2Canale")
                        newActuator.ActuatorSetNumber(numbSondaQ)
                        ' Every probe placed for a type-"5" component uses position -3. The
                        ' type-"2" block below builds the same kinds of probe with position 3.
                        newActuator.ActuatorSetPositionOnCO(-3) 'Alla mandata di canale

                        ' The actuator carries its own IO labels, passed separately from the myQE
                        ' entries above. Changing a label on one side does not change the other.
                        newActuator.AddActiveIO("Sonda Co2 da Canale")
                        newActuator.AddActiveIO("Sonda VOC da Canale")

                        ' Me.PID must hold at least one entry here, since the index Count - 1
                        ' would otherwise be -1. All probes of one call go to that same entry.
                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                        newActuator = New Actuator
                    ElseIf xActivateFields("bVocAmbiente") And xActivateFields("bCo2Ambiente") Then
                        ' Reached only when bVocCanale and bCo2Canale are not both set. Both
                        ' ambient flags are then needed for the single combined probe.
                        elencoSonde = "Sonda Voc+CO2 in ambiente"
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                        myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                        myQE.AddAccessories("Sonda VOC+CO2 mod. DPWQ502000 (da rappresentare come unica sonda, alimenta dal trasformatore 24 Vac)")

                        numbSondaQ += 1 'incrementa conteggio sonda Q
                        newActuator.ActuatorSetType("SondaVoc+Co2Ambiente")
                        newActuator.ActuatorSetNumber(numbSondaQ)
                        newActuator.ActuatorSetPositionOnCO(-3) 'Alla mandata di canale

                        newActuator.AddActiveIO("Sonda Co2 da Ambiente")
                        newActuator.AddActiveIO("Sonda VOC da Ambiente")

                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                        newActuator = New Actuator
                    Else
                        ' Reached only when neither pair matched. Ambient VOC is preferred over
                        ' duct VOC, and the CO2 choice that follows is a separate If, so this path
                        ' can place zero, one or two Q probes.
                        If xActivateFields("bVocAmbiente") Then
                            elencoSonde = "Sonda Voc in ambiente"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                            myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaVocAmbiente")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(-3) 'Alla mandata di canale

                            newActuator.AddActiveIO("Sonda VOC da Ambiente")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            ' A new instance is taken right after attaching, because the
                            ' independent CO2 test below may place a second probe in the same
                            ' pass. That probe must not reuse the object just attached.
                            newActuator = New Actuator
                        ElseIf xActivateFields("bVocCanale") Then
                            elencoSonde = "Sonda Voc a canale"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                            myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaVocCanale")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(-3) 'Alla mandata di canale

                            newActuator.AddActiveIO("Sonda VOC da Canale")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            newActuator = New Actuator
                        End If

                        ' Independent of the VOC choice above, with ambient CO2 preferred over
                        ' duct CO2. Example: bVocAmbiente and bCo2Canale set give two probes,
                        ' ambient VOC then duct CO2, numbered consecutively from numbSondaQ.
                        If xActivateFields("bCo2Ambiente") Then
                            elencoSonde = "Sonda CO2 in ambiente"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                            myQE.AddAccessories("Sonda CO2+temperatura da ambiente mod. TCO2A-D-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema che la lunghezza massima del cablaggio è di 30 mt.)")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaCo2Ambiente")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(-3) 'Alla mandata di canale

                            newActuator.AddActiveIO("Sonda Co2 da Ambiente")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            newActuator = New Actuator
                        ElseIf xActivateFields("bCo2Canale") Then
                            elencoSonde = "Sonda CO2 a canale"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                            myQE.AddAccessories("Sonda CO2 da canale mod. TCV0106")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaCo2Canale")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(-3) 'Alla mandata di canale

                            newActuator.AddActiveIO("Sonda Co2 da Canale")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            newActuator = New Actuator
                        End If
                    End If

                    ' The first component that passes the type-"5" test ends the scan, even if
                    ' none of its flags placed a probe. Later components are not examined, so this
                    ' loop places at most one group of VOC/CO2 probes per call.
                    Exit For
                End If

                ' This test does not look at the key, so any component whose air type reads "2"
                ' qualifies. A damper with type "5" never reaches it, because it has already left
                ' the loop above.
                If sType = "2" Then 'Il sensore Voc + CO2 è impostato tramite il wizard, nella scheda di automazione(amp) come comp. UTA
                    If xActivateFields("bVocCanale") And xActivateFields("bCo2Canale") Then
                        elencoSonde = "Sonda Voc+CO2 a canale"
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                        myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                        myQE.AddAccessories("Sonda VOC+CO2 mod. DB-KLQ-CO2 (da rappresentare come unica sonda)")

                        numbSondaQ += 1 'incrementa conteggio sonda Q
                        newActuator.ActuatorSetType("SondaVoc+Co2Canale")
                        newActuator.ActuatorSetNumber(numbSondaQ)
                        ' Position 3 here, against -3 in the type-"5" block. The flag logic and
                        ' the counter handling are the same.
                        newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale

                        newActuator.AddActiveIO("Sonda Co2 da Canale")
                        newActuator.AddActiveIO("Sonda VOC da Canale")

                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                        newActuator = New Actuator
                    ElseIf xActivateFields("bVocAmbiente") And xActivateFields("bCo2Ambiente") Then
                        elencoSonde = "Sonda Voc+CO2 in ambiente"
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                        myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                        ' The ambient pair here registers a different accessory text from the
                        ' ambient pair of the type-"5" block.
                        myQE.AddAccessories("Sonda VOC+CO2 mod. DB-RLQ-CO2 (da rappresentare come unica sonda)")

                        numbSondaQ += 1 'incrementa conteggio sonda Q
                        newActuator.ActuatorSetType("SondaVoc+Co2Ambiente")
                        newActuator.ActuatorSetNumber(numbSondaQ)
                        newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale

                        newActuator.AddActiveIO("Sonda Co2 in Ambiente")
                        newActuator.AddActiveIO("Sonda VOC da Ambiente")

                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                        newActuator = New Actuator
                    Else
                        ' The same separate VOC-then-CO2 choice as in the type-"5" block, with
                        ' each probe numbered from numbSondaQ in the order placed.
                        If xActivateFields("bVocAmbiente") Then
                            elencoSonde = "Sonda Voc in ambiente"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                            myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaVocAmbiente")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale

                            newActuator.AddActiveIO("Sonda VOC da Ambiente")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            newActuator = New Actuator
                        ElseIf xActivateFields("bVocCanale") Then
                            elencoSonde = "Sonda Voc a canale"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                            myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaVocCanale")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale

                            newActuator.AddActiveIO("Sonda VOC da Canale")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            newActuator = New Actuator
                        End If

                        If xActivateFields("bCo2Ambiente") Then
                            elencoSonde = "Sonda CO2 in ambiente"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                            myQE.AddAccessories("Sonda CO2+temperatura da ambiente mod. TCO2A-D-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema che la lunghezza massima del cablaggio è di 30 mt.)")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaCo2Ambiente")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale

                            newActuator.AddActiveIO("Sonda Co2 in Ambiente")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            newActuator = New Actuator
                        ElseIf xActivateFields("bCo2Canale") Then
                            elencoSonde = "Sonda CO2 a canale"
                            msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                            myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                            myQE.AddAccessories("Sonda CO2 da canale mod. TCV0106")

                            numbSondaQ += 1 'incrementa conteggio sonda Q
                            newActuator.ActuatorSetType("SondaCo2Canale")
                            newActuator.ActuatorSetNumber(numbSondaQ)
                            newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale

                            newActuator.AddActiveIO("Sonda Co2 da Canale")

                            Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            newActuator = New Actuator
                        End If
                    End If

                    ' As above, the first type-"2" component ends the scan. A type-"5" damper
                    ' later in the list is then never considered.
                    Exit For
                End If
            Next


        End If


        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        If _pSection.firstSE And _pSection.UN = manageUnit.One Then
            'Prima sezione di PTD (UTA a 2 estrazioni) (UTA a 1 estrazione??)
            'Sonda di temperatura & umidità in apporto
            If xActivateFields("bSondaTempAEfilo") Then
                ' First section on unit One. Outdoor temperature uses the wire probe when both the
                ' wire and duct flags are set. A section that is both first and last with UN One
                ' comes here, not to the lastSE branch, because the ElseIf chain tests firstSE
                ' first. Such a section may also add probes in the block at the end.
                elencoSonde = "Sonda temperatura a filo"
                ' This call and the cabling line after it are the only ones in the method that
                ' pass False as the eighth argument. The wire outdoor probe is also the only probe
                ' that adds a separate cabling text to msg.
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", False, "value")
                msg &= GetDirectCode("", _pSection, "CablMont", 1, "Cablaggio sonda NTC a filo", -1, "", False, "value")
                myQE.AddActiveIO("AI", "Sonda Temperatura Esterna")

                newActuator = New Actuator
                ' All temperature probes share numbSondaT across branches and calls, so this
                ' outdoor probe's number depends on how many T probes were placed before it.
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTfilo")
                newActuator.ActuatorSetNumber(numbSondaT)
                ' Outdoor probes in this branch are placed at position -3 and set explicitly on
                ' unit One.
                newActuator.ActuatorSetPositionOnCO(-3) 'prima della sezione di batteria, quando a 2 estrazioni
                newActuator.ActuatorSetUN(manageUnit.One)

                newActuator.AddActiveIO("Sonda Temperatura Esterna")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                newActuator = New Actuator
            ElseIf xActivateFields("bSondaTempAEcanale") Then
                elencoSonde = "Sonda temperatura a canale"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Temperatura Esterna")

                newActuator = New Actuator
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTcanale")
                newActuator.ActuatorSetNumber(numbSondaT)
                newActuator.ActuatorSetPositionOnCO(-3) 'prima della sezione di batteria, quando a 2 estrazioni
                newActuator.ActuatorSetUN(manageUnit.One)

                newActuator.AddActiveIO("Sonda Temperatura Esterna")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            End If

            ' Outdoor humidity is a separate If, so it is placed whether or not a temperature
            ' probe was chosen above.
            If xActivateFields("bSondaHumAEcanale") Then
                'Sonda umidità a canale PTD :: c'è solo una sonda UR
                elencoSonde = "Sonda umidità a canale 4-20mA"
                ' With bSauter set, the whole description is replaced by "a canale 0-10V".
                ' GetDirectCode then receives that shorter text instead of the 4-20mA one.
                If xActivateFields("bSauter") Then elencoSonde = "a canale 0-10V"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Umidità Relativa Esterna")

                newActuator = New Actuator
                numbSondaH += 1 'incrementa conteggio sonda H
                newActuator.ActuatorSetType("SondaHcanale")
                newActuator.ActuatorSetNumber(numbSondaH)
                newActuator.ActuatorSetPositionOnCO(-3) 'prima della sezione di batteria, quando a 2 estrazioni
                newActuator.ActuatorSetUN(manageUnit.One)
                newActuator.AddActiveIO("Sonda Umidità Relativa Esterna")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            End If

            ' Ambient and return probes are added in this branch only when doubleFlowUta is False.
            If Not doubleFlowUta Then
                ' Combined ambient probe: both counters rise, and one actuator carries both
                ' numbers, Number from T and Number2 from H. Example: T at 2 and H at 1 beforehand
                ' give Number 3 and Number2 2. Setting bUTAsonda1 turns off the damper pass later
                ' in this call.
                If xActivateFields("bSondaHumTempAmb") Then
                    elencoSonde = "Sonda temperatura ed umidità in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    bUTAsonda1 = True
                    myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ambiente/Ripresa")
                    myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                    myQE.AddAccessories("Sonda temperatura+umidità da ambiente/ripresa mod. TTUA-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema: lunghezza massima cablaggio 30 mt.)")

                    newActuator = New Actuator
                    numbSondaH += 1 'incrementa conteggio sonda H
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTHambiente")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetNumber2(numbSondaH)
                    newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale
                    newActuator.ActuatorSetUN(manageUnit.One)
                    newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")
                    newActuator.AddActiveIO("Sonda Umidità Relativa Ambiente/Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                ElseIf xActivateFields("bSondaHumARcanale") Or xActivateFields("bNotHumAR") Then
                    If xActivateFields("bSondaTempARfilo") Then
                        elencoSonde = "Sonda temperatura a filo"
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                        newActuator = New Actuator
                        numbSondaT += 1 'incrementa conteggio sonda T
                        newActuator.ActuatorSetType("SondaTfilo")
                        newActuator.ActuatorSetNumber(numbSondaT)
                        ' The return probes in this path do not call ActuatorSetUN, unlike the
                        ' outdoor and ambient probes of the same branch.
                        newActuator.ActuatorSetPositionOnCO(3) 'Raccorciare
                        newActuator.AddActiveIO("Sonda Temperatura Ripresa")

                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                        'mandata
                    ElseIf xActivateFields("bSondaTempARcanale") Then
                        elencoSonde = "Sonda temperatura a canale"
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                        newActuator = New Actuator
                        numbSondaT += 1 'incrementa conteggio sonda T
                        newActuator.ActuatorSetType("SondaTcanale")
                        newActuator.ActuatorSetNumber(numbSondaT)
                        newActuator.ActuatorSetPositionOnCO(3) 'Raccorciare 'prima della sezione di batteria, quando a 2 estrazioni
                        newActuator.AddActiveIO("Sonda Temperatura Ripresa")

                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                        'puntuale di canale
                    ElseIf xActivateFields("bSondaTempARambiente") Then
                        elencoSonde = "Sonda temperatura in ambiente"
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                        newActuator = New Actuator
                        numbSondaT += 1 'incrementa conteggio sonda T
                        newActuator.ActuatorSetType("SondaTambiente")
                        newActuator.ActuatorSetNumber(numbSondaT)
                        newActuator.ActuatorSetPositionOnCO(3) 'Raccorciare 'prima della sezione di batteria, quando a 2 estrazioni
                        newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")

                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                    End If
                    'mandata

                    If xActivateFields("bSondaHumARcanale") Then
                        'Sonda umidità a canale PTD :: c'è solo una sonda UR
                        elencoSonde = "Sonda umidità a canale 4-20mA"
                        ' The same bSauter text substitution as for the outdoor humidity probe.
                        If xActivateFields("bSauter") Then elencoSonde = "a canale 0-10V"
                        msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                        myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ripresa")

                        newActuator = New Actuator
                        numbSondaH += 1 'incrementa conteggio sonda H
                        newActuator.ActuatorSetType("SondaHcanale")
                        newActuator.ActuatorSetNumber(numbSondaH)
                        newActuator.ActuatorSetPositionOnCO(3) 'Raccorciare 'prima della sezione di batteria, quando a 2 estrazioni
                        newActuator.AddActiveIO("Sonda Umidità Relativa Ripresa")

                        Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                    End If
                End If
            End If

        ElseIf _pSection.lastSE And _pSection.UN = manageUnit.One Then
            'Ultima sezione di PTD:  chiede comunque la sonda sulla Mandata
            'PTD: la preparo con la ventola di mandata all'interno della prima sez di PTD. Possibilmente subito dopo i filtri
            If xActivateFields("bSondaTempAMfilo") Then
                ' Last section on unit One, reached only when the section is not also first.
                ' Supply temperature prefers the wire probe, placed at position 1, over the duct
                ' probe at position 3.
                elencoSonde = "Sonda temperatura a filo"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Temperatura Mandata")
                newActuator = New Actuator
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTfilo")
                newActuator.ActuatorSetNumber(numbSondaT)
                newActuator.ActuatorSetPositionOnCO(1) 'La raccordi all'interno della 1#PTD 
                newActuator.ActuatorSetUN(manageUnit.One)

                newActuator.AddActiveIO("Sonda Temperatura Mandata")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            ElseIf xActivateFields("bSondaTempAMcanale") Then
                elencoSonde = "Sonda temperatura a canale"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Temperatura Mandata")
                newActuator = New Actuator
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTcanale")
                newActuator.ActuatorSetNumber(numbSondaT)
                newActuator.ActuatorSetPositionOnCO(3) 'prima della sezione di batteria, quando a 2 estrazioni
                newActuator.ActuatorSetUN(manageUnit.One)

                newActuator.AddActiveIO("Sonda Temperatura Mandata")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            End If

            'Sonda temperatura & umidità in mandata (la stessa PTD ventole)
            If xActivateFields("bSondaHumAMcanale") Then
                ' Supply humidity is independent of the supply temperature choice, and bSauter
                ' swaps the description as elsewhere.
                elencoSonde = "Sonda umidità a canale 4-20mA"
                If xActivateFields("bSauter") Then elencoSonde = "a canale 0-10V"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Umidità Relativa Mandata")

                newActuator = New Actuator
                numbSondaH += 1 'incrementa conteggio sonda H
                newActuator.ActuatorSetType("SondaHcanale")
                newActuator.ActuatorSetNumber(numbSondaH)
                newActuator.ActuatorSetPositionOnCO(3) 'prima della sezione di batteria, quando a 2 estrazioni 'Raccordo verso la ventola di mandata: la ventola viene disegnata all'interno delle prime PTD
                newActuator.ActuatorSetUN(manageUnit.One)
                newActuator.AddActiveIO("Sonda Umidità Relativa Mandata")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            End If

            ' The combined ambient probe here depends on the pair bSiSondaHumAmbiente and
            ' bSondaTempAmbiente, not on bSondaHumTempAmb as in the first-section branches. It
            ' also sets bUTAsonda1, which skips the damper pass.
            If xActivateFields("bSiSondaHumAmbiente") And xActivateFields("bSondaTempAmbiente") Then
                elencoSonde = "Sonda temperatura ed umidità in ambiente"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                bUTAsonda1 = True
                myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ambiente/Ripresa")
                myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                myQE.AddAccessories("Sonda temperatura+umidità da ambiente/ripresa mod. TTUA-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema: lunghezza massima cablaggio 30 mt.)")

                newActuator = New Actuator
                numbSondaH += 1 'incrementa conteggio sonda H
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTHambiente")
                newActuator.ActuatorSetNumber(numbSondaT)
                newActuator.ActuatorSetNumber2(numbSondaH)
                newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale
                newActuator.ActuatorSetUN(manageUnit.One)
                newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")
                newActuator.AddActiveIO("Sonda Umidità Relativa Ambiente/Ripresa")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)

            ElseIf xActivateFields("bSondaTempAmbiente") Then
                ' Fallback when only the ambient temperature flag is set. bSiSondaHumAmbiente
                ' alone places nothing in this branch.
                elencoSonde = "Sonda temperatura in ambiente"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                newActuator = New Actuator
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTambiente")
                newActuator.ActuatorSetNumber(numbSondaT)
                newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale
                newActuator.ActuatorSetUN(manageUnit.One)
                newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)

            End If


        ElseIf _pSection.firstSE And _pSection.UN = manageUnit.Two Then
            'Prima sezione di PTD(UTA a 2 Unita di estrazione)
            If xActivateFields("bSondaHumTempAmb") Then
                ' First section on unit Two: either one combined ambient probe at -3, or the
                ' return probes in the Else. The two are exclusive here. The VOC/CO2 group that
                ' follows is different: its flags are checked in every case.
                elencoSonde = "Sonda temperatura ed umidità in ambiente"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                bUTAsonda1 = True
                myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ambiente/Ripresa")
                myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                myQE.AddAccessories("Sonda temperatura+umidità da ambiente/ripresa mod. TTUA-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema: lunghezza massima cablaggio 30 mt.)")

                newActuator = New Actuator
                numbSondaH += 1 'incrementa conteggio sonda H
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTHambiente")
                newActuator.ActuatorSetNumber(numbSondaT)
                newActuator.ActuatorSetNumber2(numbSondaH)
                newActuator.ActuatorSetPositionOnCO(-3) 'Dopo l'ingresso di Aria esterna quando a 2 unità di estrazione
                newActuator.ActuatorSetUN(manageUnit.Two)
                newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")
                newActuator.AddActiveIO("Sonda Umidità Relativa Ambiente/Ripresa")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            Else
                'ripresa A2
                If xActivateFields("bSondaTempARfilo") Then
                    elencoSonde = "Sonda temperatura a filo"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTfilo")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    ' The wire return probe alone uses position -1, while the duct and ambient
                    ' return probes use -3.
                    newActuator.ActuatorSetPositionOnCO(-1) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Temperatura Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                    'mandata
                ElseIf xActivateFields("bSondaTempARcanale") Then
                    elencoSonde = "Sonda temperatura a canale"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTcanale")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(-3) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Temperatura Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                    'puntuale di canale
                ElseIf xActivateFields("bSondaTempARambiente") Then
                    elencoSonde = "Sonda temperatura in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTambiente")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(-3) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If

                ' Return humidity is a separate If inside the Else, so it is skipped whenever the
                ' combined ambient probe was placed.
                If xActivateFields("bSondaHumARcanale") Then
                    'Sonda umidità a canale PTD :: c'è solo una sonda UR
                    elencoSonde = "Sonda umidità a canale 4-20mA"
                    If xActivateFields("bSauter") Then elencoSonde = "a canale 0-10V"

                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ripresa")

                    newActuator = New Actuator
                    numbSondaH += 1 'incrementa conteggio sonda H
                    newActuator.ActuatorSetType("SondaHcanale")
                    newActuator.ActuatorSetNumber(numbSondaH)
                    newActuator.ActuatorSetPositionOnCO(-3) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Umidità Relativa Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If
            End If
            '-----------------------
            '#######################
            '-----------------------
            If xActivateFields("bVocCanale") And xActivateFields("bCo2Canale") Then
                ' Same VOC/CO2 precedence as in the component scan, but every probe goes to unit
                ' Two at position -3. When doubleFlowUta is False, the scan earlier in this call
                ' may already have placed VOC/CO2 probes. These come on top and are numbered on
                ' from numbSondaQ.
                elencoSonde = "Sonda Voc+CO2 a canale"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                myQE.AddAccessories("Sonda VOC+CO2 mod. DB-KLQ-CO2 (da rappresentare come unica sonda)")

                newActuator = New Actuator
                numbSondaQ += 1 'incrementa conteggio sonda Q
                newActuator.ActuatorSetType("SondaVoc+Co2Canale")
                newActuator.ActuatorSetNumber(numbSondaQ)
                newActuator.ActuatorSetPositionOnCO(-3) 'ingresso di (ad un'unita) o
                newActuator.ActuatorSetUN(manageUnit.Two)
                newActuator.AddActiveIO("Sonda Co2 da Canale")
                newActuator.AddActiveIO("Sonda VOC da Canale")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            ElseIf xActivateFields("bVocAmbiente") And xActivateFields("bCo2Ambiente") Then
                elencoSonde = "Sonda Voc+CO2 in ambiente"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                myQE.AddAccessories("Sonda VOC+CO2 mod. DB-RLQ-CO2 (da rappresentare come unica sonda)")

                newActuator = New Actuator
                numbSondaQ += 1 'incrementa conteggio sonda Q
                newActuator.ActuatorSetType("SondaVoc+Co2Ambiente")
                newActuator.ActuatorSetNumber(numbSondaQ)
                newActuator.ActuatorSetPositionOnCO(-3) 'ingresso di (ad un'unita) o
                newActuator.ActuatorSetUN(manageUnit.Two)
                newActuator.AddActiveIO("Sonda Co2 in Ambiente")
                newActuator.AddActiveIO("Sonda VOC in Ambiente")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            Else
                ' Reached only when neither pair matched. VOC and CO2 are then chosen separately,
                ' ambient before duct for each.
                If xActivateFields("bVocAmbiente") Then
                    elencoSonde = "Sonda Voc in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                    myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaVocAmbiente")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3) 'ingresso di (ad un'unita) o
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda VOC in Ambiente")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                ElseIf xActivateFields("bVocCanale") Then
                    elencoSonde = "Sonda Voc a canale"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                    myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaVocCanale")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3) 'ingresso di (ad un'unita) o
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda VOC da Canale")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If

                If xActivateFields("bCo2Ambiente") Then
                    elencoSonde = "Sonda CO2 in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                    myQE.AddAccessories("Sonda CO2+temperatura da ambiente mod. TCO2A-D-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema che la lunghezza massima del cablaggio è di 30 mt.)")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaCo2Ambiente")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3) 'ingresso di (ad un'unita) o
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Co2 in Ambiente")
                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                ElseIf xActivateFields("bCo2Canale") Then
                    elencoSonde = "Sonda CO2 a canale"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                    myQE.AddAccessories("Sonda CO2 da canale mod. TCV0106")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaCo2Canale")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3) 'ingresso di (ad un'unita) o
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Co2 da Canale")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If
            End If
        End If

        'damper a due unita PTDFC e PTDF/C chiamate qui e decise CO=0 perchè sezione di UTD(funzione ProbeCode non confacente)
        If Not bUTAsonda1 Then
            ' Damper pass. It runs only when no combined ambient probe was placed earlier in this
            ' call, the section contains a Damper, and doubleFlowUta is False.
            If _pSection.Contains("Damper") And Not doubleFlowUta Then
                ' Loops over indices 0 to Count - 1. With no components, nComp is -1 and the body
                ' never runs.
                Dim nComp As Integer = _pSection.components.Count - 1
                For i As Integer = 0 To nComp
                    ' This test uses exact equality with "Damper", not the substring test of the
                    ' component scan.
                    If _pSection.ComponentAt(i) = "Damper" Then
                        Dim pos As Integer = _pSection.NumberOfComponentAt(i)
                        ' Builds the same two-step key as the component scan, but from
                        ' NumberOfComponentAt(i) instead of s(1): first the "SC…pid" value, then
                        ' the "OP…OUT.airtyp" value. That value is compared with the number 5
                        ' rather than the string "5".
                        If O.GetValue("OP" & O.GetValue("SC" & CStr(pos) & ".pid") & ".OUT.airtyp") = 5 Then
                            ' bUTAsonda1 is not set inside this loop, so every type-5 damper adds
                            ' its own combined probe. Example: two such dampers, with T and H both
                            ' at 1 beforehand, give probes numbered 2/2 and 3/3.
                            If xActivateFields("bSondaHumTempAmb") Then
                                elencoSonde = "Sonda temperatura ed umidità in ambiente"
                                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                                myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ambiente/Ripresa")
                                myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                                myQE.AddAccessories("Sonda temperatura+umidità da ambiente/ripresa mod. TTUA-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema: lunghezza massima cablaggio 30 mt.)")

                                newActuator = New Actuator
                                numbSondaH += 1 'incrementa conteggio sonda H
                                numbSondaT += 1 'incrementa conteggio sonda T
                                newActuator.ActuatorSetType("SondaTHambiente")
                                newActuator.ActuatorSetNumber(numbSondaT)
                                newActuator.ActuatorSetNumber2(numbSondaH)
                                ' Placed at -3 on unit One, with Number from T and Number2 from H,
                                ' as in the other combined probes.
                                newActuator.ActuatorSetPositionOnCO(-3)

                                newActuator.ActuatorSetUN(manageUnit.One)

                                newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")
                                newActuator.AddActiveIO("Sonda Umidità Relativa Ambiente/Ripresa")

                                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' Block for a section that is both first and last. When UN is One or Two, one of the
        ' first-section branches above has already run for this section, and whatever this block
        ' places comes in addition.
        If _pSection.firstSE And _pSection.lastSE Then
            ' Listed names fall through the empty Case to the code after End Select. Any other
            ' name returns msg at once and skips all remaining probes.
            Select Case _pSection.name
                Case "PTD", "PTDF", "RT", "RTCF", "RTC"
                Case Else
                    Return msg
            End Select
            'UTD:: si presume che contenga la ventola di mandata e che sia attaccata
            'a valle della precedente sz di PTD o, nel caso di assenza di recupero termodinamico, a val delle eventuali batterie

            Dim trovatoMandata As Boolean = False
            ' trovata becomes True once the loop reaches the current section. trovatoMandata is
            ' set only for a section after it, so sections earlier in UTA never count.
            Dim trovata As Boolean = False

            ' Example: UTA holds sections numbered 1, 2 and 3, and the current one is 2. Section 1
            ' is ignored even if it is on unit One. If section 3 is on unit One, the search stops
            ' with trovatoMandata True and the supply and ambient probes below are skipped.
            For Each sect As xSection In UTA
                If sect.numberSection = _pSection.numberSection Then
                    trovata = True
                End If
                ' Relies on the enumeration order of UTA and on numberSection telling sections
                ' apart. A later section sharing the current number is passed over.
                If trovata And Not (sect.numberSection = _pSection.numberSection) And sect.UN = manageUnit.One Then
                    trovatoMandata = True
                    Exit For
                End If
            Next

            ' Supply and ambient probes are placed only when no later unit-One section exists. The
            ' ambient/return and VOC/CO2 groups after this If run either way.
            If Not trovatoMandata Then
                ' Wire supply probe at position 1 and duct supply probe at position 3, both on
                ' unit One.
                If xActivateFields("bSondaTempAMfilo") Then
                    elencoSonde = "Sonda temperatura a filo"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Mandata")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTfilo")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(1)
                    newActuator.ActuatorSetUN(manageUnit.One)
                    newActuator.AddActiveIO("Sonda Temperatura Mandata")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                ElseIf xActivateFields("bSondaTempAMcanale") Then
                    elencoSonde = "Sonda temperatura a canale"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Mandata")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTcanale")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(3)
                    newActuator.ActuatorSetUN(manageUnit.One)
                    newActuator.AddActiveIO("Sonda Temperatura Mandata")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If

                ' Supply humidity, independent of the temperature choice, with the same bSauter
                ' text swap.
                If xActivateFields("bSondaHumAMcanale") Then
                    elencoSonde = "Sonda umidità a canale 4-20mA"
                    If xActivateFields("bSauter") Then elencoSonde = "a canale 0-10V"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Umidità Relativa Mandata")

                    newActuator = New Actuator
                    numbSondaH += 1 'incrementa conteggio sonda H
                    newActuator.ActuatorSetType("SondaHcanale")
                    newActuator.ActuatorSetNumber(numbSondaH)
                    newActuator.ActuatorSetPositionOnCO(3) 'Raccordo verso la ventola di mandata: la ventola viene disegnata all'interno delle prime PTD
                    newActuator.ActuatorSetUN(manageUnit.One)
                    newActuator.AddActiveIO("Sonda Umidità Relativa Mandata")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If

                ' Unlike the other combined cases, this one adds two actuators: SondaHambiente
                ' numbered from H and SondaTambiente numbered from T, with each counter rising
                ' once. Example: H at 0 and T at 2 give an H probe numbered 1 and a T probe
                ' numbered 3. myQE still receives one accessory and two IO entries.
                If xActivateFields("bSiSondaHumAmbiente") And xActivateFields("bSondaTempAmbiente") Then
                    elencoSonde = "Sonda temperatura ed umidità in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    bUTAsonda1 = True
                    myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ambiente/Ripresa")
                    myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                    myQE.AddAccessories("Sonda temperatura+umidità da ambiente/ripresa mod. TTUA-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema: lunghezza massima cablaggio 30 mt.)")

                    newActuator = New Actuator
                    numbSondaH += 1 'incrementa conteggio sonda H
                    newActuator.ActuatorSetType("SondaHambiente")
                    newActuator.ActuatorSetNumber(numbSondaH)
                    newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale
                    newActuator.ActuatorSetUN(manageUnit.One)
                    newActuator.AddActiveIO("Sonda Umidità Relativa Ambiente/Ripresa")
                    newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)

                    ' Second actuator of the pair. It is a new instance, so the humidity actuator
                    ' just attached keeps its own type and number.
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTambiente")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(3) 'Alla ripresa di canale
                    newActuator.ActuatorSetUN(manageUnit.One)
                    newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                ElseIf xActivateFields("bSondaTempAmbiente") Then
                    elencoSonde = "Sonda temperatura in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTambiente")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(3) 'Set up dell'uscita recupero termodinamico a val(prima del naturale ingresso della Damper2Espulsione)
                    newActuator.ActuatorSetUN(manageUnit.One)
                    newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)

                End If
            End If

            'ex UTA2: Metto l'inoltro delle sonde dei parametri ambientali di ripresa prima del SED2Es
            If xActivateFields("bSondaHumTempAmb") Then
                ' Runs whether or not the supply group above ran. Suppose bSondaHumTempAmb and the
                ' bSiSondaHumAmbiente/bSondaTempAmbiente pair are both set and no later unit-One
                ' section was found. Then both ambient sets are placed: the two actuators above on
                ' unit One and this combined one on unit Two.
                elencoSonde = "Sonda temperatura ed umidità in ambiente"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                bUTAsonda1 = True
                myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ambiente/Ripresa")
                myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                myQE.AddAccessories("Sonda temperatura+umidità da ambiente/ripresa mod. TTUA-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema: lunghezza massima cablaggio 30 mt.)")

                newActuator = New Actuator
                numbSondaH += 1 'incrementa conteggio sonda H
                numbSondaT += 1 'incrementa conteggio sonda T
                newActuator.ActuatorSetType("SondaTHambiente")
                newActuator.ActuatorSetNumber(numbSondaT)
                newActuator.ActuatorSetNumber2(numbSondaH)
                newActuator.ActuatorSetPositionOnCO(-3) 'Alla ripresa di canale
                newActuator.ActuatorSetUN(manageUnit.Two)
                newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")
                newActuator.AddActiveIO("Sonda Umidità Relativa Ambiente/Ripresa")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            Else
                'ripresa A2
                If xActivateFields("bSondaTempARfilo") Then
                    ' Return probes on unit Two, at the same positions as in the unit-Two
                    ' first-section branch: -1 for the wire probe, -3 for duct and ambient.
                    elencoSonde = "Sonda temperatura a filo"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTfilo")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(-1) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Temperatura Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                    'mandata
                ElseIf xActivateFields("bSondaTempARcanale") Then
                    elencoSonde = "Sonda temperatura a canale"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura Ripresa")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTcanale")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(-3) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Temperatura Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                    'puntuale di canale
                ElseIf xActivateFields("bSondaTempARambiente") Then
                    elencoSonde = "Sonda temperatura in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Temperatura in Ambiente/Ripresa")
                    newActuator = New Actuator
                    numbSondaT += 1 'incrementa conteggio sonda T
                    newActuator.ActuatorSetType("SondaTambiente")
                    newActuator.ActuatorSetNumber(numbSondaT)
                    newActuator.ActuatorSetPositionOnCO(-3) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Temperatura in Ambiente/Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If

                ' Return humidity, skipped when the combined ambient probe was placed above.
                If xActivateFields("bSondaHumARcanale") Then
                    'Sonda umidità a canale PTD :: c'è solo una sonda UR
                    elencoSonde = "Sonda umidità a canale 4-20mA"
                    If xActivateFields("bSauter") Then elencoSonde = "a canale 0-10V"

                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Umidità Relativa Ripresa")

                    newActuator = New Actuator
                    numbSondaH += 1 'incrementa conteggio sonda H
                    newActuator.ActuatorSetType("SondaHcanale")
                    newActuator.ActuatorSetNumber(numbSondaH)
                    newActuator.ActuatorSetPositionOnCO(-3) '2 unità di estrazione: La raccoglie all'esterno del corpo dell'UTA
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Umidità Relativa Ripresa")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If
            End If

            ' VOC/CO2 group on unit Two at -3, with the usual precedence. It adds to any Q probes
            ' already placed in this call by the component scan or by the unit-Two first-section
            ' branch.
            If xActivateFields("bVocCanale") And xActivateFields("bCo2Canale") Then
                elencoSonde = "Sonda Voc+CO2 a canale"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                myQE.AddAccessories("Sonda VOC+CO2 mod. DB-KLQ-CO2 (da rappresentare come unica sonda)")

                newActuator = New Actuator
                numbSondaQ += 1 'incrementa conteggio sonda Q
                newActuator.ActuatorSetType("SondaVoc+Co2Canale")
                newActuator.ActuatorSetNumber(numbSondaQ)
                newActuator.ActuatorSetPositionOnCO(-3)
                newActuator.ActuatorSetUN(manageUnit.Two)
                newActuator.AddActiveIO("Sonda Co2 da Canale")
                newActuator.AddActiveIO("Sonda VOC da Canale")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            ElseIf xActivateFields("bVocAmbiente") And xActivateFields("bCo2Ambiente") Then
                elencoSonde = "Sonda Voc+CO2 in ambiente"
                msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                ' The ambient pair's accessory text here matches the one used in the type-"5" scan
                ' block, not the one in the unit-Two first-section branch.
                myQE.AddAccessories("Sonda VOC+CO2 mod. DPWQ502000 (da rappresentare come unica sonda, alimenta dal trasformatore 24 Vac)")

                newActuator = New Actuator
                numbSondaQ += 1 'incrementa conteggio sonda Q
                newActuator.ActuatorSetType("SondaVoc+Co2Ambiente")
                newActuator.ActuatorSetNumber(numbSondaQ)
                newActuator.ActuatorSetPositionOnCO(-3)
                newActuator.ActuatorSetUN(manageUnit.Two)
                newActuator.AddActiveIO("Sonda Co2 in Ambiente")
                newActuator.AddActiveIO("Sonda VOC in Ambiente")

                Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
            Else
                ' Separate VOC and CO2 choices, ambient before duct for each, as in the other
                ' groups.
                If xActivateFields("bVocAmbiente") Then
                    elencoSonde = "Sonda Voc in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda VOC in Ambiente")
                    myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaVocAmbiente")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3)
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda VOC in Ambiente")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                ElseIf xActivateFields("bVocCanale") Then
                    elencoSonde = "Sonda Voc a canale"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda VOC da Canale")
                    myQE.AddAccessories("Sonda VOC da canale mod. DB-KLQ")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaVocCanale")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3)
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda VOC da Canale")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If

                If xActivateFields("bCo2Ambiente") Then
                    elencoSonde = "Sonda CO2 in ambiente"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Co2 in Ambiente")
                    myQE.AddAccessories("Sonda CO2+temperatura da ambiente mod. TCO2A-D-NTC10-02 (Da rappresentare come unica sonda. Alimentata dal +Vdc del controllore. Indicare a schema che la lunghezza massima del cablaggio è di 30 mt.)")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaCo2Ambiente")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3)
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Co2 in Ambiente")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                ElseIf xActivateFields("bCo2Canale") Then
                    elencoSonde = "Sonda CO2 a canale"
                    msg &= GetDirectCode("", _pSection, "SondeTrasduttori", 1, elencoSonde, -1, "", True, "value")
                    myQE.AddActiveIO("AI", "Sonda Co2 da Canale")
                    myQE.AddAccessories("Sonda CO2 da canale mod. TCV0106")

                    newActuator = New Actuator
                    numbSondaQ += 1 'incrementa conteggio sonda Q
                    newActuator.ActuatorSetType("SondaCo2Canale")
                    newActuator.ActuatorSetNumber(numbSondaQ)
                    newActuator.ActuatorSetPositionOnCO(-3)
                    newActuator.ActuatorSetUN(manageUnit.Two)
                    newActuator.AddActiveIO("Sonda Co2 da Canale")

                    Me.PID.Item(Me.PID.Count - 1).AddActuator(newActuator)
                End If
            End If
        End If

        ' msg holds the fragments of every probe placed, in placement order, and is empty when
        ' none was placed.
        Return msg
    End Function

#End Region

End Class
