' These methods turn the sections in UTA and the values read through O into True/False flags in
' xActivateFields, which the rest of the class reads. UpdateChangeBool is the refresh path: it
' clears the error state, resets bNeutro, calls CoSet, then either sets up the questions or
' disables them for the power-only case, and always ends with QESet. QESet scans every component
' of every section and then derives the panel and door flags. AntiFreezeBARec marks at most one
' water section. SavePriceQE writes the chosen price to GD.MSR.price, and ResetPID zeroes the PID
' counters.
Imports DrakeUI.Framework

Partial Public Class MyMSR

    ''' <summary>
    ''' Walks UTA in order and skips sections whose UN is manageUnit.Two. At the first PTD, PTDF, RT
    ''' or RTCF section reached while exactly one water section has been counted, it marks that
    ''' water section and stops the whole scan. For example, WTH then RT marks the WTH section,
    ''' while WTH, WTE, RT marks nothing because the count is 2.
    ''' </summary>
    Public Sub AntiFreezeBARec()
        Dim counterWater As Integer = 0
        Dim numberSectionPreReheating As Integer = 0

        For Each xs As xSection In UTA
            If (xs.UN = manageUnit.Two) Then
                Continue For
            End If
            Select Case xs.name
                Case "WTH", "WTE"
                    counterWater += 1
                    ' This is overwritten by each counted section, but it is only used when the
                    ' count is exactly 1.
                    numberSectionPreReheating = xs.numberSection
                Case "WTK"
                    ' A WTK section counts only when the MOD2 active value of its first component
                    ' equals 1.
                    If (O.GetValue("CO" & xs.NumberOfComponentAt(0) & ".INP.MOD2.active") = 1) Then
                        counterWater += 1
                        numberSectionPreReheating = xs.numberSection
                    End If
                Case "PTD", "PTDF", "RT", "RTCF"
                    If (counterWater = 1) Then
                        ' The section is found again by its numberSection, and the first match is
                        ' the one marked.
                        For Each xs2 As xSection In UTA
                            If xs2.numberSection = numberSectionPreReheating Then
                                xs2.antiFreezeRecBa = True
                                xActivateFields("bFirstBaFunction") = True
                                Exit For
                            End If
                        Next
                        ' This exits the outer loop, so later sections are never checked once a
                        ' mark is made.
                        Exit For
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The manual and forecast prices both come from myQE, and bManPriceQE records which one was
    ''' written.
    ''' </summary>
    Public Sub SavePriceQE(_manualPrice As Boolean)
        If (_manualPrice) Then
            xActivateFields("bManPriceQE") = True
            O.SetValue("GD.MSR.price") = myQE.manualPrice & "1111"
        Else
            xActivateFields("bManPriceQE") = False
            O.SetValue("GD.MSR.price") = myQE.previsionPrice
        End If

    End Sub


    Public Sub UpdateChangeBool()
        ' The manual-price error message is kept as it is, and any other critical error is cleared
        ' on every refresh.
        If criticalErrorString = "Project Error: Electrical panel is set to manual price. Contact your sales manager." Then

        Else
            criticalError = False : criticalErrorString = ""
        End If

        ' bNeutro is cleared before QESet runs, because QESet may set it again from bScaldiglie.
        xActivateFields("bNeutro") = False
        CoSet()

        If (xActivateFields("bSoloPotenza") = False) Then
            ' The second argument to CheckAnswer depends on lastSelectionIsCarel: 1 when it is
            ' True, 2 otherwise.
            If (lastSelectionIsCarel = True) Then
                CheckAnswer(1, 1)
            Else
                CheckAnswer(1, 2)
            End If

            BatterySetType()
            QualityProbeSet()
            FanSetType()
        Else
            AllQuestions.DisableQuestionForOnlyPower()
        End If
        ' QESet runs on both branches, after the question setup or after the disabling.
        QESet()

    End Sub


    Public Sub ResetPID()
        numbServomotori = 0
        numbSondaH = 0
        numbSondaQ = 0
        numbSondaT = 0
        numbValvola = 0
        PID.Clear()
    End Sub

    ''' <summary>
    ''' copyComp becomes True when the trimmed GD.CER.id is 3 or when either LISTTEST expression
    ''' returns true. It drives the door flags at the end.
    ''' </summary>
    Public Sub QESet()

        Dim existInv As Boolean = False
        Dim existComp As Boolean = False
        Dim copyComp As Boolean = False

        If CInt(O.GetValue("GD.CER.id").ToString.Trim) = 3 Then
            copyComp = True
        End If
        If CBool(O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOF}")) Then copyComp = True
        If CBool(O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOFS}")) Then copyComp = True

        For Each xs As xSection In UTA
            For i As Integer = 0 To xs.components.Count - 1
                Select Case xs.ComponentAt(i)
                    Case "CDB", "CHPH", "CSRB", "CLB", "CWB"
                        If (xActivateFields("bSoloPotenza")) Then
                            xActivateFields("bCDB") = False
                        End If
                    Case "Frequency controler"
                        ' existInv is set only when bSoloPotenza or bNoProcessore is on.
                        If (xActivateFields("bSoloPotenza") Or xActivateFields("bNoProcessore") = True) Then
                            existInv = True
                        End If
                        Dim numSc As Integer = xs.NumberOfComponentAt(i)
                        Dim invSide As Integer = CInt(O.GetValue("SC" & numSc & ".OUT.ipid"))
                        ' An ipid of 12 or 5 forces bVentForzObb. This loop only ever sets that
                        ' flag to True and never clears it.
                        If (invSide = 12 Or invSide = 5) Then
                            existComp = True
                            xActivateFields("bVentForzObb") = True
                        End If
                    Case "Illumination"
                        xActivateFields("bLuce") = True
                    Case "CEE"
                        xActivateFields("bVentForzObb") = True

                        Dim numCO As Integer = xs.NumberOfComponentAt(i)
                        Dim stepsCEE As Integer = CInt(O.GetValue("CO" & numCO & ".OUT.steps"))
                        Dim maxpCEE As Double = CInt(O.GetValue("CO" & numCO & ".OUT.maxp"))

                        If xActivateFields("bSoloPotenza") Then
                            xActivateFields("bCEEOnlyPower") = True
                            ' For example, steps 1 with maxp 48 sets the flag, while steps 1 with
                            ' maxp 50 clears it.
                            If stepsCEE = 1 And maxpCEE <= 48 Then
                                xActivateFields("bCEEModQOnlyPower") = True
                            Else
                                xActivateFields("bCEEModQOnlyPower") = False
                            End If
                        Else
                            xActivateFields("bCEEOnlyPower") = False
                            xActivateFields("bCEEModQOnlyPower") = False
                        End If

                    Case "Electric panel"

                        Dim heightBox As Integer = 0

                        Dim sideAttacchi As Integer = CInt(O.ExecuteString("{MI:SEAIRDIR;" & xs.UN & ";" & xs.numberSection & "}"))
                        Dim SideInput As Integer = CInt(O.GetValue("GD.DES.asideop"))
                        ' The side is read from the SC numbered numbScElectricalPanel, not from
                        ' this component's own number.
                        Dim sideComp As Integer = CInt(O.GetValue("SC" & numbScElectricalPanel & ".INP.onside"))
                        Dim SideWrong As Boolean = False

                        xActivateFields("bExistQE") = True 'There is a QE
                        If myQE.dimensionBox <> String.Empty Then
                            ' Takes the text before the first L, then the part after H. For a
                            ' value such as H600L400, that gives H600 and then 600.
                            heightBox = CInt(StringEx.Split(StringEx.Split(myQE.dimensionBox, "L", False)(0), "H", False)(1))
                        End If

                        ' For example, with heightBox 600 the section must be at least 860 high,
                        ' so 859 sets bQeTooBig.
                        If xs.height < (heightBox + 200 + 60) Then
                            xActivateFields("bQeTooBig") = True
                        Else
                            xActivateFields("bQeTooBig") = False
                        End If

                        ' SideWrong starts True when the component side matches the chosen side: 1
                        ' with 1, or 2 when the chosen side is not 1.
                        If SideInput = 1 Then 'Left
                            If sideComp = 1 Then 'Left
                                SideWrong = True
                            End If
                        Else 'Right
                            If sideComp = 2 Then 'Right
                                SideWrong = True
                            End If
                        End If

                        ' An air-direction value of 2 inverts the result. So input 1, component 1
                        ' and direction 2 ends as not wrong.
                        If sideAttacchi = 2 Then
                            If SideWrong Then
                                SideWrong = False
                            Else
                                SideWrong = True
                            End If
                        End If

                        ' The two side flags are always set opposite to each other.
                        If SideWrong Then 'If side wrong then activate
                            xActivateFields("bLatoAttacchiWrong") = True
                            xActivateFields("bLatoOppAttacchiWrong") = False
                        Else
                            xActivateFields("bLatoAttacchiWrong") = False
                            xActivateFields("bLatoOppAttacchiWrong") = True
                        End If

                        ' Only the section that holds the panel is checked for these components.
                        If xs.Contains("Damper") Or xs.Contains("C-connection frame") Or xs.Contains("Flexible canvas") Then 'Componenti in macchina senza QE e accessori
                            xActivateFields("bNotMont") = True
                        Else
                            xActivateFields("bNotMont") = False
                        End If


                End Select
            Next
        Next

        ' bVentForzataQE is set only in this branch and is left unchanged otherwise.
        If (xActivateFields("bScatolaEle") = False) Then
            If (xActivateFields("bSoloPotenza") = False) Then
                xActivateFields("bQEScaldiglie") = True
            Else
                xActivateFields("bQEScaldiglie") = False
            End If
            xActivateFields("bMaterialeQE") = True
            xActivateFields("bVentForzataQE") = True
        Else
            xActivateFields("bQEScaldiglie") = False
            xActivateFields("bMaterialeQE") = False
        End If

        If xActivateFields("bNeutro") = False Then
            If xActivateFields("bScaldiglie") = True Then
                xActivateFields("bNeutro") = True
            End If
        End If

        If existInv Then
            xActivateFields("bConfigINV") = True
        Else
            xActivateFields("bConfigINV") = False
        End If

        ' bMetPortaTrasp is the inverse of copyComp, and bPlaPortaCieca is the inverse of
        ' bArmadio.
        If copyComp Then xActivateFields("bMetPortaTrasp") = False Else xActivateFields("bMetPortaTrasp") = True

        If xActivateFields("bArmadio") Then xActivateFields("bPlaPortaCieca") = False Else xActivateFields("bPlaPortaCieca") = True

        ' bPlaPortaTrasp is True only when neither bArmadio nor copyComp is set.
        If xActivateFields("bArmadio") Or copyComp Then xActivateFields("bPlaPortaTrasp") = False Else xActivateFields("bPlaPortaTrasp") = True


    End Sub


End Class
