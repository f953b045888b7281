' Computes prices and weights for several fabricated parts, plus a ratio helper, a filter code
' picker and an exponential formula of a temperature-like input. The handlers read dimensions and
' a material ID, divide sizes by 1000, derive an area, length or mass, and then either multiply
' these by looked-up prices or return the mass. On every exit path each handler sets oArg.Command
' to "/OK", even when a price lookup fails and an empty string is returned. Prices go through
' O.ToRound with 2 places and weights with 0 places before being turned into strings.
Imports System.Math

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Returns the ratio of total length to length, scaled by 1000 and truncated toward zero by
    ''' Fix. A zero length returns "0" so the division never runs.
    ''' </summary>
    Public Function EEBARS(oArg)
        dBarL = O.GetValue("CO.OUT.SLen")
        dBarLT = O.GetValue("CO.OUT.SLenTot")

        If dBarL = 0 Then
            EEBARS = "0"
        Else
            ' Example: dBarLT = 2.5 and dBarL = 0.4 give 2.5 * 1000 / 0.4 = 6250, so the result is
            ' "6250".
            EEBARS = O.ToStr(Fix(dBarLT * 1000 / dBarL))
        End If

        oArg.Command = "/OK"
    End Function

    Public Function EURTLAKNAS(TC)
        Dim TK
        ' The input is offset by 273.15, and the polynomial and logarithm terms below use that
        ' offset value. The branch, however, tests the sign of the raw input.
        TK = TC + 273.15
        A1 = -0.58002206
        A2 = 0.13914993
        A3 = -0.48640239
        A4 = 0.41764768
        A5 = -0.14452093
        A6 = 6.5459673
        B1 = -0.56745359
        B2 = 0.63925247
        B3 = -0.9677843
        B4 = 0.62215701
        B5 = 0.20747825
        B6 = -0.9384024
        B7 = 0.41635019

        ' At zero or above, the A set applies, with terms in TK^-1, TK, TK^2, TK^3 and Log(TK).
        ' Below zero, the B set applies, which adds a TK^4 term and scales its own powers
        ' differently.
        If TC >= 0 Then
            lnps = A1 * 10000.0# * TK ^ -1
            lnps = lnps + A2 * 10
            lnps = lnps + A3 * 0.1 * TK
            lnps = lnps + A4 * 0.0001 * TK ^ 2
            lnps = lnps + A5 * 0.0000001 * TK ^ 3
            lnps = lnps + A6 * Log(TK)
        Else
            lnps = B1 * 10000.0# * TK ^ -1
            lnps = lnps + B2 * 10
            lnps = lnps + B3 * 0.01 * TK
            lnps = lnps + B4 * 0.000001 * TK ^ 2
            lnps = lnps + B5 * 0.00000001 * TK ^ 3
            lnps = lnps + B6 * 0.000000000001 * TK ^ 4
            lnps = lnps + B7 * 10 * Log(TK)
        End If

        ' lnps is a natural logarithm, so Exp turns it back into the value, which is then rounded
        ' to one decimal.
        EURTLAKNAS = Round(Exp(lnps), 1)
    End Function

    Public Function i_FilterRA(iFa, iFb, iMat)
        Dim ZZ, sCod1

        ' The swap makes iFa the smaller value. After it, the first test depends only on iFb, and
        ' "610" means both values are above 320.
        If iFa > iFb Then ZZ = iFa : iFa = iFb : iFb = ZZ

        If iFa <= 320 And iFb <= 320 Then sCod1 = "302" _
        Else If iFa <= 320 Then sCod1 = "305" _
        Else sCod1 = "610"

        ' Example: 400 and 300 are swapped to 300 and 400, which gives "305". With iMat 2 the
        ' result becomes "305 A2".
        If iMat = 2 Or iMat = 3 Then sCod1 = sCod1 & " A2"

        i_FilterRA = sCod1
    End Function

    Public Function RAUPRICE(oArg)
        iMode = oArg.Item(1)

        ' Priklausomai nuo to, kuris produktas:
        If oArg.Item(2) = "VR" Then
            dW = O.GetValue("SE.CO1.OUT.SizeA") / 1000
            dH = O.GetValue("SE.CO1.OUT.SizeB") / 1000
            dD = O.GetValue("SE.CO1.CAD.ConV3") / 1000

            iMat = O.GetValue("SE.INP.MatID6")
            If iMat = 0 Then iMat = O.GetValue("GD.CQ.MatID6")
        Else
            '"VRA"
            dW = O.GetValue("SC.OUT.Width") / 1000
            dH = O.GetValue("SC.OUT.Height") / 1000
            ' In this branch the depth gets an extra 0.045 after the division by 1000.
            dD = O.GetValue("SC.INP.Depth") / 1000 + 0.045
            iMat = O.GetValue("SC.INP.MatID")
        End If

        Dim i
        i = 0
        ' Materials 35 and 5 are remapped before the weight lookup. Setting i = 1 adds a COLOUR-01
        ' charge per area in price mode.
        If iMat = 35 Then iMat = 4 : i = 1 ' BALTIC BIRCH PLYWOOD
        If iMat = 5 Then iMat = 1 : i = 1 ' FAO
        ' The weight is perimeter times depth times the i_MATKG factor. Example: 0.5 by 0.3 with
        ' depth 0.2 gives 0.8 * 2 * 0.2 = 0.32 times the factor.
        dKg = (dW + dH) * 2 * dD * i_MATKG(iMat, 1)

        If iMode = 1 Then
            sCod = "SH-" & i_MATCOD(iMat) & "-100"
            dPriceT = 0
            ' Any mode other than 1 returns the weight. If a price code is missing, the result is
            ' "" rather than a partial sum.
            If Not O.GetPrice(sCod, dPrice) Then RAUPRICE = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dKg
            If i = 1 Then
                If Not O.GetPrice("COLOUR-01", dPrice) Then RAUPRICE = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * (dH + dW) * 2 * dD
            End If
            RAUPRICE = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            dKgT = dKg
            RAUPRICE = O.ToStr(O.ToRound(dKgT, 0, 0.5))
        End If

        oArg.Command = "/OK"
    End Function

    Public Function SAGPRICE(oArg)
        iMode = oArg.Item(1)

        dW = O.GetValue("SC.OUT.Width") / 1000
        dH = O.GetValue("SC.OUT.Height") / 1000
        iMat = O.GetValue("SC.INP.MatID")

        Dim i
        i = 0
        If iMat = 5 Then iMat = 1 : i = 1 ' FAO
        ' Example: W = 1 and H = 0.5 give (0.3 + 0.034 + Int(8.33) + 1) * 1 * 0.1 = 0.9334. The
        ' Int count is added without scaling.
        dM2 = (2 * (dW + dH) * 0.1 + dH * 0.034 * 2 + Int(dH / 0.06) + 1) * dW * 0.1
        dKg = dM2 * i_MATKG(iMat, 0.8)

        If iMode = 1 Then
            sCod = "SH-" & i_MATCOD(iMat) & "-080"
            dPriceT = 0
            If Not O.GetPrice(sCod, dPrice) Then SAGPRICE = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dKg
            If i = 1 Then
                If Not O.GetPrice("COLOUR-01", dPrice) Then SAGPRICE = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * dM2
            End If
            SAGPRICE = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SAGPRICE = O.ToStr(O.ToRound(dKg, 0, 0.5))
        End If

        oArg.Command = "/OK"
    End Function

    Public Function SK_DIFFUSER(oArg)

        dW = O.GetValue("UN.SE-1.CO1.OUT.SizeA") / 1000
        dH = O.GetValue("UN.SE-1.CO1.OUT.SizeB") / 1000
        dDm = O.GetValue("UN.SE-1.CO1.OUT.SizeD")
        dL = O.GetValue("SE.OUT.IntLength") / 1000


        ' 1. Difuzorius
        dQm1 = (dW + 0.2) * (dH + 0.2)
        ' The area is padded by 0.2 on each side. Example: 0.4 by 0.3 gives 0.6 * 0.5 = 0.3.
        dKg1 = dQm1 * i_MATKG(1, 1) * 0.6 ' 2mm storis

        ' 2. Dangos profilis
        dQm2 = 4 * dL * 0.33
        dKg2 = dQm2 * i_MATKG(1, 1) * 0.007850000000000001 ' 10x10x1.2 tuscieju vamzdis

        ' Indexas - tam, kad gautu pilnas dalies kainas. Kadangi viena komplekcija gali susidėti iš kelių dalių.
        Part1Code = "LOB R10 MF-V"
        Part2Code = "GWST 1M10"
        ' With "PRS", the first part is priced per dKg1 and the second per dQm2, not per dKg2. Any
        ' other item returns dKg1 + dKg2.
        If oArg.Item(1) = "PRS" Then
            dPriceT = 0
            If Not O.GetPrice(Part1Code, dPrice) Then SK_DIFFUSER = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dKg1

            If Not O.GetPrice(Part2Code, dPrice) Then SK_DIFFUSER = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dQm2

            SK_DIFFUSER = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_DIFFUSER = O.ToStr(O.ToRound(dKg1 + dKg2, 0, 0.5))
        End If
        oArg.Command = "/OK"
    End Function

    Public Function SK_FREEZERAILS(oArg)
        Dim iMode, sCod
        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")

        Dim dTempL
        iMode = O.GetValue("GD.CT.ID") : iMode = 1
        ' Produkta medziaga:
        If O.GetValue("SE.OUT.ClassKz") = "FR" Then
            iMat = O.GetValue("SE.INP.MatID6")
            If iMat = 0 Then iMat = O.GetValue("GD.CQ.MatID6")
        Else
            ' VRN,RAF
            iMat = O.GetValue("AC.OUT.MatID")
        End If

        ' Skersai:
        dTempL = dW - 150
        dHc = dH - 50

        If dH > 1900 Then dN = 4 Else If dH > 1700 Then dN = 3 Else dN = 2

        ' 1. Matuoju suvirintais profiliais dalies svoris:
        dKg1 = (dW / 1000 * 0.08) * i_MATKG(iMat, 0.8)

        ' 2. Matuoju FPA dalies svoris:
        dKg2 = ((dW + dH) / 1000 * 2) * 0.9
        ' dL1 is the perimeter after dividing by 1000. Example: 800 by 2000 gives 5.6, and dKg2 is
        ' then 5.6 * 0.9 = 5.04.
        dL1 = (dW + dH) / 1000 * 2

        ' Papildomai turim perskaiciuoti medziaga, nes nuo fanerio ji gali skirtis (dažai, lako danga , kita), FPA nepalaiko fanerio.
        sCod = "FLEX-PRF30-" & i_MATCOD(iMat)
        ' The price is the FLEX profile price per dL1 plus the sheet price per dKg1. dKg2 only
        ' counts toward the weight result.
        If oArg.Item(1) = "PRS" Then
            dPriceT = 0
            If Not O.GetPrice(sCod, dPrice) Then SK_FREEZERAILS = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dL1

            sCod = "SH-" & i_MATCOD(iMat) & "-100"
            If Not O.GetPrice(sCod, dPrice) Then SK_FREEZERAILS = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dKg1
            SK_FREEZERAILS = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_FREEZERAILS = O.ToStr(O.ToRound(dKg1 + dKg2, 0, 0.5))
        End If
        oArg.Command = "/OK"
    End Function

End Class
