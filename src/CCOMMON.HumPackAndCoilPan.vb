' Computes price, weight and time figures for two assemblies from dimensions and material ids read
' through O.GetValue. The mode is read from oArg.Item(1). Each function builds part quantities
' (width and height in millimetres divided by 1000, times a per-material factor from i_MATKG or
' FA_MATID) in Te variables. For a price it sums those quantities times FA_I_MATPR; for a weight
' it sums the quantities themselves. The result goes through O.ToRound and oArg.Command is set to
' "/OK" on exit; an unrecognised mode returns the default value.
Partial Friend Class CCOMMON

#Region "Variabili private"

    '---

#End Region

#Region "Procedure Pubbliche"

    ''' <summary>
    ''' Handles only the modes "PREZZO" and "PESO"; any other mode returns an empty string.
    ''' </summary>
    Public Function FA_UMID_PACCO(ByVal oArg As Object) As Object
        FA_UMID_PACCO = ""
        Dim ricorr As Object = oArg.Item(1)
        Dim Te1 As Double = 0
        Dim Te2 As Double = 0
        Dim Te3 As Double = 0
        Dim Te4 As Double = 0
        Dim Te5 As Double = 0
        Dim conta As Integer = 1
        Dim intWidth As Object = O.GetValue("SE.OUT.intwidth")
        Dim intHeight As Object = O.GetValue("SE.OUT.intheight")
        Dim vaWDepth As Object = O.GetValue("CO.OUT.wdepth")
        Dim vaMatid4 As Object = O.GetValue("CO.INP.matid4")
        ' Only depths up to 200 can set conta to 2; a depth above 200 falls through and keeps
        ' conta at 1, like depths up to 100.
        If vaWDepth <= 100 Then
            conta = 1
        ElseIf vaWDepth <= 200 Then
            conta = 2
        End If
        ' Example: intWidth 1000 gives Te2 = 0.22 * 1.0 * i_MATKG(vaMatid4, 2).
        Te2 = 220 / 1000 * (intWidth / 1000) * i_MATKG(vaMatid4, 2)
        Te1 += FA_I_MATPR(vaMatid4, 20) * Te2
        ' Te4 and Te5 use trimmed dimensions (height - 60, width - 80) and a factor of 2.
        Te4 = 208 / 1000 * ((intHeight - 60) / 1000) * i_MATKG(vaMatid4, 1.5) * 2
        Te5 = 145 / 1000 * ((intWidth - 80) / 1000) * i_MATKG(vaMatid4, 1.5) * 2
        Te1 += FA_I_MATPR(vaMatid4, 15) * Te5
        Te3 = (0 + 0.05662799999999999) * i_MATKG(vaMatid4, 2)
        ' The doubling must come before Te4 and Te3 are priced below, so that both price and
        ' weight include it; Te5 is already priced and is not doubled.
        If conta = 2 Then
            Te3 *= 2
            Te4 *= 2
        End If
        Te1 += FA_I_MATPR(vaMatid4, 15) * Te4
        Te1 += FA_I_MATPR(vaMatid4, 20) * Te3
        If oArg.Item(1) = "PREZZO" Then
            FA_UMID_PACCO = O.ToRound(Te1, 2, 0.5)
        ElseIf oArg.Item(1) = "PESO" Then
            ' Weight adds the raw quantities, not their prices.
            Dim tPeso As Double = Te2 + Te4 + Te5 + Te3
            FA_UMID_PACCO = O.ToRound(tPeso, 2, 0.5)
        End If
        oArg.Command = "/OK"
    End Function

    ''' <summary>
    ''' Handles the modes "PREZZO", "TIMEA", "TIMEL" and "PESO"; any other mode returns 0.0.
    ''' </summary>
    Public Function FA_Vasca_Batt(ByVal oArg As Object) As Object
        '------------------------
        '06/08/2012 Calcolo variabili miste per piano drainer
        '06/08/2009 Gestione rinforzo tubolare per piani drainer
        '------------------------
        FA_Vasca_Batt = 0.0
        Dim sWidth As Object = O.GetValue("SE.OUT.IntWidth")
        Dim sHeight As Object = O.GetValue("SE.OUT.IntHeight")
        Dim Matid As Object = i_MATID()
        Dim nMatid As Object = O.GetValue("SC.INP.matid")
        Dim nDrpId As Object = O.GetValue("SC.INP.drpid")
        Dim nMatid6 As Object = O.GetValue("GD.CQ.matid6")
        Dim nScWidth As Object = O.GetValue("SC.OUT.width")
        Dim nScDepth As Object = O.GetValue("SC.OUT.depth")
        Dim Te1 As Double = 0
        Dim Te2 As Double = 0
        Dim Te3 As Double = 0
        Dim Te4 As Double = 0
        Dim Te5 As Double = 0
        Dim Te6 As Double = 0
        Dim Te7 As Double = 0
        Dim Te8 As Double = 0
        Dim Te9 As Double = 0
        Dim Tw1 As Integer = 15
        Dim Tw2 As Integer = 15
        '
        'Parametri tubolare
        '
        If sHeight > 1200 Then
            ' Tw1 is passed as the second argument to FA_MATID and FA_I_MATPR for the Te2 and Te4
            ' pieces.
            Tw1 = 20
        End If
        '---
        Dim Tc1 As Integer = 160
        Dim Tc2 As Integer = 60
        ' Te1 is a fixed 160 x 60 piece times 4. Te2 is (width - 10) x 210 times 2, and Te4 is
        ' (width - 4) x 52 times 2. Example: width 1000 gives Te2 = 0.99 * 0.21 * FA_MATID(Matid,
        ' Tw1) * 2.
        Te1 = (Tc1 / 1000 * Tc2 / 1000) * FA_MATID(Matid, 20) * 4
        Te7 = FA_I_MATPR(Matid, 20) * Te1
        Tc1 = (sWidth - 10)
        Tc2 = 210
        Te2 = (Tc1 / 1000 * Tc2 / 1000) * FA_MATID(Matid, Tw1) * 2
        Te6 = FA_I_MATPR(Matid, Tw1) * Te2
        Tc1 = (sWidth - 4)
        Tc2 = 52
        Te4 = (Tc1 / 1000 * Tc2 / 1000) * FA_MATID(Matid, Tw1) * 2
        Te5 = FA_I_MATPR(Matid, Tw1) * Te4
        '---
        Tc1 = (nScDepth + 120)
        Tc2 = (nScWidth + 93)
        ' Tw2 becomes 20 when either SC dimension exceeds 1600; nDrpId 6 always forces 20 and uses
        ' smaller allowances.
        If nScDepth > 1600 Or nScWidth > 1600 Then Tw2 = 20
        If nDrpId = 6 Then
            Tc1 = (nScDepth + 100)
            Tc2 = (nScWidth + 90)
            Tw2 = 20
        End If
        ' For nDrpId 1 the material comes from nMatid6: 2 or 6 map to 2, 3 maps to 3, and anything
        ' else maps to 4.
        If nDrpId = 1 Then
            Select Case nMatid6
                Case 2, 6
                    nMatid = 2
                Case 3
                    nMatid = 3
                Case Else
                    nMatid = 4
            End Select
        End If
        Select Case nDrpId
            Case 1
                ' Case 1 prices with code 999 and no 1.35 factor; the other cases apply 1.35 with
                ' Tw2.
                Te8 = ((Tc1 / 1000 * (Tc2 / 1000)) * FA_MATID(nMatid, 999))
                Te9 += FA_I_MATPR(nMatid, 999) * Te8
            Case 6
                '
                'Lastra in alluminio
                '---
                Te8 = ((Tc1 / 1000 * (Tc2 / 1000)) * FA_MATID(nMatid, Tw2) * 1.35)
                Te9 += FA_I_MATPR(nMatid, Tw2) * Te8
            Case Else
                Te8 = ((Tc1 / 1000 * (Tc2 / 1000)) * FA_MATID(nMatid, Tw2) * 1.35)
                Te9 += FA_I_MATPR(nMatid, Tw2) * Te8
        End Select
        If oArg.Item(1) = "PREZZO" Then
            ' The price adds different parts per nDrpId: case 1 adds none, case 6 adds Te6, and
            ' the others add Te7 and Te5.
            Select Case nDrpId
                Case 1
                Case 6
                    Te9 += Te6
                Case Else
                    Te9 += Te7 + Te5
            End Select
            FA_Vasca_Batt = O.ToRound(Te9, 2, 0.5)
        ElseIf oArg.Item(1) = "TIMEA" Then
            'Assemblaggio
            Dim p1 As Double = -589.765970967826
            Dim p2 As Double = 6.24073104734126
            Dim p3 As Double = -0.0990483473506418
            Dim p4 As Double = -0.0115904968970444
            Dim p5 As Double = 0.000172939707958808
            Dim p6 As Double = -0.000137761388284266
            Dim p7 As Double = 0.00000679253472346833
            Dim p8 As Double = -0.0000000238818435566894
            Dim p9 As Double = 0.0000000300723065877744
            Dim p10 As Double = 0.000000160448163209495
            'Assemblaggio lunghezza max 800
            If nScDepth <= 800 Then
                Dim sL As Object = (p1 + p2 * nScDepth + p3 * sWidth + p4 * nScDepth ^ 2 + p5 * sWidth ^ 2 + p6 * nScDepth * sWidth +
                          p7 * nScDepth ^ 3 + p8 * sWidth ^ 3 + p9 * nScDepth * sWidth ^ 2 + p10 * nScDepth ^ 2 * sWidth)
                FA_Vasca_Batt = O.ToRound(60 * sL / 1000, 0, 0.5)
            Else
                ' Fix(x + 0.999999) rounds up. Depth 1700 gives 3 segments of about 566.7; the
                ' polynomial is evaluated for one segment and multiplied by 3.
                Dim sLLong As Object = Fix(nScDepth / 800 + 0.999999)
                nScDepth = (nScDepth / sLLong)
                Dim sL As Object = (p1 + p2 * nScDepth + p3 * sWidth + p4 * nScDepth ^ 2 + p5 * sWidth ^ 2 + p6 * nScDepth * sWidth +
                          p7 * nScDepth ^ 3 + p8 * sWidth ^ 3 + p9 * nScDepth * sWidth ^ 2 + p10 * nScDepth ^ 2 * sWidth)
                ' Restores nScDepth to the full depth after the per-segment evaluation.
                nScDepth = (nScDepth * sLLong)
                FA_Vasca_Batt = O.ToRound(60 * sL * sLLong / 1000, 0, 0.5)
            End If
        ElseIf oArg.Item(1) = "TIMEL" Then
            Dim f1 As Double = 0.00000000000219845880255667
            Dim f2 As Double = -0.0000000187129456150989
            Dim f3 As Double = 0.0000592969774525107
            Dim f4 As Double = -0.0387435329373315
            Dim f5 As Double = 88.8799181646085
            ' Time depends on width only: a quartic in width, scaled by 1.35.
            Dim l As Object = ((f1 * sWidth ^ 4 + f2 * sWidth ^ 3 + f3 * sWidth ^ 2 + f4 * sWidth + f5) * 1.35)
            FA_Vasca_Batt = O.ToRound(60 * l / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "PESO" Then
            ' The weight sums the quantities that belong to each nDrpId.
            Select Case nDrpId
                Case 1
                    Te3 = Te4 + Te8
                Case 6
                    Te3 = Te8 + Te2
                Case Else
                    Te3 = Te1 + Te4 + Te8
            End Select
            FA_Vasca_Batt = O.ToRound(Te3, 2, 0.5)
        End If
        oArg.Command = "/OK"
    End Function

#End Region

End Class
