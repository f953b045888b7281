' Works out either a total price or a total weight for two filter products, picked by whether
' oArg.Item(1) is "PRS". Each function first derives part sizes, part codes and quantities: the
' flat filter from values stored in O, the retrofit cartridge from argument items. It then either
' multiplies a looked-up price per part code by its quantity, or adds up the weight figures. If
' any price or weight lookup fails, the function returns an empty string, and every exit sets
' oArg.Command to "/OK".
Partial Friend Class CCOMMON

    'TK-FILTERPATRONEN Flachfilter


    Function SK_FILTERAILSTF(ByVal oArg)

        'W/H used as tempory variables
        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")
        sClassSE = O.GetValue("SE.OUT.ClassKz")


        ' An FHnd of 2 takes the ready-made frame branch, which prices parts per piece; any other
        ' value takes the fixed-frame branch, which works from sheet weight.
        iFhnd = O.GetValue("CO.OUT.FHnd")

        ' The accumulators are reset so that only this call's parts are priced or weighed: dKg1
        ' holds frame sheet weight, dKg2 clamp weight, dKg3 bought-part weight and dL1 rail
        ' length.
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


        iMat = i_MATID()
        Dim iAcID As Integer = O.ListID("CO.AC", "OUT.CGrp", "FILV2")
        ' A material from an accessory in group FILV2 replaces the default, but only when ListID
        ' finds one (a non-zero ID).
        If iAcID <> 0 Then iMat = O.GetValue("AC" & iAcID & ".OUT.MatID")

        'FILTERH
        iFilterH = Fix(dH / 592)
        ' At least one filter row. Trace for dH=900: Fix gives 1, 900-593=307 is at least 287, so
        ' the count becomes 2. For dH=1200: Fix gives 2, and 1200-1186=14 adds nothing.
        If iFilterH = 0 Then iFilterH = 1
        If dH - (iFilterH * 593) >= 287 Then iFilterH = iFilterH + 1

        'FILTERW
        iFilterW = Fix(dW / 592)
        ' Columns are counted with the same rule, applied to dW.
        If iFilterW = 0 Then iFilterW = 1
        If dW - (iFilterW * 593) >= 287 Then iFilterW = iFilterW + 1


        'qta rahmen
        If iFhnd <> 2 Then

            '""RAHMEN FEST
            'Falz
            dKg1 = dKg1 + ((0.12 * dW) / 1000 * 2 * i_MATKG(iMat, 0.8)) * ((2 + iFilterH) - 1)


            'Einzugsklammer
            dKg2 = dKg2 + (dW / 1000 * 0.05 * iFilterH * 2)

            ' Rail length in metres, two rails per filter row; dW=1200 with 2 rows gives 4.8.
            dL1 = (dW / 1000 * iFilterH) * 2

            ' The extra fold, outer and divider sheets are only added when there is more than one
            ' filter row.
            If (iFilterH > 1) Then

                'Falz
                dKg1 = dKg1 + ((0.09 * dW) / 1000 * i_MATKG(iMat, 1.5)) * (iFilterH - 1)

                'Aussen
                dKg1 = dKg1 + (0.1 * dH) / 1000 * 2 * i_MATKG(iMat, 1.5)

                'Trennstege
                dKg1 = dKg1 + (((dW - (Fix(dW / 287) * 287)) / 1000 + 0.04) * dH) / 1000 * i_MATKG(iMat, 0.8)

            End If
            '""""END RAHMEN FEST

        Else
            '""""" RAHMEN + TRENNER FERTIG
            'F?r jedes Fach der Originalcode aus TK-FILTER.V2.AcXDB

            iQta1 = O.GetValue("CO.OUT.STP1.Fqta")
            ' Each of the three steps is independent. A zero quantity skips building its code, and
            ' pricing and weighing later skip it on the same test.
            If iQta1 <> 0 Then
                iFa = O.GetValue("CO.OUT.STP1.SizeFA")
                iFb = O.GetValue("CO.OUT.STP1.SizeFB")
                sCod1 = "TF-RA " & i_FilterRA(iFa, iFb, iMat)
            End If

            iQta2 = O.GetValue("CO.OUT.STP2.Fqta")
            If iQta2 <> 0 Then
                iFa = O.GetValue("CO.OUT.STP2.SizeFA")
                iFb = O.GetValue("CO.OUT.STP2.SizeFB")
                sCod2 = "TF-RA " & i_FilterRA(iFa, iFb, iMat)
            End If


            iQta3 = O.GetValue("CO.OUT.STP3.Fqta")
            If iQta3 <> 0 Then
                iFa = O.GetValue("CO.OUT.STP3.SizeFA")
                iFb = O.GetValue("CO.OUT.STP3.SizeFB")
                sCod3 = "TF-RA " & i_FilterRA(iFa, iFb, iMat)
            End If

            'Aussen
            dKg1 = dKg1 + ((dW - (Fix(dW / 305) * 305)) / 1000 + 0.2) * dH / 1000 * i_MATKG(iMat, 0.8)
            ' In this branch dL1 and dKg2 stay zero, so neither rail price nor clamp weight is
            ' added.
            dKg1 = dKg1 + ((dH - (Fix(dH / 305) * 305)) / 1000 + 0.2) * dW / 1000 * i_MATKG(iMat, 0.8)

        End If

        'kg/price
        If oArg.Item(1) = "PRS" Then

            'daten aus code lesen
            dPriceT = 0

            'Angrenzendes Rahmen-Tr?gerprofil
            sCod = "SH-" & i_MATCOD(iMat) & "-000"
            ' The sheet price is per kg of the material code, multiplied by the frame weight dKg1.
            If Not O.GetPrice(sCod, dPrice) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dKg1

            '"" Einzugsklammer / profil
            If dL1 <> 0 Then
                If Not O.GetPrice("FI-SCHIENE 200", dPrice) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * dL1
            End If
            If iQta1 <> 0 Then
                If Not O.GetPrice(sCod1, dPrice) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * iQta1
            End If
            If iQta2 <> 0 Then
                If Not O.GetPrice(sCod2, dPrice) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * iQta2
            End If
            If iQta3 <> 0 Then
                If Not O.GetPrice(sCod3, dPrice) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * iQta3
            End If

            ' Price is rounded to two decimals.
            SK_FILTERAILSTF = O.ToStr(O.ToRound(dPriceT, 2, 0.5))


        Else
            'daten aus json (kunden prg)

            If iQta1 <> 0 Then
                ' Each part weight times its quantity goes into dKg3.
                If Not O.GetKg(sCod1, dKg) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
                dKg3 += dKg * iQta1
            End If
            If iQta2 <> 0 Then
                If Not O.GetKg(sCod2, dKg) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
                dKg3 += dKg * iQta2
            End If
            If iQta3 <> 0 Then
                If Not O.GetKg(sCod3, dKg) Then SK_FILTERAILSTF = "" : oArg.Command = "/OK" : Exit Function
                dKg3 += dKg * iQta3
            End If

            ' Weight is rounded to whole kilograms.
            SK_FILTERAILSTF = O.ToStr(O.ToRound(dKg1 + dKg2 + dKg3, 0, 0.5))
        End If

        ' Success also sets "/OK", so callers tell failure only by the empty result.
        oArg.Command = "/OK"

    End Function


    'TK-FLEXX retrofitpatronen Flexx
    Function SK_FLEXPARTS(ByVal oArg)

        ' Sizes arrive in millimetres and become metres; dFrame is the perimeter.
        dW = O.ToVal(oArg.Item(2)) / 1000
        dH = O.ToVal(oArg.Item(3)) / 1000

        iMat = O.ToVal(oArg.Item(4))
        iTemp = O.ToVal(oArg.Item(5))
        dFrame = (dW + dH) * 2


        ' A temperature of exactly 80 selects the plain cloth; material 1 selects the non-V2A
        ' variant.
        If iTemp = 80 Then
            If iMat = 1 Then
                Part1Code = "SEGELTUCH"
            Else
                Part1Code = "SEGELTUCH V2A"
            End If
        Else
            If iMat = 1 Then
                Part1Code = "SEGELTUCH HB"
            Else
                Part1Code = "SEGELTUCH V2A HB"
            End If
        End If

        ' For 1000 by 600 mm, dFrame is 3.2, so this is 3.22, dKg1 1.61, Part2Qta 6.4 and dKg2
        ' 5.76; adding 0.96 gives 8.33, which rounds to 8 kg.
        Part1Qta = (dFrame + 0.02)

        dKg1 = 0.5 * (dFrame + 0.02)
        dN1 = 2 + (Fix(dW / 0.6))
        dN2 = 2 + (Fix(dH / 0.6))

        Part2Code = "FLEX-PRF30-" & i_MATCOD(iMat)
        Part2Qta = 2 * dFrame
        dKg2 = 1.8 * dFrame

        ' Eight corner pieces per cartridge, with a fixed weight of 0.96 kg.
        Part3Code = "FLEX-COR30-" & i_MATCOD(iMat)
        Part3Qta = 8
        dKg3 = 0.96

        'kg/price
        If oArg.Item(1) = "PRS" Then
            'daten aus code lesen
            dPriceT = 0

            If Not O.GetPrice(Part1Code, dPrice) Then SK_FLEXPARTS = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * Part1Qta

            If Not O.GetPrice(Part2Code, dPrice) Then SK_FLEXPARTS = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * Part2Qta

            If Not O.GetPrice(Part3Code, dPrice) Then SK_FLEXPARTS = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * Part3Qta

            ' Total price is rounded to two decimals, as for the flat filter.
            SK_FLEXPARTS = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_FLEXPARTS = O.ToStr(O.ToRound(dKg1 + dKg2 + dKg3, 0, 0.5))
        End If

        oArg.Command = "/OK"

    End Function


End Class
