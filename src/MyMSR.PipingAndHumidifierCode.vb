' Builds text codes for a section's coil piping fittings and its humidifier, and records related
' electrical-panel data along the way. BatteryRaccTube picks a pair of tables from tabIdraulic by
' collector count and valve ways, finds the cell at the battery DN row and valve DN column, and
' turns the cell from each table into a code through GetDirectCode. HumCode scans the section's
' components to pick the humidifier kind. It then returns a code string and also registers panel
' features, printed elements, IO points, accessory notes, cable codes and actuators on myQE and on
' the last entry of PID. Each GetDirectCode result is appended in call order, so the order of
' steps sets the order of codes in the returned string.
Imports airCalcMacroWrapper
Imports System.Math
Imports DrakeUI.Framework

Partial Public Class MyMSR

    ''' <summary>
    ''' Returns two concatenated codes, first from DTB and then from DTBB, or an empty string when
    ''' the DN pair is not found in DTB.
    ''' </summary>
    Public Function BatteryRaccTube(_pSection As xSection, ByVal _nCollettori As Integer, ByVal _nWayValve As Integer, ByVal _DNBatteria As String, ByVal _DNValve As String) As String
        Dim cTempCode As String = String.Empty
        Dim cTempDirectCode As String = String.Empty
        Dim cTempDirectCodeB As String = String.Empty
        Dim DTB As DataTable
        Dim DTBB As DataTable

        ' Collector count 1 uses tables 0 to 3 and any other count uses tables 4 to 7. Within each
        ' group, 3 ways takes the first pair and 2 ways the second, so one collector with a 2-way
        ' valve reads tables 2 and 3. DTBB must share DTB's row order and column layout, because
        ' the row and column found in DTB are reused on it.
        If _nCollettori = 1 Then
            Select Case _nWayValve
                Case 3
                    DTB = tabIdraulic.Tables(0)
                    DTBB = tabIdraulic.Tables(1)
                Case 2
                    DTB = tabIdraulic.Tables(2)
                    DTBB = tabIdraulic.Tables(3)
            End Select
        Else
            Select Case _nWayValve
                Case 3
                    DTB = tabIdraulic.Tables(4)
                    DTBB = tabIdraulic.Tables(5)
                Case 2
                    DTB = tabIdraulic.Tables(6)
                    DTBB = tabIdraulic.Tables(7)
            End Select
        End If
        Dim cFoundRow As Integer = -1
        Dim cFoundCol As Integer = -1
        ' Column 0 holds the battery DN keys, and the first matching row wins.
        For n = 0 To DTB.Rows.Count - 1
            If DTB.Rows(n)(0) = _DNBatteria Then
                cFoundRow = n
                Exit For
            End If
        Next
        ' The search starts at 1 because column 0 is the key column. Valve DNs are matched against
        ' column headers.
        For n = 1 To DTB.Columns.Count - 1
            If DTB.Columns(n).ColumnName = _DNValve Then
                cFoundCol = n
                Exit For
            End If
        Next
        ' Both indices must be found. If either is missing, no GetDirectCode call is made and the
        ' empty string is returned.
        If cFoundRow <> -1 And cFoundCol <> -1 Then
            ' A cell text of "-1" marks a missing code, and a warning key is resolved in its place
            ' so the output still carries an entry.
            If DTB.Rows(cFoundRow)(cFoundCol).ToString <> "-1" Then
                cTempDirectCode = DTB.Rows(cFoundRow)(cFoundCol)
                cTempCode = GetDirectCode(cTempDirectCode, _pSection, "RaccTub", 1, "", -1, "", False, "value")
            Else
                cTempCode = GetDirectCode("AVVISO_codice_Mancante_raccMont", _pSection, "RaccTub", 1, "", -1, "", False, "value")
            End If
            ' The second table gets the same treatment with its own warning key, and its code is
            ' appended after the first.
            If DTBB.Rows(cFoundRow)(cFoundCol).ToString <> "-1" Then
                cTempDirectCodeB = DTBB.Rows(cFoundRow)(cFoundCol)
                cTempCode = cTempCode & GetDirectCode(cTempDirectCodeB, _pSection, "RaccTub", 1, "", -1, "", False, "value")
            Else
                cTempCode = cTempCode & GetDirectCode("AVVISO_codice_Mancante_racTub", _pSection, "RaccTub", 1, "", -1, "", False, "value")
            End If
        End If
        Return cTempCode
    End Function


    ''' <summary>
    ''' The last CDB, CWB or CHPH component in the list sets the branch and its index, and a CPUM
    ''' component supplies the pump index for CWB. If none is present, cElementName keeps the
    ''' section name, which normally matches no case, and an empty string is returned.
    ''' </summary>
    Public Function HumCode(_pSection As xSection) As String
        Dim cTempCode As String = String.Empty
        Dim cSectNumber As Integer = _pSection.numberSection
        Dim fPotenzaTotUmidificatore As Double = 0
        Dim fPotenzaTotUmidificatoreCDB As Double = 0
        Dim iVoltagUmid As Integer = 0
        Dim cElementName As String = _pSection.name
        Dim nComp As Integer = 0
        Dim nComp2 As Integer = 0
        Dim cCablaggioMont As String = String.Empty
        Dim cCablaggioMont2 As String = String.Empty
        ' If several humidifier components are present, later ones overwrite earlier ones.
        For n = 0 To _pSection.components.Count - 1
            Select Case _pSection.ComponentAt(n)

                Case "CDB", "CWB", "CHPH"
                    cElementName = _pSection.ComponentAt(n)
                    nComp = _pSection.NumberOfComponentAt(n)

                Case "CPUM"
                    nComp2 = _pSection.NumberOfComponentAt(n)

            End Select
        Next
        Select Case cElementName
            Case "CDB"
                ' The trimmed text is converted implicitly to Double and Integer, so these outputs
                ' must be numeric or the conversion throws.
                fPotenzaTotUmidificatoreCDB = O.GetValue("CO" & nComp & ".OUT.pow").ToString.Trim
                iVoltagUmid = O.GetValue("CO" & nComp & ".OUT.volt").ToString.Trim

                ' The voltage fallback is skipped only when fabid is "99".
                If O.GetValue("CO" & nComp & ".INP.fabid").ToString.Trim <> "99" Then 'se umidificatore non nero
                    If iVoltagUmid.ToString = "" Or iVoltagUmid.ToString = "0" Then
                        Dim cVoltid As String = O.GetValueF("CO" & nComp & ".OUT.voltid").ToString.Trim
                        ' Only ids longer than three characters are used; their last three
                        ' characters become the voltage, so "ABC230" gives 230.
                        If cVoltid.Length > 3 Then
                            iVoltagUmid = StringEx.Right(cVoltid, 3)
                        End If
                    End If

                End If


                Dim cTempElementoQe As String = "Umidificatore Elettrico"
                Dim cTempElementName As String = "-"
                Dim fTempPow As Double = 0
                Dim fTempVolt As Double = 0
                Dim cTempHz As String = String.Empty
                Dim iTempPhases As Integer = 0
                Dim fTempIam As Double = 0
                Dim cAccessoriesQE As String = String.Empty

                ' The client-cabling note is attached to the printed element whatever the power.
                If xActivateFields("bCablHumClient") = True Then
                    cAccessoriesQE = "Attenzione: SOLO CONTROLLO (potenza e cavi a cura del cliente)"
                End If

                ' Zero power keeps the defaults "-" and zeros for the printed element and emits
                ' the "Pred" digital input instead of the standard one.
                If fPotenzaTotUmidificatoreCDB <> 0 Then
                    ' The power is added to the panel box only for standard cabling or power-only
                    ' mode.
                    If xActivateFields("bCablHumStd") = True Or xActivateFields("bSoloPotenza") = True Then
                        myQE.AddBoxFeature(1, fPotenzaTotUmidificatoreCDB, 1, False)
                    End If
                    cTempElementName = O.GetValue("CO" & nComp & ".OUT.FAB.name") & " " & O.GetValue("CO" & nComp & ".OUT.name")
                    fTempPow = O.GetValue("CO" & nComp & ".OUT.pow")
                    fTempVolt = O.GetValue("CO" & nComp & ".OUT.volt")
                    cTempHz = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={GD.DES.fqrid}}")
                    iTempPhases = O.ExecuteString("{MI:LOOKUP;VoltPhase;tblEEVolt;VoltID={CO" & nComp & ".OUT.voltid}}")
                    fTempIam = O.GetValue("CO" & nComp & ".OUT.ian")

                    ' When the output current is zero, it is looked up from tblStmHum. The query
                    ' takes the first row whose DbfName starts with the model name up to its first
                    ' "+", with quotes doubled for the SQL literal. If no row matches, the current
                    ' stays 0.
                    If fTempIam = 0 Then
                        Dim cLookupName As String = O.GetValue("CO" & nComp & ".OUT.name").Split("+")(0)
                        Dim cQuery As String = "select top 1 DbfA from tblStmHum WHERE DbfName like '" & cLookupName.Replace("'", "''") & "%'"
                        Dim tbl As Object = O.Mkr.OpenRs(cQuery, True)

                        If tbl.EOF = True Then
                        Else
                            fTempIam = tbl.Fields("DbfA").value


                        End If

                    End If


                    cTempCode = cTempCode & GetDirectCode("Nr 1 Input Digitale AllHumE", _pSection, "IO", 1, "", -1, "", False, "value")
                    If xActivateFields("bCablHumClient") = True Then
                        myQE.AddActiveIO("DI", "Allarme Umidificatore Elettrico (predisposizione)")
                    Else
                        myQE.AddActiveIO("DI", "Allarme Umidificatore Elettrico")
                    End If

                Else
                    cTempCode = cTempCode & GetDirectCode("Nr 1 Input Digitale AllHumE Pred", _pSection, "IO", 1, "", -1, "", False, "value")
                    myQE.AddActiveIO("DI", "Allarme Umidificatore Elettrico (predisposizione)")
                End If


                ' The element is printed in both power cases.
                myQE.AddElementForPrint(cTempElementoQe, cTempElementName, 1, fTempPow, fTempVolt, cTempHz, iTempPhases, fTempIam, 0, "", "", "", 0, cAccessoriesQE)

                ' Only the first matching branch runs, so on/off takes precedence over modulating
                ' when both flags are set with the same cabling flag. Without bCablHumStd or
                ' bCablHumClient, no control output is added.
                If xActivateFields("bCDBOnOff") = True And xActivateFields("bCablHumStd") = True Then  ' MODIF 030321 altrimenti la cdb tiene conto anche quando ho il campo non visibile 
                    cTempCode = cTempCode & GetDirectCode("Nr 1 Output Digitale DB", _pSection, "IO", 1, "", -1, "", False, "value")
                    myQE.AddActiveIO("DO", "Consenso Umidificatore Elettrico")

                    If _pSection.un = 1 Then
                        myQE.AddNameElementsMand("gli umidificatori elettrici")
                    Else
                        myQE.AddNameElementsRip("gli umidificatori elettrici")
                    End If
                ElseIf xActivateFields("bCDBMod") = True And xActivateFields("bCablHumStd") = True Then  ' MODIF 030321 altrimenti la cdb tiene conto anche quando ho il campo non visibile 
                    cTempCode = cTempCode & GetDirectCode("Nr 1 Output Analogico DBMod", _pSection, "IO", 1, "", -1, "", False, "value")
                    myQE.AddActiveIO("AO", "Regolazione Umidificatore Elettrico")
                    myQE.AddAccessories("Per l'abilitazione dell'umidificatore utilizzare l'interblocco tra flusso mandata e consenso ventilatore mandata")

                ElseIf xActivateFields("bCDBOnOff") = True And xActivateFields("bCablHumClient") = True Then
                    cTempCode = cTempCode & GetDirectCode("Nr 1 Output Digitale DBPred", _pSection, "IO", 1, "", -1, "", False, "value")
                    myQE.AddActiveIO("DO", "Consenso Umidificatore Elettrico (predisposizione)")

                    If _pSection.un = 1 Then
                        myQE.AddNameElementsMand("gli umidificatori elettrici")
                    Else
                        myQE.AddNameElementsRip("gli umidificatori elettrici")
                    End If
                ElseIf xActivateFields("bCDBMod") = True And xActivateFields("bCablHumClient") = True Then
                    cTempCode = cTempCode & GetDirectCode("Nr 1 Output Analogico DBModPred", _pSection, "IO", 1, "", -1, "", False, "value")
                    myQE.AddActiveIO("AO", "Regolazione Umidificatore Elettrico (predisposizione)")
                    myQE.AddAccessories("Per l'abilitazione dell'umidificatore utilizzare l'interblocco tra flusso mandata e consenso ventilatore mandata")
                End If

                ' Only 400 and 230 produce cabling codes. Any other voltage leaves both strings
                ' empty, so nothing is added to cableSteamHum below.
                If iVoltagUmid = 400 Then
                    ' The run count is the panel distance divided by 160 and rounded up; a
                    ' distance of 350 gives 2.1875, so 3 runs. The connection group is always
                    ' counted once.
                    cCablaggioMont = GetDirectCode("", _pSection, "CablMont", Ceiling(FA_QE_Dist(_pSection.numberSection.ToString) / 160), "GR.CABL. UMI", fPotenzaTotUmidificatoreCDB, "hum400", 0, "voltID")
                    cCablaggioMont2 = GetDirectCode("", _pSection, "CablMont", 1, "GR.CONNESSIONE UMI", fPotenzaTotUmidificatoreCDB, "hum400", 0, "voltID")

                End If


                If iVoltagUmid = 230 Then
                    cCablaggioMont = GetDirectCode("", _pSection, "CablMont", Ceiling(FA_QE_Dist(_pSection.numberSection.ToString) / 160), "Cabl Umi", fPotenzaTotUmidificatoreCDB, "hum230", 0, "voltID")
                    cCablaggioMont2 = GetDirectCode("", _pSection, "CablMont", 1, "Conn Umi", fPotenzaTotUmidificatoreCDB, "hum230", 0, "voltID")

                End If

                ' Client cabling adds Avviso_Qe_7 to the result. Standard cabling adds
                ' Avviso_Qe_22 and the non-empty cable codes to cableSteamHum. Power-only mode
                ' sends Avviso_Qe_22 to the panel output instead of the result. In this branch the
                ' cable codes never enter the returned string.
                If xActivateFields("bCablHumClient") = True Then
                    cTempCode = cTempCode & GetDirectCode("Avviso_Qe_7", _pSection, "QE", 1, "", -1, "", False, "value")
                    myQE.AddAccessories("Umidificatore a vapore: Solo Controllo (Potenza e cavi a cura del Cliente)")

                ElseIf xActivateFields("bCablHumStd") = True Then
                    cTempCode = cTempCode & GetDirectCode("Avviso_Qe_22", _pSection, "QE", 1, "", -1, "", False, "value")

                    If cCablaggioMont <> "" Then
                        myQE.cableSteamHum.Add(cCablaggioMont)
                    End If
                    If cCablaggioMont2 <> "" Then
                        myQE.cableSteamHum.Add(cCablaggioMont2)
                    End If
                ElseIf xActivateFields("bSoloPotenza") = True Then
                    myQE.AddCodeOutput(GetDirectCode("Avviso_Qe_22", _pSection, "QE", 1, "", -1, "", False, "value"))
                End If
            Case "CWB"

                ' An fwat value of 1 takes the solenoid-valve path, and any other value takes the
                ' pump path.
                If O.GetValue("CO" & nComp & ".INP.fwat") = 1 Then 'ELETTROVALVOLA

                    ' Valve cabling is added only when the component's accessory list passes the
                    ' VALSOL test. Both paths emit the same digital output code but register
                    ' different IO descriptions.
                    If O.ExecuteString("{MI:LISTTEST;CO" & nComp & ".AC;OUT.textext;VALSOL}") = 1 Then

                        cCablaggioMont = cCablaggioMont & GetDirectCode("", _pSection, "CablMont", Ceiling(FA_QE_Dist(_pSection.numberSection.ToString) / 160), "GR.CABL. ELETTROVALVOLA UMID. 0,25MOD", -1, "", False, "value")
                        cCablaggioMont2 = cCablaggioMont2 & GetDirectCode("", _pSection, "CablMont", 1, "GR.CONNESSIONE ELETTROVALVOLA UMID.", -1, "", False, "value")

                        cTempCode = cTempCode & GetDirectCode("Nr 1 Output Digitale WB", _pSection, "IO", 1, "", -1, "", False, "value")
                        myQE.AddActiveIO("DO", "Consenso elettrovalvola Umidificatore a Pacco")
                        myQE.AddAccessories("Umidificatore a pacco con elettrovalvola. Predisporre nel Q.E. alimentazione cablaggi e morsetti per il relè e l’elettrovalvola (i due dispositivi saranno di nostra fornitura)")
                    Else
                        cTempCode = cTempCode & GetDirectCode("Nr 1 Output Digitale WB", _pSection, "IO", 1, "", -1, "", False, "value")
                        myQE.AddActiveIO("DO", "Consenso Umidificatore a Pacco")

                    End If


                Else 'VALORE 2=pompa acqua umidificatore, 0=senza ma con pompa, altro nulla

                    ' The pump data is read from the CPUM component index, not the humidifier's.
                    Dim cCheck2PowerWBPomp As String = O.GetValue("CO" & nComp2 & ".OUT.STP1.power").ToString.Trim

                    ' A power value of "?" skips the box feature and printed element, but the
                    ' alarm, cabling, IO and actuator below are still added.
                    If cCheck2PowerWBPomp <> "?" Then
                        Dim fPotenzaTotWBPomp As Double = cCheck2PowerWBPomp
                        myQE.AddBoxFeature(2, fPotenzaTotWBPomp, 1, False)
                        Dim cTempElementoQe As String = "Umidificatore a Pacco"
                        Dim cTempElementName As String = "Pompa Umidificatore On-Off"
                        Dim fTempPow As Double = O.GetValue("CO" & nComp2 & ".OUT.STP1.power")
                        Dim fTempVolt As Double = O.GetValue("CO" & nComp2 & ".OUT.volt")
                        Dim cTempHz As String = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={GD.DES.fqrid}}")
                        Dim iTempPhases As Integer = O.GetValue("CO" & nComp2 & ".OUT.phases")
                        Dim fTempIam As Double = O.GetValue("CO" & nComp2 & ".OUT.STP1.amp")
                        myQE.AddElementForPrint(cTempElementoQe, cTempElementName, 1, fTempPow, fTempVolt, cTempHz, iTempPhases, fTempIam, 0, "", "", "", 0, "")
                    End If

                    myQE.AddAccessories("Allarme Pompa Umidificatore a Pacco derivante da interblocco elettrico con il suo salvamotore")

                    ' The run count is the same distance-over-160 calculation used for the
                    ' electric humidifier. It is appended to any valve cabling already built.
                    cCablaggioMont = cCablaggioMont & GetDirectCode("", _pSection, "CablMont", Ceiling(FA_QE_Dist(_pSection.numberSection.ToString) / 160), "GR.CABL. POMPA UMIDIFICAZIONE 0,25MOD", -1, "", False, "value")
                    cCablaggioMont2 = cCablaggioMont2 & GetDirectCode("", _pSection, "CablMont", 1, "GR.CONNESSIONE POMPA UMIDIFICAZIONE", -1, "", False, "value")

                    cTempCode = cTempCode & GetDirectCode("Nr 1 Input Digitale AllHumPac", _pSection, "IO", 1, "", -1, "", False, "value")
                    cTempCode = cTempCode & GetDirectCode("Nr 1 Output Digitale WBPomp", _pSection, "IO", 1, "", -1, "", False, "value")
                    myQE.AddActiveIO("DI", "Allarme Umidificatore a Pacco")
                    myQE.AddActiveIO("DO", "Consenso Pompa Umidificatore a Pacco")

                    Dim ACPUH As New Actuator
                    ACPUH.ActuatorSetType("PompaHumPacco")
                    ACPUH.ActuatorSetPositionOnCO(0)
                    ' The actuator is attached to the last element of PID, so PID must be
                    ' non-empty when this path runs.
                    PID(PID.Count - 1).AddActuator(ACPUH)

                End If

                ' A section with un equal to 1 interlocks with supply flow, and any other value
                ' interlocks with return flow.
                Dim cAccRippC As String = "Interbloccare il "" comando umidificatore "" con il flusso ritorno"
                If _pSection.un = 1 Then
                    cAccRippC = "Interbloccare il "" comando umidificatore "" con il flusso mandata"
                End If
                myQE.AddAccessories(cAccRippC)

                ' Both cable strings always go to the panel output, even when empty. The long-run
                ' cabling enters the result only when bQEProcCaviControllo is False, while the
                ' connection cabling is always appended.
                myQE.AddCodeOutput(cCablaggioMont)
                myQE.AddCodeOutput(cCablaggioMont2)

                If xActivateFields("bQEProcCaviControllo") = False Then
                    cTempCode = cTempCode & cCablaggioMont
                End If
                cTempCode = cTempCode & cCablaggioMont2

            Case "CHPH"

                myQE.AddAccessories("Per l'abilitazione dell'umidificatore utilizzare l'interblocco tra flusso mandata e consenso ventilatore mandata")


                Dim cElementoQe As String = "Umidificatore ad alta pressione"
                ' All electrical data for the high-pressure unit comes from its PUS outputs, and
                ' its power always enters the panel box.
                Dim cElementoName As String = O.GetValue("CO" & nComp & ".OUT.FAB.name") & " " & O.ExecuteString("{CO" & nComp & ".OUT.hpid,FT}") & " - " & O.GetValue("CO" & nComp & ".OUT.pus.name")
                Dim fPowerHPH As Double = O.GetValue("CO" & nComp & ".OUT.PUS.tpow")
                Dim fVoltHPH As Double = O.GetValue("CO" & nComp & ".OUT.PUS.volt")
                Dim cHzHPH As String = O.ExecuteString("{MI:LOOKUP;FrqHz;tblEEFreq;FrqID={GD.DES.fqrid}}")
                Dim iPhasesHPH As Integer = O.GetValue("CO" & nComp & ".OUT.PUS.phases")
                Dim fiAmHPH As Double = O.GetValue("CO" & nComp & ".OUT.PUS.mcur")

                myQE.AddBoxFeature(1, fPowerHPH, 1, False)
                myQE.AddElementForPrint(cElementoQe, cElementoName, 1, fPowerHPH, fVoltHPH, cHzHPH, iPhasesHPH, fiAmHPH, 0, "", "", "", 0, "")

                ' The actuator is created before the modulation check so the analog IO can be
                ' attached to it before it is added to PID.
                Dim ACPUH As New Actuator
                ACPUH.ActuatorSetType("PompaHumPacco")
                ACPUH.ActuatorSetPositionOnCO(0)

                If xActivateFields("bHPHMod") = True Then
                    cTempCode = cTempCode & GetDirectCode("Nr 1 Output Analogico HPHMod", _pSection, "IO", 1, "", -1, "", False, "value")
                    cTempCode = cTempCode & GetDirectCode("AvvisoHumHPH", _pSection, "CablMont", 1, "", -1, "", False, "value")

                    myQE.AddActiveIO("AO", "Regolazione Umidificatore ad alta pressione")
                    ACPUH.AddActiveIO("Regolazione Umidificatore ad alta pressione")
                End If
                ' The alarm input is registered on myQE, but no digital input code is appended for
                ' it.
                myQE.AddActiveIO("DI", "Allarme Umidificatore ad Alta Pressione")

                ' Power-only mode sends Avviso_Qe_30 to the panel output; otherwise it goes into
                ' the returned string.
                If xActivateFields("bSoloPotenza") = True Then
                    myQE.AddCodeOutput(GetDirectCode("Avviso_Qe_30", _pSection, "QE", 1, "", -1, "", False, "value"))
                Else
                    cTempCode = cTempCode & GetDirectCode("Avviso_Qe_30", _pSection, "QE", 1, "", -1, "", False, "value")
                End If
                PID(PID.Count - 1).AddActuator(ACPUH)


        End Select
        ' The result concatenates codes in the order they were resolved, and is empty when no
        ' matching branch ran.
        Return cTempCode
    End Function

End Class
