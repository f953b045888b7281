' Computes panel weight, panel opening fields, size bands, dimension offsets, profile length and
' weight, a summed drive-part price, snapped section lengths and a flange choice, using inputs in
' oArg.Item(1..n) and named model values read through O. Most functions return a string via
' O.ToStr, and several set oArg.Command to "/OK". Class-level variables such as dKg, dW, dH, dL,
' dTot and asX are shared between functions. PROFILEKG calls PROFILELEN, which overwrites dW, dH
' and dL, so callers must not rely on those values afterwards.
Partial Friend Class CCOMMON


    Public Function PANELWEIGHT(ByVal oArg) As Object
        ' Modes 1 and 3 take the middle layer from material and thickness slot 2, and all other
        ' modes take slot 3. Mode 3 also uses that layer in place of the inner skin, so it is
        ' weighed twice.
        iMode = oArg.Item(1)

        'Panel outer material
        Dim iMATOut As Object = O.GetValue("GD.CQ.MatID7")

        Dim dTHKInt As Object
        If iMode = 1 Or iMode = 3 Then
            iMatInt = O.ToVal(O.Execute("SEMAT", "MatID2", 0))
            dTHKInt = O.GetValue("SE.INP.Thk2")
            ' A zero input thickness falls back to the GD.CQ default for the same slot.
            If dTHKInt = 0 Then dTHKInt = O.GetValue("GD.CQ.Thk2")
        Else
            iMatInt = O.ToVal(O.Execute("SEMAT", "MatID3", 0))
            dTHKInt = O.GetValue("SE.INP.Thk3")
            If dTHKInt = 0 Then dTHKInt = O.GetValue("GD.CQ.Thk3")
        End If

        'Panel inner material
        Dim iMATOut1 As Object
        Dim dTHKOut1 As Object
        If iMode <> 3 Then
            iMATOut1 = O.GetValue("GD.CQ.MatID1")
            dTHKOut1 = O.GetValue("GD.CQ.Thk1")
        Else
            iMATOut1 = iMatInt
            dTHKOut1 = dTHKInt
        End If
        dKg = 0
        dKg += Me.i_MATKG(iMATOut1, dTHKOut1)
        ' The middle layer is skipped when its material ID is zero, while the inner and outer
        ' skins are always added.
        If iMatInt <> 0 Then dKg += Me.i_MATKG(iMatInt, dTHKInt)
        dKg += Me.i_MATKG(iMATOut, O.GetValue("GD.CT.Thick"))

        'insulation
        dKg += i_MATKG(1, 0.8) * 0.11 * 2

        ' Adds 5 percent before rounding to two decimals, so 20 kg becomes 21.
        PANELWEIGHT = O.ToStr(O.ToRound(dKg * 1.05, 2, 0.5))
        oArg.Command = "/OK"
    End Function

    Public Function PANOPCOUNT(ByVal oArg) As Object
        Dim strArg As Object = oArg.Item(1)
        ' An empty list counts as zero; otherwise "a;b;c" gives 3, and "a;" gives 2 because the
        ' trailing empty entry is counted.
        If strArg = "" Then
            PANOPCOUNT = 0
        Else
            asX = Split(strArg, ";")
            PANOPCOUNT = UBound(asX) + 1
        End If
    End Function

    Public Function PANOPF(ByVal oArg) As Object
        Dim strArg As Object = oArg.Item(1)
        ' iNum is a 1-based position in the semicolon list.
        Dim iNum As Double = O.ToVal(oArg.Item(2))
        Dim strTyp As Object

        If oArg.Count > 2 Then
            strTyp = oArg.Item(3)
        Else
            strTyp = ""
        End If

        Dim dVal As Object
        dVal = 0
        If strArg <> "" Then
            asX = Split(strArg, ";")
            ' A position past the end returns "0"; for example, two entries with iNum 3 gives
            ' UBound 1 < 2.
            If UBound(asX) < iNum - 1 Then
                PANOPF = "0"
                Exit Function
            End If

            Dim asOpt As String()
            asOpt = Split(asX(iNum - 1), ",")

            ' Each entry is comma fields 0 to 5 read as M, W, H, X, Y, T; an empty or unknown type
            ' code leaves the result at 0.
            Select Case strTyp
            Case "M"
                dVal = O.ToVal(asOpt(0))
            Case "T"
                dVal = O.ToVal(asOpt(5))
            Case "W"
                dVal = O.ToVal(asOpt(1))
            Case "H"
                dVal = O.ToVal(asOpt(2))
            Case "X"
                dVal = O.ToVal(asOpt(3))
            Case "Y"
                dVal = O.ToVal(asOpt(4))
            End Select
        End If

        PANOPF = O.ToStr(dVal)
    End Function
    Public Function PGSIZE(ByVal oArg) As Object
        dKw = O.ToVal(CStr(oArg.Item(1)))
        ' Bands include their upper bound: 11 kW gives "16", 11.1 gives "21", and anything above
        ' 47 gives "XX".
        If dKw <= 7.5 Then
            PGSIZE = "13.5"
        ElseIf dKw <= 11 Then
            PGSIZE = "16"
        ElseIf dKw <= 22 Then
            PGSIZE = "21"
        ElseIf dKw <= 30 Then
            PGSIZE = "29"
        ElseIf dKw <= 47 Then
            PGSIZE = "36"
        Else
            PGSIZE = "XX"
        End If
        oArg.Command = "/OK"
    End Function

    Public Function PMASS(ByVal oArg) As Object
        Dim sType As Object = oArg.Item(1)
        Dim dFan As Double = O.ToVal(oArg.Item(2))
        Dim dMode As Double = O.ToVal(oArg.Item(3))
        dW = O.ToVal(CStr(oArg.Item(4)))
        dH = O.ToVal(CStr(oArg.Item(5)))


        Dim sCoord As Object
        Dim dIN As Object
        ' Each table holds four groups of four offsets (inner width, inner height, outer width,
        ' outer height). dMode picks the table and dFan picks the group.
        Select Case dMode
        Case 1
            sCoord = "6;6;32;32;25;25;16;16;27;27;18;18;0;0;0;0"
        Case 2, 4
            sCoord = "52;52;60;60;53;53;36;36;55;55;38;38;0;0;0;0"
        Case 3
            sCoord = "68;70;77;79;73;73;56;56;75;75;58;58;0;0;0;0"
        End Select

        ' For example, dMode 1 with dFan 3 gives dIN 2, which reads indices 8 to 11, that is 27,
        ' 27, 18, 18.
        Select Case dFan
        Case 1, 2
            dIN = 0

        Case 3
            dIN = 2
        Case 4
            dIN = 1
        Case 61
            dIN = 3
        End Select

        asX = Split(sCoord, ";")
        Dim dFBIN As Double = O.ToVal(asX(dIN * 4 + 0))
        Dim dFHIN As Double = O.ToVal(asX(dIN * 4 + 1))
        Dim dFBOT As Double = O.ToVal(asX(dIN * 4 + 2))
        Dim dFHOT As Double = O.ToVal(asX(dIN * 4 + 3))

        'Bottom part needed on empty space
        Select Case sType
        ' BI and HI add the inner offsets to width and height, and BA and HA add the outer ones;
        ' with dW 500, BI in the example above gives 527.
        Case "BI"
            PMASS = dW + dFBIN
        Case "HI"
            PMASS = dH + dFHIN
        Case "BA"
            PMASS = dW + dFBOT
        Case "HA"
            PMASS = dH + dFHOT
        End Select
        PMASS = O.ToStr(PMASS)
    End Function
    Public Function PROFILEKG(ByVal oArg) As Object
        ' Length comes from PROFILELEN, which also resets the shared dW, dH and dL.
        dL = O.ToVal(CStr(Me.PROFILELEN(oArg)))

        Dim iDUCTProductID As Object = O.GetValue("GD.CT.ID")

        ' Case Else replaces every product ID with 1, so the rate is always 0.953 per metre.
        Select Case iDUCTProductID

        Case Else
            iDUCTProductID = 1
        End Select

        Select Case iDUCTProductID
        Case 1
            dKg = 0.953
        Case 2
            dKg = 1
        Case 3
            dKg = 1
        Case 4
            dKg = 1
        End Select
        dTot = dL * dKg
        ' For example, 12.48 m times 0.953 gives 11.89344, which is rounded to two decimals with
        ' O.ToRound's 0.9 argument.
        dTot = O.ToRound(dTot, 2, 0.9)
        PROFILEKG = O.ToStr(dTot)
    End Function

    Public Function PROFILELEN(ByVal oArg) As Object
        Dim iDUCTProductID As Object = O.GetValue("GD.CT.ID")
        Dim dCrn As Object

        ' The ID is fixed at 1, giving a 60 mm corner allowance.
        iDUCTProductID = 1

        dW = O.GetValue("DS.OUT.Width")
        dH = O.GetValue("DS.OUT.Height")
        dL = O.GetValue("DS.OUT.Length")

        Select Case iDUCTProductID
        Case 1
            dCrn = 60

        Case 2
            dCrn = 100

        Case 3
            dCrn = 100
        End Select

        ' Sums four width edges, four height edges and four length edges, each shortened by the
        ' corner size and converted from mm to metres: 1000 by 800 by 1500 gives (0.94 + 0.74) * 4
        ' + 5.76 = 12.48.
        dTot = (((dW - dCrn) / 1000 + (dH - dCrn) / 1000) * 2 * 2 + (dL - dCrn) * 4 / 1000)
        PROFILELEN = O.ToStr(dTot)
    End Function

    Public Function PROFILEWIDTH() As Object
        Dim dBUFW As Object
        Dim iDUCTProductID As Object = O.GetValue("GD.CT.ID")


        ' Every ID is forced to 1, so the result is 50, returned as a number rather than a string.
        Select Case iDUCTProductID
        Case Else
            iDUCTProductID = 1
        End Select

        Select Case iDUCTProductID
        Case 1
            dBUFW = 50

        Case 2
            dBUFW = 0

        Case 4
            dBUFW = 0

        Case 3
            dBUFW = 0

        End Select
        PROFILEWIDTH = dBUFW
    End Function


    Public Function PULPRICE(ByVal oArg) As Object
        Dim iPuMotBu As Object


        dPriceT = 0

        Dim iLoop As Integer
        ' Prices five parts: the belt with quantity CO.OUT.Riaz, then fan and motor pulleys and
        ' bushings at one each.
        For iLoop = 1 To 5
            Select Case iLoop
            Case 1
                iPuMotBu = O.GetValue("CO.OUT.BeltCode")
                iQta = O.GetValue("CO.OUT.Riaz")
            Case 2
                iPuMotBu = O.GetValue("CO.OUT.FAN.PuCode")
                iQta = 1
            Case 3
                iPuMotBu = O.GetValue("CO.OUT.MOT.PuCode")
                iQta = 1
            Case 4
                iPuMotBu = O.GetValue("CO.OUT.FAN.BuCode")
                iQta = 1
            Case 5
                iPuMotBu = O.GetValue("CO.OUT.MOT.BuCode")
                iQta = 1
            End Select

            ' Any failed price lookup returns an empty string and discards the partial sum.
            If Not O.GetPrice(iPuMotBu, dPrice) Then
                PULPRICE = ""
                oArg.Command = "/OK"
                Exit Function
            End If

            dPriceT += dPrice * iQta
        Next

        PULPRICE = O.ToStr(dPriceT)
        oArg.Command = "/OK"
    End Function

    Public Function SeLen(ByVal oArg) As Object
        Dim iLen As Object = oArg.Item(1)

        ' Item(1) is evaluated as an expression before numeric conversion.
        iLen = O.ExecuteSingleLine(iLen)
        d = O.ToVal(CStr(iLen))

        Dim iFanID As Object = O.GetValue("GD.CT.ID")
        ' The ID is fixed at 1, so only the first length ladder applies.
        iFanID = 1
        Dim dal3d As Object = O.GetValue("GD.CT.dal3d")
        Select Case iFanID
        Case 1
            ' Rounds up to the next standard length, 340, 464, 715 or 1055 plus dal3d; for
            ' example, 500 becomes 715, and values above the last step are kept unchanged.
            If d <= 340 Then
                d = 340
            ElseIf d <= 464 Then
                d = 464
            ElseIf d <= 715 Then
                d = 715
            ElseIf d <= (1055 + dal3d) Then
                d = (1055 + dal3d)
            End If

        Case 2
            If d <= 310 Then
                d = 310
            ElseIf d <= 433 Then
                d = 433
            ElseIf d <= 670 Then
                d = 670
            ElseIf d <= (980 + dal3d) Then
                d = (980 + dal3d)
            End If

        Case 3
            If d <= 290 Then
                d = 290
            ElseIf d <= 415 Then
                d = 415
            ElseIf d <= 670 Then
                d = 670
            ElseIf d <= (960 + dal3d) Then
                d = (960 + dal3d)
            End If

        Case 4
            If d <= 310 Then
                d = 310
            ElseIf d <= 433 Then
                d = 433
            ElseIf d <= 670 Then
                d = 670
            ElseIf d <= (980 + dal3d) Then
                d = (980 + dal3d)
            End If
        End Select

        SeLen = O.ToStr(d)
    End Function

    Public Function SETFLANGE(ByVal oArg) As Object
        Dim iFlange As Object

        dWd = O.GetValue("SC.OUT.Width")
        dHd = O.GetValue("SC.OUT.Height")
        ' Flange 3 with size 20 applies only when both sides are under 800; 790 by 800 gives
        ' flange 2 with size 30.
        If dWd < 800 And dHd < 800 Then
            iFlange = 3
        Else
            iFlange = 2
        End If
        O.SetValue("SC.INP.ConID") = iFlange
        If iFlange = 2 Then
            O.SetValue("SC.INP.ConSize") = 30
        Else
            O.SetValue("SC.INP.ConSize") = 20
        End If

        ' Returns the numeric flange ID after writing it and the size into the model.
        SETFLANGE = iFlange
    End Function

End Class
