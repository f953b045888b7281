' Computes the price or the weight of a filter section's rails from its width, height and frame
' length read through O.GetValue. The height is turned into a 45-degree slope length to count
' filter rows, and dFlen chooses between two weight formulas. When oArg.Item(1) is "PRS" it
' returns a rounded price; otherwise it returns the weight dKg1 plus dKg2, rounded to a whole
' number.
Partial Friend Class CCOMMON

    Function SK_FILTERAILSFV(ByVal oArg) As Object

        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")
        sClassSE = O.GetValue("SE.OUT.ClassKz")

        ' For classes PTDF and RTCF, the height comes from UN1.US.SizeH instead.
        If sClassSE = "PTDF" Or sClassSE = "RTCF" Then
            dH = O.GetValue("UN1.US.SizeH")
        End If

        iFhnd = O.GetValue("CO.OUT.FHnd")
        dFlen = O.GetValue("CO.OUT.FLen")

        dKg1 = 0
        dKg2 = 0
        dKg3 = 0

        dSCod1 = ""
        dSCod2 = ""
        dSCod3 = ""

        iQta1 = 0
        iQta2 = 0
        iQta3 = 0

        dL1 = 0

        iMat = i_MATID

        ' 0.78539825 is about pi/4, so dHx is about 1.414 times dH.
        dHx = dH / Math.Cos(0.78539825)
        ' For dH=1000, dHx≈1414.2 and Fix gives 2. The remainder 1414.2-1186=228.2 is under 287,
        ' so iFilterH stays 2.
        iFilterH = Fix(dHx / 592)
        If iFilterH = 0 Then
            iFilterH = 1
        End If
        If dHx - (iFilterH * 593) >= 287 Then
            iFilterH = iFilterH + 1
        End If

        iFilterW = Fix(dW / 592)
        If iFilterW = 0 Then
            iFilterW = 1
        End If
        If dW - (iFilterW * 593) >= 287 Then
            iFilterW = iFilterW + 1
        End If


        If dFlen > 30 Then
            dKg1 = dKg1 + ((((((dW - (Fix(dW / 287) * 287)) / 1000) + 0.2) * dH) / 1000) * i_MATKG(iMat, 0.8))
            dKg1 = dKg1 + ((((((dH - (Fix(dH / 287) * 287)) / 1000) + 0.2) * dW) / 1000) * i_MATKG(iMat, 0.8))
            dKg1 = dKg1 + (((((dFlen / 1000 + 0.05) * dW) / 1000) * i_MATKG(iMat, 1.5)) * ((2 + iFilterH) - 1))
            dKg1 = dKg1 + (((0.1 * dH / 1000 * 2) * i_MATKG(iMat, 1.5)))
        Else
            dKg1 = dKg1 + (((0.12 * dW / 1000 * 2) * i_MATKG(iMat, 0.8)))
            dKg2 = dKg2 + (((dW / 1000) * 0.05) * iFilterH * 2)
            ' dL1 allows two rail runs per filter row: dW=1200 with iFilterH=2 gives 4.8.
            dL1 = dW / 1000 * iFilterH * 2
            If iFilterH > 1 Then
                dKg1 = dKg1 + (((0.09 * dW) / 1000) * i_MATKG(iMat, 1.5)) * (iFilterH - 1)
                dKg1 = dKg1 + (((0.1 * dH / 1000) * 2) * i_MATKG(iMat, 1.5))
                dKg1 = dKg1 + ((((((dW - (Fix(dW / 287) * 287)) / 1000) + 0.04) * dH) / 1000) * i_MATKG(iMat, 0.8))
            End If
        End If

        If oArg.Item(1) = "PRS" Then

            dPriceT = 0

            sCod = "SH-" & i_MATCOD(iMat) & "-000"
            ' If a price is missing, the function returns "" and still sets Command to "/OK".
            If Not O.GetPrice(sCod, dPrice) Then
                SK_FILTERAILSFV = ""
                oArg.Command = "/OK"
                Exit Function
            End If


            dPriceT = dPriceT + (dPrice * dKg1)

            If dL1 <> 0 Then
                If Not O.GetPrice("FI-SCHIENE 200", dPrice) Then
                    SK_FILTERAILSFV = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If

                dPriceT = dPriceT + (dPrice * dL1)
            End If

            ' The price uses only dKg1 and dL1; dKg2 counts only toward the weight result.
            SK_FILTERAILSFV = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_FILTERAILSFV = O.ToStr(O.ToRound(dKg1 + dKg2, 0, 0.5))
        End If

        oArg.Command = "/OK"

    End Function

End Class
