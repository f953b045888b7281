' Works out either a price or a weight for the filter rails of a unit, depending on whether
' oArg.Item(1) is "PRS". Width and height are read from O, and the number of rail rows and columns
' is counted in steps of 592. A rail quantity iLenR is then built up from i_MATKG factors. When
' FHnd is 2, the code instead reads up to three filter stages and builds a "TF-RA" code for each.
' The price path sums O.GetPrice values and the weight path sums O.GetKg values. Results pass
' through fields of the partial class, such as dW, dH, iMat and sCod1 to sCod3, which are
' overwritten on each call.
Partial Friend Class CCOMMON

    Public Function SK_FILTERAILSFH(ByVal oArg) As Object
        Dim iLenR As Double,  iLenF As Double,  iLenS As Double
        Dim iQtaR As Object,  iQtaF As Object
        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")
        Dim sClKz As Object = O.GetValue("SE.OUT.ClassKz")
        ' For classes PTDF and RTCF, the height is taken from UN1.US.SizeH instead of the internal
        ' height.
        If  sClKz = "PTDF"  Or  sClKz = "RTCF"  Then
            dH = O.GetValue("UN1.US.SizeH")
        End If
        Dim iModT As Object = O.GetValue("CO.OUT.FHnd")
        Dim iLen As Object = O.GetValue("CO.OUT.FLen")
        iLenR = 0
        iLenF = 0
        dKg3 = 0
        dSCod1 = ""
        dSCod2 = ""
        dSCod3 = ""
        iQta1 = 0
        iQta2 = 0
        iQta3 = 0
        iLenS  = 0
        iMat = i_MATID()
        ' Row count is Fix(dH/592), with a minimum of 1, plus one more when the remainder after
        ' iQtaR*593 is at least 287. For example, dH=1500 gives 2, then 1500-1186=314, so 3;
        ' dH=400 gives 0, raised to 1, and the remainder is negative, so it stays 1.
        iQtaR = Fix(dH / 592)
        If  iQtaR = 0 Then
            iQtaR = 1
        End If
        If (dH - (iQtaR * 593)) >= 287 Then
            iQtaR = iQtaR + 1
        End If
        iQtaF = Fix(dW / 592)
        If  iQtaF = 0 Then
            iQtaF = 1
        End If
        If (dW - (iQtaF * 593)) >= 287 Then
            iQtaF = iQtaF + 1
        End If
        If iModT <> 2 Then
            If  iLen > 30 Then
                ' Takes the part of each dimension left over past whole multiples of 287, converts
                ' it to metres, adds 0.2, then multiplies by the other dimension in metres and the
                ' material factor.
                iLenR = iLenR + ((dW - (Fix(dW / 287) * 287)) / 1000 + 0.2) * dH / 1000 * i_MATKG(iMat, 0.8)
                iLenR = iLenR + ((dH - (Fix(dH / 287) * 287)) / 1000 + 0.2) * dW / 1000 * i_MATKG(iMat, 0.8)
                iLenR = iLenR + (((iLen / 1000) + 0.05) * dW / 1000 * i_MATKG(iMat, 1.5)) * iQtaR * 2
                iLenR = iLenR + ((0.1 * dH / 1000) * 2 * i_MATKG(iMat, 1.5))
            Else
                ' ((2+iQtaR)-1) is iQtaR+1 rails across the width. iLenS is the width in metres
                ' for each row beyond the first and is priced separately as "FI-SCHIENE 200".
                iLenR = iLenR + (0.12 * dW / 1000 * 2 * i_MATKG(iMat, 0.8) * ((2 + iQtaR) - 1))
                iLenF = iLenF + ((dW / 1000) * 0.05 * iQtaR)
                iLenS = ((dW / 1000) * (iQtaR - 1))
                ' Extra cross rails, side rails and the leftover strip are added only when there
                ' is more than one row.
                If  iQtaR > 1 Then
                    iLenR = iLenR + (0.09 * dW / 1000 * i_MATKG(iMat, 1.5) * (iQtaR - 1))
                    iLenR = iLenR + (0.1 * dH / 1000 * 2 * i_MATKG(iMat, 1.5))
                    iLenR = iLenR + (((((dW - (Fix(dW / 287) * 287)) / 1000) + 0.04) * dH / 1000 * i_MATKG(iMat, 0.8)))
                End If
            End If
        Else
            ' Each stage with a nonzero Fqta gets a code built from its SizeFA and SizeFB. Stages
            ' with zero quantity are skipped here and again in pricing and weighing.
            iQta1 = O.GetValue("CO.OUT.STP1.Fqta")
            If  iQta1 <> 0 Then
                iFa = O.GetValue("CO.OUT.STP1.SizeFA")
                iFb = O.GetValue("CO.OUT.STP1.SizeFB")
                sCod1 = "TF-RA " & i_FilterRA (iFa, iFb, iMat)
            End If
            iQta2 = O.GetValue("CO.OUT.STP2.Fqta")
            If  iQta2 <> 0 Then
                iFa = O.GetValue("CO.OUT.STP2.SizeFA")
                iFb = O.GetValue("CO.OUT.STP2.SizeFB")
                sCod2 = "TF-RA " & i_FilterRA (iFa, iFb, iMat)
            End If
            iQta3 = O.GetValue("CO.OUT.STP3.Fqta")
            If  iQta3 <> 0 Then
                iFa = O.GetValue("CO.OUT.STP3.SizeFA")
                iFb = O.GetValue("CO.OUT.STP3.SizeFB")
                sCod3 = "TF-RA " & i_FilterRA (iFa, iFb, iMat)
            End If
            ' In this mode the leftover is measured against a pitch of 305 rather than 287.
            iLenR = iLenR + ((dW - (Fix(dW / 305) * 305)) / 1000 + 0.2) * dH / 1000 * i_MATKG(iMat, 0.8)
            iLenR = iLenR + ((dH - (Fix(dH / 305) * 305)) / 1000 + 0.2) * dW / 1000 * i_MATKG(iMat, 0.8)
        End If
        If  oArg.Item(1) = "PRS" Then
            dPriceT = 0.0#
            sCod = "SH-" & i_MATCOD(iMat) & "-000"
            ' Any failed lookup returns an empty string, still sets "/OK", and stops without a
            ' partial total.
            If  Not O.GetPrice(sCod, dPrice) Then
                SK_FILTERAILSFH  = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            ' iLenR is multiplied by the sheet price, so it acts as a quantity in that price's
            ' unit.
            dPriceT = dPriceT + (dPrice * iLenR)
            If  iLenS <> 0 Then
                If  Not O.GetPrice("FI-SCHIENE 200", dPrice) Then ' FI-SCHIENE 200
                    SK_FILTERAILSFH  = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT = dPriceT + (dPrice * iLenS)
            End If
            If  iQta1 <> 0 Then
                If  Not O.GetPrice(sCod1, dPrice) Then
                    SK_FILTERAILSFH  = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT = dPriceT + (dPrice * iQta1)
            End If
            If  iQta2 <> 0 Then
                If  Not O.GetPrice(sCod2, dPrice) Then
                    SK_FILTERAILSFH  = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT = dPriceT + (dPrice * iQta2)
            End If
            If  iQta3 <> 0 Then
                If  Not O.GetPrice(sCod3, dPrice) Then
                    SK_FILTERAILSFH  = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dPriceT = dPriceT + (dPrice * iQta3)
            End If
            ' The price is rounded to 2 decimals.
            SK_FILTERAILSFH  = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            If  iQta1 <> 0 Then
                If  Not O.GetKg(sCod1, dKg) Then
                    SK_FILTERAILSFH  = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dKg3 = dKg3 + (dKg * iQta1)
            End If
            If  iQta2 <> 0 Then
                If  Not O.GetKg(sCod2, dKg) Then
                    SK_FILTERAILSFH  = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dKg3 = dKg3 + (dKg * iQta2)
            End If
            If  iQta3 <> 0 Then
                If  Not O.GetKg(sCod3, dKg) Then
                    SK_FILTERAILSFH  = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                dKg3 = dKg3 + (dKg * iQta3)
            End If
            ' The weight adds iLenR, iLenF and the stage weights, rounded to whole units. iLenS is
            ' priced but not weighed.
            SK_FILTERAILSFH  = O.ToStr(O.ToRound((iLenR + iLenF) + dKg3, 0, 0.5))
        End If
        ' Reached only on success; every early exit sets the same command itself.
        oArg.Command = "/OK"
    End Function

End Class
