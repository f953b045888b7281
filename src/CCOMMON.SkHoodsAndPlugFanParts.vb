Partial Friend Class CCOMMON

#Region "10041-SK_INTAKEHOOD"
    Function SK_INTAKEHOOD(ByVal oArg)
        dW = O.GetValue("SC.CAD.TsizeA") / 1000 'lunghezza cappa (direzione flusso)
        dH = O.GetValue("SC.CAD.TsizeB") / 1000 'larghezza cappa (direzione perpendicolare al flusso)
        iQta = O.GetValue("SC.CAD.TQta") 'NUMERO DI CAPPE
        dL = O.GetValue("SC.OUT.Depth") / 1000 'ALTEZZA LATERALE CAPPA (PARALLELA AL FLUSSO)

        iMat = O.GetValue("SC.INP.MatID")
        If iMat = 2 Or iMat = 3 Then
            iMatFrame = 2
        Else
            iMatFrame = 1
        End If

        'qta telai da mettere appoggiate a terra perpendicolari al flusso
        'Corrections 22.09.2023 | H/L
        iQta = Fix(dH / dL) ' dW === Length
        If iQta = 0 Then iQta = 1
        ' A leftover of more than half a depth adds one more frame. With dH 2.6 and dL 1 this
        ' gives 2 + 1 = 3; with dH 2.5 the leftover of 0.5 is not more than half, so it stays 2.
        If dH - iQta * dL > dL / 2 Then iQta = iQta + 1
        ' Keep the full width, because the frame perimeter and the gasket use the whole hood while
        ' dH becomes the width of one section.
        dHt = dH
        dH = dH / iQta
        dFrame = (dW + dHt) * 2

        'Kg1 e 2 telai inclinati rettangolari x piastre sottostanti e prolunga ingresso
        dKg1 = (0.2 * (dH + dW) + dL * dH + 2 * dW * dH) * i_MATKG(iMat, 0.8) * iQta
        dKg2 = 0
        dKg3 = 0
        'kg4 guarnizione morbida
        Part4Code = "WGN RETE-GR-02" 'guarnizione morbida
        Part4Qta = dW * dHt
        dKg4 = dW * dHt

        ' Argument "PRS" returns a price; any other value returns the total weight.
        If oArg.Item(1) = "PRS" Then
            dPriceT = 0
            sCod = "SH-" & i_MATCOD(iMat) & "-000"
            ' If a price is missing, return an empty string but still report /OK.
            If Not O.GetPrice(sCod, dPrice) Then SK_INTAKEHOOD = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dKg1
            If Not O.GetPrice(Part4Code, dPrice) Then SK_INTAKEHOOD = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * Part4Qta
            ' Prices are rounded to 2 decimals, while weights are rounded to whole kilograms.
            SK_INTAKEHOOD = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_INTAKEHOOD = O.ToStr(O.ToRound(dKg1 + dKg2 + dKg3 + dKg4, 0, 0.5))
        End If

        oArg.Command = "/OK"
    End Function
#End Region

#Region "10041-SK_OUTLETHOOD"
    Function SK_OUTLETHOOD(ByVal oArg)
        dW = O.GetValue("SC.CAD.TsizeA") / 1000 'lunghezza camino (direzione flusso)
        dH = O.GetValue("SC.CAD.TsizeB") / 1000 'larghezza camino (direzione perpendicolare al flusso)
        iQta = O.GetValue("SC.CAD.TQta") 'NUMERO DI CAPPE
        dL = O.GetValue("SC.OUT.Depth") / 1000 'ALTEZZA LATERALE CAMINO (PARALLELA AL FLUSSO)

        iMat = O.GetValue("SC.INP.MatID")
        If iMat = 2 Or iMat = 3 Then
            iMatFrame = 2
        Else
            iMatFrame = 1
        End If

        dFrame = (dW + dH) * 2

        'Kg1 e 2 piastre rettangolari sottostanti e ingresso fondo
        dKg1 = (0.2 * (dH + dW) + dL * dH + 2 * dW * dH) * i_MATKG(iMat, 0.8)
        dKg2 = 0
        dKg3 = 0
        'kg4 guarnizione morbida
        Part4Code = "WGN RETE-GR-02" 'guarnizione morbida
        Part4Qta = dW * dH
        dKg4 = dW * dH

        If oArg.Item(1) = "PRS" Then
            dPriceT = 0
            sCod = "SH-" & i_MATCOD(iMat) & "-000"
            If Not O.GetPrice(sCod, dPrice) Then SK_OUTLETHOOD = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * dKg1
            If Not O.GetPrice(Part4Code, dPrice) Then SK_OUTLETHOOD = "" : oArg.Command = "/OK" : Exit Function
            dPriceT = dPriceT + dPrice * Part4Qta
            SK_OUTLETHOOD = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_OUTLETHOOD = O.ToStr(O.ToRound(dKg1 + dKg2 + dKg3 + dKg4, 0, 0.5))
        End If

        oArg.Command = "/OK"
    End Function
#End Region

#Region "10041-SK_PLUGFANFIXINGPARTS"
    Function SK_PLUGFANFIXINGPARTS(ByVal oArg) 'Parti Fissaggio Inducenti Assiali
        iMat = i_MATID()
        ' Material 5 is treated as material 1 for these parts.
        If iMat = 5 Then iMat = 1
        'DIMENSIONI BOCCA DI PROVA ANEMOMETRICA
        'Corrections 19/10/2023
        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")
        dSupH = O.GetValue("SE.CO1.CAD.sdbshei") 'altezza esterna supporto troncoconico INCLUSO SEMIANELLO
        dBfrm = O.GetValue("SE.CO1.CAD.bfrmhei") 'ingombro anello diffusore
        ' Diffuser ring space sets the support width: up to 40 gives 40, up to 65 gives 50, above
        ' that gives 80. For example, 60 gives 50.
        If dBfrm <= 40 Then
            dSupW = 40
        ElseIf dBfrm <= 65 Then
            dSupW = 50
        Else
            dSupW = 80
        End If

        'Anemometric pitot hole dimensions
        iMont = O.GetValue("SE.CO1.CAD.Mount") '2=in uscita a parete, 1=in uscita a soffitto
        dWf = O.GetValue("SE.CO1.OUT.SizeA")
        Dim dHf As Object = O.GetValue("SE.CO1.OUT.SizeB")
        iFans = O.GetValue("SE.CO1.INP.Fqta") 'quantità ventilatori

        ' Only mount 2 gets the cone and ring parts; other mounts leave dKg1 and dKg2 at zero.
        If iMont = 2 Then
            If dSupH > dSupW Then
                If dSupW <= 40 Then
                    dGrH = 40
                ElseIf dSupW <= 50 Then
                    dGrH = 50
                Else
                    dGrH = 80
                End If
                ' Subtract the ring height only when the support is at least that tall, so the
                ' height never goes negative.
                If dSupH >= dGrH Then dSupH = dSupH - dGrH
            Else
                dGrH = 0
            End If

            'tubo troncoconico CODICI VCASxxxx (x2)
            dKg1 = (((dSupH * 2 + dSupW + 50) / 1000) * dW / 1000) * 2 * i_MATKG(iMat, 2)
            If dGrH <> 0 Then
                dKg1 = dKg1 + (((dGrH / 1000) * 3) * 2) * i_MATKG(iMat, 2) 'anello diffusore
                'Se INT-64-MOD B-100
                If dGrH = 40 Then
                    dKg2 = ((2.1 * dW) / 1000) * 2 'piattine forate
                    ' Codes ending in N are for materials 2 and 3; all others use V.
                    If iMat = 2 Or iMat = 3 Then SGrCod = "FORO 40-40-2 N" Else SGrCod = "FORO 40-40-2 V"
                ElseIf dGrH = 50 Then
                    dKg2 = ((3.1 * dW) / 1000) * 2 'piattine forate
                    If iMat = 2 Or iMat = 3 Then SGrCod = "FORO 50-50-2 N" Else SGrCod = "FORO 50-50-2 V"
                Else
                    dKg2 = ((7.1 * dW) / 1000) * 2 'piattine forate
                    If iMat = 2 Or iMat = 3 Then SGrCod = "FORO 80-80-2 N" Else SGrCod = "FORO 80-80-2 V"
                End If
            End If
        Else
            dKg1 = 0
            dKg2 = 0
        End If
        'Griglia di protezione antiintrusione
        dKgW = 0
        ' The grille is added only when VFSHEETPAN returns 1; otherwise dKgW stays 0 and adds no
        ' cost.
        If O.Execute("VFSHEETPAN") = 1 Then
            'boccaporto a parete QUADRATO
            dQmW = dH / 1000 * dW / 1000
            If O.GetValue("SE.OUT.IntHeight") > 1240 Or oArg.Item(1) <> "PRS" Then  'deve essere PRS
                dQmW = dQmW - iFans * (O.GetValue("SE.CO1.OUT.SizeA") / 1000 * O.GetValue("SE.CO1.OUT.SizeB") / 1000)
            End If
            ' The grille uses its own material (MatID2), not iMat.
            iMatInt = O.ToVal(O.Execute("SEMAT", "MatID2", 0))
            dKgW = dQmW * i_MATKG(iMatInt, 2)
        End If

        If oArg.Item(1) = "PRS" Then
            dPriceT = 0
            'tubo cono e anello diffusore
            If dKg1 <> 0 Then
                sCod = "SH-" & i_MATCOD(iMat) & "-000"
                If Not O.GetPrice(sCod, dPrice) Then SK_PLUGFANFIXINGPARTS = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * dKg1
            End If
            'graticola
            If dKgW <> 0 Then
                sCod = "SH-" & i_MATCOD(iMatInt) & "-000"
                If Not O.GetPrice(sCod, dPrice) Then SK_PLUGFANFIXINGPARTS = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * dKgW
            End If
            ' Look up the strip price only when strips were computed, because SGrCod is set only
            ' on that path.
            If dKg2 <> 0 Then
                If Not O.GetPrice(SGrCod, dPrice) Then SK_PLUGFANFIXINGPARTS = "" : oArg.Command = "/OK" : Exit Function
                dPriceT = dPriceT + dPrice * dKg2
            End If
            SK_PLUGFANFIXINGPARTS = O.ToStr(O.ToRound(dPriceT, 2, 0.5))
        Else
            SK_PLUGFANFIXINGPARTS = O.ToStr(O.ToRound(dKg1 + dKg2 + dKgW, 0, 0.5))
        End If

        oArg.Command = "/OK"
    End Function
#End Region

End Class
