' Computes weights, prices, clamp counts, a signed rounded value and casing assembly times from
' dimensions read through O.GetValue, and compares part-code configurations. Pricing functions
' check oArg(1): "PRS" adds up unit prices from O.GetPrice times quantities, and any other value
' adds up weights in kg. If a price or time lookup fails, they return an empty string and set
' oArg.Command to "/OK". CASINGASSTIME calls PROFILELEN, OPROFILELEN and OPROFILEQTA of this class
' for its profile lengths and counts.
Imports System.Math

Partial Friend Class CCOMMON

    Public Function SK_SOUNDATTENUATORSET(ByVal oArg) 'as String
        dH = O.GetValue("SE.OUT.IntHeight")
        dLs = O.GetValue("CO.OUT.KLen")
        dHs = O.GetValue("CO.OUT.KHeight")

        Dim No, Ni, Kdm1
        Kdm1 = O.GetValue("CO.OUT.Kdm1")
        dNs = O.GetValue("CO.OUT.Kqta1")
        iQtaL = 1
        iQtaH = 1

        ' A side over its limit is halved and its count set to 2, so the final total multiplies by
        ' iQtaL * iQtaH. A 3000 x 2000 unit is computed as one 1500 x 1000 piece, times 4.
        If dLs > 2000 Then 'con due farfalle si fanno i TAPPO LARGHEZZA + ALTEZZA
            dLs = dLs / 2
            iQtaL = 2
        End If

        If dHs > 1860 Then 'con due farfalle si fanno i TAPPO LARGHEZZA + ALTEZZA
            dHs = dHs / 2
            iQtaH = 2
        End If

        Ni = O.GetValue("CO.INP.KaIn")
        No = O.GetValue("CO.INP.KaOut")
        iMat = i_MATID()

        ' Materials 2 and 3 add frame weight from the material factor. Other materials use a
        ' profile length in metres, the perimeter (dLs + dHs) * 2 / 1000, weighed at 1.039 per
        ' metre.
        If iMat = 2 Or iMat = 3 Then 'PUR o PUR-M
            dKgF = (dLs + dHs) / 1000 * 2 * 0.26 * i_MATKG(iMat, 1.5)
            dL1 = 0
            dKgE = 0
        Else
            dKgF = 0
            dL1 = (dLs + dHs) / 1000 * 2
            dKgE = dL1 * 1.039
        End If
        ' Panel weight: area in square metres times the material factor for 0.8.
        dKgS = dLs / 1000 * dHs / 1000 * i_MATKG(iMat, 0.8)
        dKgW = ((dLs / 1000 * dH) / 1000 * 75) / 1000 * 200

        ' A zero inlet or outlet flag drops that side's extra frame weight. Otherwise the weight
        ' scales with height and the dNs count.
        If Ni = 0 Then
            dKg3 = 0
        Else
            dKg3 = (dHs / 1000) * 0.186 * dNs * i_MATKG(iMatFrame, 0.8)
        End If
        If No = 0 Then
            dKg4 = 0
        Else
            dKg4 = (dHs / 1000) * 0.186 * dNs * i_MATKG(iMatFrame, 0.8)
        End If
        If oArg(1) = "PRS" Then
            dPriceT = 0
            ' Profile is priced only when dL1 is non-zero, i.e. for non-PUR materials.
            If dL1 <> 0 Then
                If Not O.GetPrice("PROFIL 84083", dPrice) Then SK_SOUNDATTENUATORSET = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * dL1
            End If
            If Not O.GetPrice("STEINWOLLE 200", dPrice) Then SK_SOUNDATTENUATORSET = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dLs / 1000 * dHs / 1000

            sCod = "SH-" & i_MATCOD(iMat) & "-000"
            If Not O.GetPrice(sCod, dPrice) Then SK_SOUNDATTENUATORSET = "" : oArg.Command = "/OK" : Exit Function
            ' dKgE is left out of the priced weight because the profile was already priced by
            ' length above.
            dPriceT = dPriceT + dPrice * (dKgF + dKgS + dKg3 + dKg4)

            ' Price is rounded to 2 decimals; the weight result below is rounded to whole units.
            SK_SOUNDATTENUATORSET = O.ToStr(O.ToRound(dPriceT * iQtaL * iQtaH * dNs, 2, 0.5))
        Else
            SK_SOUNDATTENUATORSET = O.ToStr(O.ToRound((dKgF + dKgS + dKg3 + dKg4 + dKgE) * iQtaL * iQtaH * dNs, 0, 0.5))
        End If
        oArg.Command = "/OK"
    End Function

    Public Function SK_WSGPRICE(ByVal oArg) 'as String
        dW = O.GetValue("SC.OUT.Width") / 1000
        dH = O.GetValue("SC.OUT.Height") / 1000
        iMat = O.GetValue("SC.INP.MatID")

        dKg1 = (dH * 2) * 0.7
        dKg2 = dW * dH
        dKg3 = dW * 2 * 0.57
        dKg4 = 1

        ' Counts bars at a 40 mm pitch after 25 mm. With a height of 1.0 m, (1000 - 25) / 40 =
        ' 24.375, and Fix gives 24.
        iQta = Fix((dH * 1000 - 25) / 40)
        dKg5 = iQta * dW * 0.437

        If oArg(1) = "PRS" Then
            sCod = "WGN AZ-GR"
            dPriceT = 0
            If Not O.GetPrice(sCod, dPrice) Then SK_WSGPRICE = "" : oArg.Command = "/OK" : Exit Function
            ' A fixed quantity of four of this item per unit.
            dPriceT = dPriceT + dPrice * 4

            sCod = "WGN RETE-GR-02"
            If Not O.GetPrice(sCod, dPrice) Then SK_WSGPRICE = "" : oArg.Command = "/OK" : Exit Function
            ' Priced per square metre of the W x H face; the next items are priced per bar length,
            ' per two widths and per height.
            dPriceT = dPriceT + dPrice * (dW * dH)

            sCod = "WGN P-GR050-PA"
            If Not O.GetPrice(sCod, dPrice) Then SK_WSGPRICE = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * iQta * dW

            sCod = "WGN P-GR050-BA"
            If Not O.GetPrice(sCod, dPrice) Then SK_WSGPRICE = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dW * 2

            sCod = "WGN P-GR050-SS"
            If Not O.GetPrice(sCod, dPrice) Then SK_WSGPRICE = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dH

            sCod = "WGN P-GR050-SD"
            If Not O.GetPrice(sCod, dPrice) Then SK_WSGPRICE = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dH

            SK_WSGPRICE = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_WSGPRICE = O.ToStr(O.ToRound(dKg1 + dKg2 + dKg3 + dKg4 + dKg5, 0, 0.5))
        End If
        oArg.Command = "/OK"
    End Function

    Public Function IsCfgDif(ByVal sBase, ByVal sNewCfg, ByVal sOldCfg, ByVal sCompare)
        'esce nella variabile asZ solo le differenze
        Dim x

        asX = Split(sOldCfg, "|") 'contine la vecchia configurazione
        ' sOldCfg must hold a "|". The part before it is the model, and the part after it is the
        ' comma-separated old code list.
        If sBase <> asX(0) Then IsCfgDif = True : Exit Function 'il modello sta cambiando, sicuramente c'e' differenza
        asX1 = Split(asX(1), ",") 'contine i codici dei pezzi della vecchia configurazione
        asX2 = Split(sNewCfg, ",") 'contine i codici dei pezzi della nuova configurazione (solo quelli che si trovano nel disegno)
        asZ = Split(sCompare, ",") 'in asZ nella prossima riga metteremo solo i differenti

        ' x counts how many of the two lists hold the code, at most once each. Only x = 1 marks a
        ' difference. A code missing from both lists (x = 0) or found in both (x = 2) does not.
        ' Example: compare "A,B", old "A", new "A,B" gives B with x = 1, so the result is True.
        For i = 0 To UBound(asZ)
            'cerco nei vecchi codici l'i-esimo codice del compare
            x = 0
            For x1 = 0 To UBound(asX1)
                If asX1(x1) = asZ(i) Then x = x + 1 : Exit For
            Next x1
            'cerco nei nuovi codici l'i-esimo codice del compare
            For x2 = 0 To UBound(asX2)
                If asX2(x2) = asZ(i) Then x = x + 1 : Exit For
            Next x2
            'adesso devo vedere se l'i-esimo codice del compare e' segnalato presente in entrambe le configurazioni (x=2)
            If x = 1 Then IsCfgDif = True : Exit Function
        Next i
        IsCfgDif = False
    End Function

    Public Function ANZKLAMMERN(ByVal oArg) 'as String
        dH = O.GetValue("DS.OUT.Height")
        dB = O.GetValue("DS.OUT.Width")
        If dH <= 920 Then
            iH = 0
        ElseIf dH <= 1320 Then
            iH = 1
        ElseIf dH <= 2240 Then
            iH = 2
        Else
            iH = 3
        End If
        If dB <= 1120 Then
            iB = 2
        ElseIf dB <= 1930 Then
            iB = 3
        ElseIf dB <= 2850 Then
            iB = 4
        Else
            iB = 5
        End If

        ' Two clamps per width step and per height step. With H 1000 and B 1500, iH = 1 and iB =
        ' 3, so 3*2 + 1*2 = 8.
        ANZKLAMMERN = O.ToStr(iB * 2 + iH * 2)
    End Function

    Public Function BS(ByVal oArg) 'as String
        Dim dX1 As Double, dX2 As Double
        'da ascnd*.txt (interpolate) dalla tabella della valvola miscelatrice 3 vie
        dX1 = O.ToVal(oArg(1))
        dX2 = O.ToVal(oArg(2))
        d = 7.4877650000000004 + -1.372062 * dX1 ^ 2
        ' Rounds half away from zero while keeping the sign. For a product of -2.5: Fix(2.5 + 0.5)
        ' = 3, times Sign -1, gives -3.
        d = Fix(Abs(d * dX2) + 0.5) * Sign(d * dX2)
        BS = O.ToStr(d)

        oArg.Command = "/OK"
    End Function

    Public Function CASINGASSTIME(ByVal oArg) 'as String
        Dim dQtaTime
        Dim iType

        iType = O.GetValue("GD.CT.ID")
        iType = 1

        ' Total panel count across the four panel positions; each panel costs the level-dependent
        ' time.
        dQ = O.GetValue("DS.OUT.Apan11") + O.GetValue("DS.OUT.Apan21")
        dQ = dQ + O.GetValue("DS.OUT.Apan12") + O.GetValue("DS.OUT.Apan22")

        dLProfile = O.ToVal(PROFILELEN(oArg))
        dLomega = O.ToVal(OPROFILELEN(oArg))

        Dim iQta As Integer
        Dim iLevel
        iQta = 0
        ' Adds the profile counts for positions 1 to 4; they are charged per piece below.
        For i As Integer = 1 To 4
            iQta = iQta + O.ToVal(OPROFILEQTA(i))
        Next
        dH = O.GetValue("DS.SE1.OUT.Intheight")

        ' The internal height picks the assembly level used in the time key, e.g. 1000 gives level
        ' 2 and "PAN-ASS-01-2".
        If dH <= 820 Then
            iLevel = 1
        ElseIf dH <= 1300 Then
            iLevel = 2
        Else
            iLevel = 3
        End If

        sKey = "PAN-ASS-01-" & iLevel

        If Not O.GetTime(sKey, dTime) Then CASINGASSTIME = "" : oArg.Command = "/OK" : Exit Function

        dTot = dQ * dTime

        sKey = "PRO-ASS-MIN"
        ' A missing minimum time counts as 0, which disables the floor below.
        If Not O.GetTime(sKey, dQtaTime) Then
            dQtaTime = 0
        End If

        sKey = "PRO-ASS-ALL"
        If Not O.GetTime(sKey, dTime) Then CASINGASSTIME = "" : oArg.Command = "/OK" : Exit Function
        ' Profile time is floored at the minimum. With a length of 3 and a time of 2 against a
        ' minimum of 10, 6 < 10 so 10 is added.
        If dLProfile * dTime < dQtaTime Then
            dTot = dTot + dQtaTime
        Else
            dTot = dTot + dLProfile * dTime
        End If

        sKey = "OMEGA-ASS-ALL"
        If Not O.GetTime(sKey, dTime) Then CASINGASSTIME = "" : oArg.Command = "/OK" : Exit Function
        dTot = dTot + iQta * dTime
        dTot = O.ToRound(dTot, 0, 0.9)

        CASINGASSTIME = O.ToStr(dTot)
    End Function

End Class
