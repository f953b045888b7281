' Works out either a price or a weight for a filter rail assembly, depending on the first argument
' item. Each function reads the interior width and height, builds an article code for each of
' three filter stages that has a nonzero quantity, and estimates a sheet-metal weight from the two
' dimensions. A "PRS" request adds up price-list values. Any other request adds up weights. Both
' functions reset the shared class fields they use on every call, and they differ only in the
' filter code prefix and in how the material is chosen.
Partial Friend Class CCOMMON

#Region "Private"
#End Region

#Region "Sistema"
    ''' <summary>
    ''' Always sets oArg.Command to "/OK", even when a lookup fails and the result is an empty
    ''' string.
    ''' </summary>
    Public Function SK_FILTERAILSAF(oArg As Object) As Object

        ' dW and dH are shared class fields, so they are read fresh here before any calculation
        ' uses them.
        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")
        dKg1 = 0
        dKg3 = 0
        dSCod1 = ""
        dSCod2 = ""
        dSCod3 = ""
        iQta1 = 0
        iQta2 = 0
        iQta3 = 0
        iMat = 2

        Dim n As Object
        Dim dPrice As Double
        Dim sCod1 As Object, sCod2 As Object, sCod3 As Object

        Dim i As Object = Fix(dH / 592)
        If i = 0 Then i = 1
        If dH - (i * 593) >= 287 Then i += 1
        Dim j As Object = Fix(dW / 592)
        If j = 0 Then j = 1
        If dW - (j * 593) >= 287 Then j += 1


        ' The stage quantity decides two things: whether sCod1 is ever assigned, and whether it is
        ' later priced or weighed. The guards further down must keep matching this one.
        iQta1 = O.GetValue("CO.OUT.STP1.Fqta")

        If iQta1 <> 0 Then
            Dim dSizeFA As Object
            Dim dSizeFB As Object

            dSizeFA = O.GetValue("CO.OUT.STP1.SizeFA")
            dSizeFB = O.GetValue("CO.OUT.STP1.SizeFB")
            ' The article code is the fixed prefix followed by the text i_FilterRA builds from the
            ' stage's two sizes.
            sCod1 = "FZ-RA " & i_FilterRA(dSizeFA, dSizeFB, 0)
        End If

        iQta2 = O.GetValue("CO.OUT.STP2.Fqta")
        If iQta2 <> 0 Then
            Dim dSizeFA As Object
            Dim dSizeFB As Object

            dSizeFA = O.GetValue("CO.OUT.STP2.SizeFA")
            dSizeFB = O.GetValue("CO.OUT.STP2.SizeFB")
            sCod2 = "FZ-RA " & i_FilterRA(dSizeFA, dSizeFB, 0)
        End If

        iQta3 = O.GetValue("CO.OUT.STP3.Fqta")
        If iQta3 <> 0 Then
            Dim dSizeFA As Object
            Dim dSizeFB As Object

            dSizeFA = O.GetValue("CO.OUT.STP3.SizeFA")
            dSizeFB = O.GetValue("CO.OUT.STP3.SizeFB")
            sCod3 = "FZ-RA " & i_FilterRA(dSizeFA, dSizeFB, 0)
        End If

        ' Takes the remainder of the width after whole 305 steps, adds 0.2, and multiplies by the
        ' height in metres and the i_MATKG factor. For example, with dW = 1000 and dH = 800: 1000
        ' − 3·305 = 85, then (0.085 + 0.2) · 0.8 = 0.228 times the factor.
        dKg1 += (((dW - (Fix(dW / 305) * 305)) / 1000 + 0.2) * dH / 1000 * i_MATKG(iMat, 0.8))
        ' Same formula with the axes swapped. For dH = 800 and dW = 1000: 800 − 2·305 = 190, then
        ' (0.19 + 0.2) · 1.0 = 0.39, giving a total of 0.618 times the factor.
        dKg1 += (((dH - (Fix(dH / 305) * 305)) / 1000 + 0.2) * dW / 1000 * i_MATKG(iMat, 0.8))

        ' The price branch never reads filter weights, and the weight branch below never reads
        ' prices.
        If oArg.Item(1) = "PRS" Then   ' prezzo
            Dim oPrice As Double = 0
            Dim sCod As String = "SH-" & i_MATCOD(iMat) & "-000"
            ' The sheet price is per unit of dKg1, while the filter prices further down are
            ' multiplied by piece counts.
            If Not O.GetPrice(sCod, dPrice) Then SK_FILTERAILSAF = "" : oArg.Command = "/OK" : Exit Function
            oPrice += (dPrice * dKg1)

            If iQta1 <> 0 Then
                If Not O.GetPrice(sCod1, dPrice) Then SK_FILTERAILSAF = "" : oArg.Command = "/OK" : Exit Function
                oPrice += (dPrice * iQta1)
            End If
            If iQta2 <> 0 Then
                If Not O.GetPrice(sCod2, dPrice) Then SK_FILTERAILSAF = "" : oArg.Command = "/OK" : Exit Function
                oPrice += (dPrice * iQta2)
            End If
            If iQta3 <> 0 Then
                If Not O.GetPrice(sCod3, dPrice) Then SK_FILTERAILSAF = "" : oArg.Command = "/OK" : Exit Function
                oPrice += (dPrice * iQta3)
            End If

            ' The price is rounded to two decimals, whereas the weight result is rounded to zero
            ' decimals.
            SK_FILTERAILSAF = O.ToStr(O.ToRound(oPrice, 2, 0.5))
            GoTo Uscita
        End If

        If iQta1 <> 0 Then
            ' A failed weight lookup ends the call with an empty string instead of a partial
            ' total.
            If Not O.GetKg(sCod1, n) Then SK_FILTERAILSAF = "" : oArg.Command = "/OK" : Exit Function
            dKg3 += (n * iQta1)
        End If
        If iQta2 <> 0 Then
            If Not O.GetKg(sCod2, n) Then SK_FILTERAILSAF = "" : oArg.Command = "/OK" : Exit Function
            dKg3 += (n * iQta2)
        End If
        If iQta3 <> 0 Then
            If Not O.GetKg(sCod3, n) Then SK_FILTERAILSAF = "" : oArg.Command = "/OK" : Exit Function
            dKg3 += (n * iQta3)
        End If

        SK_FILTERAILSAF = O.ToStr(O.ToRound(dKg1 + dKg3, 0, 0.5))

Uscita:
        ' Both successful paths arrive here, so the command is set in exactly one place for them.
        oArg.Command = "/OK"
        Exit Function

    End Function

    ''' <summary>
    ''' Mirrors SK_FILTERAILSAF step for step, but uses the "AKZ PLATTE " code prefix and takes the
    ''' material from i_MATID instead of the fixed value 2.
    ''' </summary>
    Public Function SK_FILTERAILSAK(oArg As Object) As Object

        dW = O.GetValue("SE.OUT.IntWidth")
        dH = O.GetValue("SE.OUT.IntHeight")
        dKg1 = 0.0#
        dKg3 = 0.0#
        dSCod1 = ""
        dSCod2 = ""
        dSCod3 = ""
        iQta1 = 0.0#
        iQta2 = 0.0#
        iQta3 = 0.0#
        ' The material chosen here feeds both the i_MATKG weight factor and the sheet code built
        ' by i_MATCOD.
        iMat = i_MATID()

        Dim n As Double
        Dim dPrice As Double
        Dim sCod1 As Object, sCod2 As Object, sCod3 As Object

        Dim i As Object = Fix(dH / 592)
        If i = 0 Then i = 1
        If dH - (i * 593) >= 287 Then i += 1
        Dim j As Object = Fix(dW / 592)
        If j = 0 Then j = 1
        If dW - (j * 593) >= 287 Then j += 1


        iQta1 = O.GetValue("CO.OUT.STP1.Fqta")

        If iQta1 <> 0 Then
            Dim dSizeFA As Object
            Dim dSizeFB As Object

            dSizeFA = O.GetValue("CO.OUT.STP1.SizeFA")
            dSizeFB = O.GetValue("CO.OUT.STP1.SizeFB")
            sCod1 = "AKZ PLATTE " & i_FilterRA(dSizeFA, dSizeFB, 0)
        End If

        iQta2 = O.GetValue("CO.OUT.STP2.Fqta")
        If iQta2 <> 0 Then
            Dim dSizeFA As Object
            Dim dSizeFB As Object

            dSizeFA = O.GetValue("CO.OUT.STP2.SizeFA")
            dSizeFB = O.GetValue("CO.OUT.STP2.SizeFB")
            sCod2 = "AKZ PLATTE " & i_FilterRA(dSizeFA, dSizeFB, 0)
        End If

        iQta3 = O.GetValue("CO.OUT.STP3.Fqta")
        If iQta3 <> 0 Then
            Dim dSizeFA As Object
            Dim dSizeFB As Object

            dSizeFA = O.GetValue("CO.OUT.STP3.SizeFA")
            dSizeFB = O.GetValue("CO.OUT.STP3.SizeFB")
            sCod3 = "AKZ PLATTE " & i_FilterRA(dSizeFA, dSizeFB, 0)
        End If

        ' Same remainder-based sheet weight as in SK_FILTERAILSAF, but using the material picked
        ' by i_MATID.
        dKg1 += (((dW - (Fix(dW / 305) * 305)) / 1000 + 0.2) * dH / 1000 * i_MATKG(iMat, 0.8))
        dKg1 += (((dH - (Fix(dH / 305) * 305)) / 1000 + 0.2) * dW / 1000 * i_MATKG(iMat, 0.8))

        If oArg.Item(1) = "PRS" Then   ' prezzo
            Dim oPrice As Double = 0
            Dim sCod As String = "SH-" & i_MATCOD(iMat) & "-000"
            ' Any price lookup that fails ends the call early with an empty result.
            If Not O.GetPrice(sCod, dPrice) Then SK_FILTERAILSAK = "" : oArg.Command = "/OK" : Exit Function
            oPrice += (dPrice * dKg1)

            If iQta1 <> 0 Then
                If Not O.GetPrice(sCod1, dPrice) Then SK_FILTERAILSAK = "" : oArg.Command = "/OK" : Exit Function
                oPrice += (dPrice * iQta1)
            End If
            If iQta2 <> 0 Then
                If Not O.GetPrice(sCod2, dPrice) Then SK_FILTERAILSAK = "" : oArg.Command = "/OK" : Exit Function
                oPrice += (dPrice * iQta2)
            End If
            If iQta3 <> 0 Then
                If Not O.GetPrice(sCod3, dPrice) Then SK_FILTERAILSAK = "" : oArg.Command = "/OK" : Exit Function
                oPrice += (dPrice * iQta3)
            End If

            SK_FILTERAILSAK = O.ToStr(O.ToRound(oPrice, 2, 0.5))
            GoTo Uscita
        End If

        If iQta1 <> 0 Then
            If Not O.GetKg(sCod1, n) Then SK_FILTERAILSAK = "" : oArg.Command = "/OK" : Exit Function
            dKg3 += (n * iQta1)
        End If
        If iQta2 <> 0 Then
            If Not O.GetKg(sCod2, n) Then SK_FILTERAILSAK = "" : oArg.Command = "/OK" : Exit Function
            dKg3 += (n * iQta2)
        End If
        If iQta3 <> 0 Then
            If Not O.GetKg(sCod3, n) Then SK_FILTERAILSAK = "" : oArg.Command = "/OK" : Exit Function
            dKg3 += (n * iQta3)
        End If

        ' The sheet weight plus the summed filter weights, rounded to a whole number.
        SK_FILTERAILSAK = O.ToStr(O.ToRound(dKg1 + dKg3, 0, 0.5))

Uscita:
        oArg.Command = "/OK"
        Exit Function

    End Function

#End Region

End Class
