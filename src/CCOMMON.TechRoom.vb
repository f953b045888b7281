' Prices, weighs or times a technical compartment from a command and a "WxDxH" dimension string in
' millimetres. Sheet parts are added to price and weight as area times the values from FA_MATID
' and FA_I_MATPR. Coded items with metre or piece quantities are also added, using weight and
' price looked up per code. The command then picks which total is rounded and returned: price,
' weight, or one of two time polynomials. oArg.Command is set to "/OK" before every return.
Imports System.Math

Partial Friend Class CCOMMON

    Public Function FA_Vano_Tecnico(oArg As Object) As Object
        Dim j As Integer, result As Object = ""
        Dim comando As String
        ' oArg.Item(1) holds the command and oArg.Item(2) holds the dimensions, for example
        ' "1000x600x2120".
        comando = oArg.Item(1)
        Dim dimensioni As String
        dimensioni = oArg.Item(2)

        Dim larghezza As String
        ' Fields are taken in width, depth, height order, so a string with fewer than three "x"
        ' parts fails on the missing index.
        larghezza = Split(dimensioni, "x")(0)
        Dim profondita As String
        profondita = Split(dimensioni, "x")(1)
        Dim altezza As String
        altezza = Split(dimensioni, "x")(2)


        Dim prezzo As Double
        Dim peso As Double
        Dim nElementi As Double

        Dim riduzione As Integer
        riduzione = 120
        ' The text is converted for the subtraction and stored back as text, so "2120" becomes
        ' "2000". All later formulas use this reduced height.
        altezza = altezza - riduzione

        prezzo = 0
        peso = 0
        nElementi = 0
        ' There are ten slots, and nElementi counts the filled ones. Four are filled here, and the
        ' pricing loop reads only those.
        Dim codici(9) As String
        Dim quantita(9) As Double
        Dim matId As Object
        matId = O.GetValue("AC.OUT.matid")

        codici(nElementi) = "Angolo_VT"
        quantita(nElementi) = 4
        nElementi = nElementi + 1


        Dim lato1 As Double
        Dim lato2 As Integer
        Dim pesoPezzo As Object
        ' With height 2000 this gives 1895 × 61 mm, or 0.1156 m². The factor 2 counts two
        ' identical pieces.
        lato1 = altezza - 5 - 100
        lato2 = 61
        pesoPezzo = lato1 / 1000 * lato2 / 1000 * FA_MATID(1, 20) * 2
        prezzo = prezzo + FA_I_MATPR(1, 20) * pesoPezzo
        peso = peso + pesoPezzo

        codici(nElementi) = "PRO-P30"
        ' Quantities are stored as Double, so the metre length is kept as computed. For
        ' example, a width of 1000 gives 0.9 × 2 = 1.8.
        quantita(nElementi) = (larghezza - 100) / 1000 * 2


        nElementi = nElementi + 1
        codici(nElementi) = "PRO-P30"
        quantita(nElementi) = (altezza - 100) / 1000 * 2


        nElementi = nElementi + 1
        codici(nElementi) = "PRO-P30"
        quantita(nElementi) = (profondita - 50) / 1000 * 4
        nElementi = nElementi + 1


        ' Each sheet piece converts its millimetre sides to metres before multiplying. Width 1000
        ' gives 992 × 172 mm.
        lato1 = larghezza - 60 + 52
        lato2 = 172
        pesoPezzo = lato1 / 1000 * lato2 / 1000 * FA_MATID(1, 20)
        prezzo = prezzo + FA_I_MATPR(1, 20) * pesoPezzo
        peso = peso + pesoPezzo

        lato1 = profondita
        lato2 = 172
        pesoPezzo = lato1 / 1000 * lato2 / 1000 * FA_MATID(1, 20) * 2
        prezzo = prezzo + FA_I_MATPR(1, 20) * pesoPezzo
        peso = peso + pesoPezzo

        lato1 = larghezza - 60 + 52
        lato2 = 92
        pesoPezzo = lato1 / 1000 * lato2 / 1000 * FA_MATID(1, 20)
        prezzo = prezzo + FA_I_MATPR(1, 20) * pesoPezzo
        peso = peso + pesoPezzo


        ' Mixing text and a number with + adds numerically here. Width 1000 and depth 600 give
        ' 1050 × 661 mm.
        lato1 = larghezza + 4 + 46
        lato2 = profondita + 61
        pesoPezzo = lato1 / 1000 * lato2 / 1000 * FA_MATID(matId, 10)
        prezzo = prezzo + FA_I_MATPR(matId, 10) * pesoPezzo
        peso = peso + pesoPezzo

        Dim superficieEsterna As Double
        Dim superficieInterna As Double
        Dim superficieNetta As Double

        ' Three areas are gathered for the back and both sides: an inner panel, an outer panel and
        ' a net area. With W=1000 and H=2000 the back adds 0.964×1.954, 0.950×1.980 and
        ' 0.940×1.940 m².
        lato1 = larghezza - 60 + 24
        lato2 = altezza - 60 + 14
        superficieInterna = superficieInterna + lato1 / 1000 * lato2 / 1000
        lato1 = larghezza - 60 + 10
        lato2 = altezza - 60 + 40
        superficieEsterna = superficieEsterna + lato1 / 1000 * lato2 / 1000
        lato1 = larghezza - 60
        lato2 = altezza - 60

        superficieNetta = superficieNetta + lato1 / 1000 * lato2 / 1000

        ' The side terms are doubled for the two sides. Depth 600 gives a net side of 0.570 ×
        ' 1.940 m² each.
        lato1 = profondita - 30 + 15
        lato2 = altezza - 60 + 15
        superficieInterna = superficieInterna + lato1 / 1000 * lato2 / 1000 * 2
        lato1 = profondita - 30 + 41
        lato2 = altezza - 60 + 41
        superficieEsterna = superficieEsterna + lato1 / 1000 * lato2 / 1000 * 2
        lato1 = profondita - 30
        lato2 = altezza - 60

        superficieNetta = superficieNetta + lato1 / 1000 * lato2 / 1000 * 2


        ' The inner and outer panels use the same material arguments (matId, 6) for both weight
        ' and price.
        pesoPezzo = superficieInterna * FA_MATID(matId, 6)

        prezzo = prezzo + FA_I_MATPR(matId, 6) * pesoPezzo
        peso = peso + pesoPezzo

        pesoPezzo = superficieEsterna * FA_MATID(matId, 6)
        prezzo = prezzo + FA_I_MATPR(matId, 6) * pesoPezzo
        peso = peso + pesoPezzo


        pesoPezzo = superficieNetta * FA_MATID(101, 30)
        prezzo = prezzo + FA_I_MATPR(101, 999) * pesoPezzo
        peso = peso + pesoPezzo


        ' For PREZZO or PESO, the function returns an empty result on the first code whose
        ' price or weight lookup fails. It still sets "/OK". Other commands ignore these
        ' lookup failures.
        For j = 0 To nElementi - 1
            ' kgElemento is reset on each pass, so a failed lookup under a non-PESO command
            ' contributes zero.
            Dim kgElemento As Double = 0
            If Not O.GetKg(codici(j), kgElemento) Then
                If comando = "PESO" Then
                    result = ""
                    oArg.Command = "/OK"
                    Return result
                End If
                kgElemento = 0
            End If

            ' Each code adds its per-unit weight and price times its quantity, on top of the sheet
            ' totals above.
            peso = peso + kgElemento * quantita(j)
            Dim prezzoElemento As Object
            If Not O.GetPrice(codici(j), prezzoElemento) Then
                If comando = "PREZZO" Then
                    result = ""
                    oArg.Command = "/OK"
                    Return result
                End If
                prezzoElemento = 0
            End If
            prezzo = prezzo + prezzoElemento * quantita(j)

        Next

        ' Price and weight are rounded to two decimals. The time results are rounded to whole
        ' numbers. A command that matches no branch returns the initial empty string.
        If comando = "PREZZO" Then
            result = O.ToRound(prezzo, 2, 0.5)
        ElseIf comando = "TIMEA" Then
            Dim k5 As Double
            Dim k4 As Double

            Dim k2 As Double
            Dim k7 As Double
            Dim k0 As Double
            Dim k6 As Double
            Dim k1 As Double
            Dim k3 As Double
            Dim k10 As Double
            Dim k9 As Double
            Dim k8 As Double
            Dim nParti As Integer
            k10 = 0.0000295635653914258
            k9 = -0.00260452588762152
            k8 = 0.0995511378749628
            k7 = -2.16597682679843
            k6 = 29.5832690912208
            k5 = -263.760423420019
            k4 = 1546.09112443417
            k3 = -5846.7097278223
            k2 = 13549.510725009
            k1 = -16846.6600070503
            k0 = 10048.0473083271
            nParti = 0
            Dim superficie As Double
            ' This is the area of one width×height face, plus two height×depth faces, plus two
            ' width×depth faces, in m². Sizes 1000×600×2000 give 2 + 2.4 + 1.2 = 5.6.
            superficie = altezza / 1000 * larghezza / 1000 + altezza / 1000 * profondita / 1000 * 2 + larghezza / 1000 * profondita / 1000 * 2
            ' The polynomial is only applied up to 10 m². A larger area is split into equal parts,
            ' and the result is multiplied back. For example, 23 m² gives three parts of about
            ' 7.67 each, and three times their time.
            If superficie > 10 Then
                nParti = Math.Ceiling(superficie / 10)
                superficie = superficie / nParti
            End If
            Dim tempo As Double

            tempo = k10 * superficie ^ 10 + k9 * superficie ^ 9 + k8 * superficie ^ 8 + k7 * superficie ^ 7 + k6 * superficie ^ 6 + _
                    k5 * superficie ^ 5 + k4 * superficie ^ 4 + k3 * superficie ^ 3 + k2 * superficie ^ 2 + k1 * superficie + k0
            If nParti > 0 Then
                tempo = tempo * nParti
            End If
            result = O.ToRound(60 * tempo / 1000, 0, 0.5)
        ElseIf comando = "TIMEL" Then
            Dim b0 As Double
            Dim bH As Double
            Dim bL As Double
            Dim bH2 As Double

            Dim bL2 As Double
            Dim bHL As Double
            Dim bH3 As Double
            Dim bL3 As Double

            Dim bHL2 As Double
            Dim bH2L As Double
            Dim tempoL As Double
            b0 = -58927.60104
            bH = 1.521642317
            bL = 24777.44351
            bH2 = -0.00003458330481
            bL2 = -3463.426878
            bHL = -0.459642826
            bH3 = -0.00000002886820887
            bL3 = 162.5255501
            bHL2 = 0.03278704902
            bH2L = 0.00002790016481

            ' Time depends on the reduced height and the natural logarithm of the width; depth is
            ' not used. System.Math.Log is the natural log, so width must be positive.
            tempoL = b0 + bH * altezza + bL * Log(larghezza) + bH2 * altezza ^ 2 + bL2 * _
                    (Log(larghezza)) ^ 2 + bHL * altezza * Log(larghezza) + bH3 * altezza ^ 3 + bL3 * _
                    (Log(larghezza)) ^ 3 + bHL2 * altezza * (Log(larghezza)) ^ 2 + bH2L * _
                    altezza ^ 2 * Log(larghezza)

            result = O.ToRound(60 * tempoL / 1000, 0, 0.5)

        ElseIf comando = "PESO" Then
            result = O.ToRound(peso, 2, 0.5)
        End If
        oArg.Command = "/OK"
        Return result
    End Function
End Class
