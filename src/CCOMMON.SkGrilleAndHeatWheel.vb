' Each function computes either a price or a weight for one component from dimensions read through
' O.GetValue. The choice depends on oArg.Item(1): "PRS" gives a price rounded to two decimals, and
' any other value gives a summed weight rounded to a whole number. The quantities are computed
' first; prices then come from O.GetPrice unit prices multiplied by those quantities. If any price
' lookup fails, the function returns an empty string, and every exit path sets oArg.Command to
' "/OK".
Partial Friend Class CCOMMON

    'T Bar gitter veszteséges
    Function SK_GRAVDPRICE(ByVal oArg As Object) As Object

        dWd = O.GetValue("SC.OUT.Width")
        dHd = O.GetValue("SC.OUT.Height")
        iType = O.GetValue("SC.INP.ScID")

        ' Fix truncates the height to whole 80 mm steps, e.g. height 1000 gives 12.5, which
        ' becomes 12.
        dNb = Fix(dHd / 80)

        ' Width in metres times the step count times 0.36; e.g. width 1000 with 12 steps gives
        ' 4.32.
        dKg2 = dWd / 1000 * dNb * 0.36
        dKg3 = dHd / 1000 * 2 * 0.175

        ' Type 12 zeroes dKg4 and dKg5, so only dKg1 to dKg3 count toward its weight.
        If iType = 12 Then
            dKg1 = ((dWd + dHd) / 1000 * 2 * 1.439) + (dWd / 1000 * 0.04 * 3.9)
            dKg4 = 0
            dKg5 = 0

            ' Uses a non-short-circuit And; the extra amounts apply only when both sides exceed
            ' 1240.
            If dWd > 1240 And dHd > 1240 Then
                dKg1 += (dHd / 1000)
                dKg3 += (dHd / 1000 * 2 * 0.175)
            End If
        Else
            ' dHx starts as the height in metres and grows in the oversize case; only the type 6
            ' price reads it.
            dHx = dHd / 1000
            dKg1 = dHd / 1000 * 2 * 0.7

            If dWd > 1240 And dHd > 1240 Then
                dKg1 += (dHd / 1000 * 2 * 0.7)
                dKg3 += (dHd / 1000 * 2 * 0.175)
                dHx += (dHd / 1000)
            End If

            dKg4 = (dWd / 1000 * 2 * 0.57)
            ' A fixed 1 is added to the weight for every non-12 type.
            dKg5 = 1

        End If
        dPriceT = 0
        If oArg.Item(1) = "PRS" Then
            ' Type 6 is priced from four WGN codes, while other types use dKg1 with PROFIL 17855;
            ' the UL and UL-LAP items below are added for all types.
            If iType = 6 Then
                sCod = "WGN AZ-GR"
                If O.GetPrice(sCod, dPrice) = False Then
                    SK_GRAVDPRICE = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT += dPrice * 4

                sCod = "WGN P-GR050-BA"
                If O.GetPrice(sCod, dPrice) = False Then
                    SK_GRAVDPRICE = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT += ((dPrice * dWd) / 1000) * 2

                sCod = "WGN P-GR050-SS"
                If O.GetPrice(sCod, dPrice) = False Then
                    SK_GRAVDPRICE = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT += (dPrice * dHx)

                sCod = "WGN P-GR050-SD"
                If O.GetPrice(sCod, dPrice) = False Then
                    SK_GRAVDPRICE = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT += ((dPrice * dHd) / 1000)
            Else
                'többkampós, alországuott
                If O.GetPrice("PROFIL 17855", dPrice) = False Then
                    SK_GRAVDPRICE = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT += (dPrice * dKg1)
            End If


            If O.GetPrice("PROFIL UL", dPrice) = False Then
                SK_GRAVDPRICE = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            dPriceT += (dPrice * dKg2)

            If O.GetPrice("PROFIL UL-LAP", dPrice) = False Then
                SK_GRAVDPRICE = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            dPriceT += (dPrice * dKg3)

            SK_GRAVDPRICE = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else

            ' The weight is the sum of all five quantities, rounded to zero decimals.
            SK_GRAVDPRICE = O.ToStr(O.ToRound(dKg1 + dKg2 + dKg3 + dKg4 + dKg5, 0, 0.5))

        End If

        oArg.Command = "/OK"

    End Function


    Function SK_HEATWHEEL(ByVal oArg As Object) As Object

        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")
        dL = O.GetValue("SE.OUT.IntLength")
        dWe = O.GetValue("CO.OUT.Width")
        dHe = O.GetValue("CO.OUT.Height")
        dDe = O.GetValue("CO.OUT.Depth")
        dKgR = O.GetValue("CO.OUT.Weight")
        iMode = O.GetValue("GD.DES.FMode")
        iMat = i_MATID()

        'kg1-kármentő tálca
        'kg2-váz

        Dim nMatKg As Integer : nMatKg = 2

        ' dXh is half the height gap between the internal section and the component.
        dXh = (dH - dHe) / 2
        dXw = (dW - dWe)

        ' The tray length is computed only when the gap exceeds 300 and the weight exceeds 350;
        ' e.g. dXh 400, dDe 500, dW 1040 give (3600+4000)/1000 = 7.6 m, so dKg1 = 15.96.
        If dXh > 300 And dKgR > 350 Then
            dL1 = ((((dXh + dDe) * 2) * 2) + ((dW - 40) * 4)) / 1000
            dKg1 = dL1 * 2.1
            dKg2 = ((((dDe + 100) / 1000 * dW) / 1000) + (((dXh + 100) / 1000 * dW) / 1000)) * i_MATKG(iMat, 2)
        Else
            dKg1 = 0
            ' Without the tray, dKg1 stays 0 and the same frame area is doubled.
            dKg2 = ((((dDe + 100) / 1000 * dW) / 1000) + (((dXh + 100) / 1000 * dW) / 1000)) * i_MATKG(iMat, 2) * 2
        End If

        dKg2 += (((((dW - dWe) + 200) / 1000 * dH) / 1000) * i_MATKG(iMat, 2))

        dX3 = (dL - dDe)
        ' Mode 4 takes height as the second dimension of the leftover-length area; other modes
        ' take width.
        If iMode = 4 Then
            dQm1 = ((dX3 / 1000 * dH) / 1000)
        Else
            dQm1 = ((dX3 / 1000 * dW) / 1000)
        End If
        dKg2 += ((dQm1 * 2) * i_MATKG(iMat, 0.8))

        If oArg.Item(1) = "PRS" Then

            dPriceT = 0

            sCod = "SH-" & i_MATCOD(iMat) & "-000"
            If O.GetPrice(sCod, dPrice) = False Then
                SK_HEATWHEEL = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            dPriceT += dPrice * dKg2

            ' The tray profile is priced only when dKg1 is nonzero; materials 2 and 3 take the "N"
            ' code.
            If dKg1 <> 0 Then

                If iMat = 2 Or iMat = 3 Then
                    sCod = "FORO 40-40-2 N"
                Else
                    sCod = "FORO 40-40-2 V"
                End If
                If O.GetPrice(sCod, dPrice) = False Then
                    SK_HEATWHEEL = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT += dPrice * dKg1
            End If

            If O.GetPrice("STYROPOR 28", dPrice) = False Then
                SK_HEATWHEEL = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            ' The insulation is priced on dQm1 once, even though the frame weight used twice that
            ' area.
            dPriceT += dPrice * dQm1

            SK_HEATWHEEL = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_HEATWHEEL = O.ToStr(O.ToRound(dKg1 + dKg2, 0, 0.5))
        End If

        oArg.Command = "/OK"


    End Function


End Class
