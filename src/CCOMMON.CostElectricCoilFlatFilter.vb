' Works out price, labour time and weight figures for two product sections: an electric heating
' coil and a flat filter bank. Each function reads section dimensions and settings through
' O.GetValue, gets a material code from i_MATID, turns areas in square metres into material
' quantities with FA_MATID, and prices them with FA_I_MATPR. All quantities are built before the
' key in oArg.Item(1) is checked, so every call recomputes everything and then returns just the
' figure that key selects. Both functions set oArg.Command to "/OK" whatever the key.
Partial Friend Class CCOMMON

#Region "VALUES"

#Region "SELLENIX"

    ''' <summary>
    ''' Returns one figure for the electric coil, chosen by oArg.Item(1). If no branch matches, the
    ''' empty-string initial value of ot is returned.
    ''' </summary>
    Function FA_Batt_Elettrica(ByVal oArg As Object) As Object
        Dim ot As Object = ""
        Dim sizeint As Object = O.GetValue("SE.OUT.IntWidth")
        Dim hint As Object = O.GetValue("SE.OUT.IntHeight")
        ' Face area in square metres, from millimetre width and height. For example, 1000 x 800
        ' gives 0.8.
        Dim slup As Object = (((sizeint / 1000) * hint) / 1000)
        Dim px As Object = O.GetValue("CO.CAD.width")
        Dim coid As Object = i_MATID()
        Dim istep As Object = O.GetValue("CO.OUT.steps")

        Dim slenTot As Object = O.GetValue("CO.OUT.slentot")
        Dim qtaP1 As Double = 0
        Dim lignopr As Double = 0
        Dim pesoraff As Double = 0
        Dim ptura As Double = 0
        Dim peso As Double = 0
        Dim prz As Double = 0
        Dim qT1 As Double = 0
        Dim qT2 As Double = 0

        ' Main panel quantity, with its height reduced by 60 mm. Panels up to 1200 mm use material
        ' column 15 and taller ones use column 20, for both quantity and price.
        Dim a As Object = (hint - 60)
        Dim b As Object = (sizeint - px) + 15
        qT1 = (((a / 1000) * b) / 1000)
        If a <= 1200 Then
            qT1 = qT1 * FA_MATID(coid, 15)
            prz = prz + (FA_I_MATPR(coid, 15) * qT1)
        Else
            qT1 = qT1 * FA_MATID(coid, 20)
            prz = prz + (FA_I_MATPR(coid, 20) * qT1)
        End If

        a = (sizeint - 4)
        b = 52
        ' Two strips, each 52 mm by (width - 4) mm, in material column 15.
        qT2 = ((((a / 1000) * b) / 1000) * FA_MATID(coid, 15)) * 2
        prz = prz + (FA_I_MATPR(coid, 15) * qT2)

        ' These bands use strict "<" while the pesoraff bands below use "<=". At exactly 0.5 m²
        ' this gives qtaP1 = 23 but pesoraff = 10.
        If slup < 0.5 Then
            qtaP1 = 29
        ElseIf slup < 1 Then
            qtaP1 = 23
        Else
            qtaP1 = 19
        End If

        ' Fixed base amount picked by interior width alone. For example, a width of 1000 mm gives
        ' 115.
        If sizeint <= 850 Then
            lignopr = 96
        ElseIf sizeint <= 1150 Then
            lignopr = 115
        ElseIf sizeint <= 1500 Then
            lignopr = 130
        ElseIf sizeint <= 2000 Then
            lignopr = 160
        ElseIf sizeint <= 2400 Then
            lignopr = 160
        Else
            lignopr = 175
        End If

        If slup <= 0.5 Then
            pesoraff = 10
            ptura = 0.83
        ElseIf slup <= 0.75 Then
            pesoraff = 12
            ptura = 1.67
        ElseIf slup <= 1 Then
            pesoraff = 14
            ptura = 1.33
        ElseIf slup <= 1.2 Then
            pesoraff = 16
            ptura = 1.67
        ElseIf slup <= 1.6 Then
            pesoraff = 20
            ptura = 1.67
        ElseIf slup <= 2 Then
            pesoraff = 16
            ptura = 2.67
        ElseIf slup <= 2.5 Then
            pesoraff = 24
            ptura = 2.17
        ElseIf slup <= 2.7 Then
            pesoraff = 40
            ptura = 2.67
        ElseIf slup <= 5 Then
            pesoraff = 34
            ptura = 3
        Else
            pesoraff = 35
            ptura = 3.44
        End If

        ' PREZZO prices only the material quantities. PREZZOR instead uses the fixed base plus the
        ' per-unit rate times slenTot. For example, at 1000 x 800 it gives 115 + 23 * slenTot.
        If oArg.Item(1) = "PREZZO" Then
            ot = O.ToRound(prz, 2, 0.5)
        ElseIf oArg.Item(1) = "PREZZOR" Then
            prz = lignopr + (qtaP1 * slenTot)
            ot = O.ToRound(prz, 2, 0.5)

        ElseIf oArg.Item(1) = "TIMEA" Then
            Dim ptime As Double = 0
            Dim superf As Object = (((hint / 1000) * sizeint) / 1000)
            Dim a1 As Double = 1556.1978131356
            Dim a2 As Double = -3017.89391077865
            Dim a3 As Double = 3308.91970117981
            Dim a4 As Double = -1723.43399318859
            Dim a5 As Double = 419.991870275514
            Dim a6 As Double = -38.3383464520213
            Dim a7 As Double = 1004.04440487468
            Dim cif As Object
            ' cif adds a7 * ln(2) for panels taller than 1200 mm. Otherwise ln(1) = 0, so the term
            ' drops out.
            If hint > 1200 Then cif = 2 Else cif = 1

            ' superf has the same value as slup. The time falls as a polynomial in 1 / superf.
            ptime = a1 + (a2 / superf) + (a3 / superf ^ 2) + (a4 / superf ^ 3) + (a5 / superf ^ 4) + (a6 / superf ^ 5) + (a7 * Math.Log(cif))

            ' Adds a fixed 100 when the coil has more than two steps.
            If istep > 2 Then
                ptime = ptime + 100
            End If

            ' Scales the result by 60 / 1000 and rounds to a whole number, the same conversion
            ' TIMEL uses.
            ot = O.ToRound(60 * ptime / 1000, 0, 0.5)

        ElseIf oArg.Item(1) = "TIMEL" Then

            ' ptime is never changed, so TIMEL always yields the rounded value of zero.
            Dim ptime As Double = 0

            ot = O.ToRound(60 * ptime / 1000, 0, 0.5)

        ElseIf oArg.Item(1) = "PESOR" Then

            peso = pesoraff + (ptura * slenTot)
            ot = O.ToRound(peso, 2, 0.5)

        ElseIf oArg.Item(1) = "PESO" Then

            peso = qT1 + qT2
            ot = O.ToRound(peso, 2, 0.5)

        End If

        oArg.Command = "/OK"
        Return ot

    End Function


    ''' <summary>
    ''' Returns one figure for the flat filter bank. Here hint holds the interior width and sizeint
    ''' the height. Any key other than PREZZO, TIMEA or TIMEL returns the total weight.
    ''' </summary>
    Function FA_Filtri_Piani(ByVal oArg As Object) As Object
        Dim ot As Object
        ' Splitting ";;;" gives four-element arrays, one slot for each of the four filter stages.
        Dim sizefa() As String = Split(";;;", ";")
        Dim sizefb() As String = Split(";;;", ";")
        Dim qtaP() As Integer = New Integer(3) {}
        Dim qtacu As Double = 0
        Dim peso As Double = 0
        Dim qT1 As Double = 0
        Dim qT2 As Double = 0
        Dim pesoraff As Double = 0
        Dim prz As Double = 0
        Dim nlun1 As Integer = 1
        Dim nlun2 As Integer = 1
        Dim hint As Object = O.GetValue("SE.OUT.IntWidth")
        Dim sizeint As Object = O.GetValue("SE.OUT.IntHeight")
        Dim tfas As Object = O.GetValue("SE.OUT.classkz")
        ' For these four class codes the width used in every later step is halved.
        If tfas = "RTCF" Or tfas = "RTC" Or tfas = "PTD" Or tfas = "PTDF" Then hint = hint / 2
        Dim coid As Object = i_MATID()
        qtaP(0) = O.GetValue("CO.OUT.STP1.fqta")
        qtaP(1) = O.GetValue("CO.OUT.STP2.fqta")
        qtaP(2) = O.GetValue("CO.OUT.STP3.fqta")
        qtaP(3) = O.GetValue("CO.OUT.STP4.fqta")

        sizefa(0) = O.GetValue("CO.OUT.STP1.sizefa")
        sizefa(1) = O.GetValue("CO.OUT.STP2.sizefa")
        sizefa(2) = O.GetValue("CO.OUT.STP3.sizefa")
        sizefa(3) = O.GetValue("CO.OUT.STP4.sizefa")
        sizefb(0) = O.GetValue("CO.OUT.STP1.sizefb")
        sizefb(1) = O.GetValue("CO.OUT.STP2.sizefb")
        sizefb(2) = O.GetValue("CO.OUT.STP3.sizefb")
        sizefb(3) = O.GetValue("CO.OUT.STP4.sizefb")

        ' Module count rounds to the nearest multiple of 610 mm, with remainders up to 305
        ' rounding down. A height of 1500 leaves 280, giving 2 modules; 1600 leaves 380, giving 3.
        nlun1 = Fix(sizeint / 610)
        If (sizeint - (Fix(sizeint / 610) * 610)) > 305 Then nlun1 = nlun1 + 1
        nlun2 = Fix(hint / 610)
        If (hint - (Fix(hint / 610) * 610)) > 305 Then nlun2 = nlun2 + 1
        Dim slup As Double = 0
        For i = 0 To 3
            ' Sums the filter area over the stages that have a positive quantity. Stages with zero
            ' quantity never have their sizes converted.
            If qtaP(i) > 0 Then slup = slup + (CDbl(sizefa(i)) / 1000 * CDbl(sizefb(i)) / 1000 * qtaP(i))
        Next
        Dim lign As Double = 0
        ' lign is 2 below 600 mm height, 1 above 1500 mm, and otherwise 0.
        If sizeint < 600 Then lign = 2
        If sizeint > 1500 Then lign = 1

        ' Frame area in square metres. For height 1000 and width 800: 1000 - 3 * 305 = 85, so
        ' (0.085 + 0.2) * 0.8 = 0.228.
        pesoraff = ((((sizeint - (Fix(sizeint / 305) * 305)) / 1000) + 0.2) + (0.126 * lign)) * (hint / 1000)
        peso = pesoraff * FA_MATID(coid, 15)
        prz = prz + (FA_I_MATPR(coid, 15) * peso)
        Dim slCu As Object
        ' Whatever face area is not taken by filters or frame gets material column 10, but only
        ' when it exceeds 0.15 m².
        slCu = ((hint / 1000) * sizeint / 1000) - slup - pesoraff
        If slCu > 0.15 Then
            qtacu = slCu * FA_MATID(coid, 10)
            prz = prz + (FA_I_MATPR(coid, 10) * qtacu)
        End If
        Dim a1 As Object = hint - 4
        Dim b1 As Integer = 226
        ' One 226 mm strip is added for each boundary between modules counted along the height.
        qT1 = ((((a1 / 1000) * b1) / 1000) * FA_MATID(coid, 15)) * (nlun1 - 1)
        prz = prz + (FA_I_MATPR(coid, 15) * qT1)
        If nlun1 > 2 Then
            a1 = sizeint - 4
            b1 = 104
            ' VB names ignore case, so qt2 is the same variable as qT2 and is included in the
            ' weight total.
            qt2 = ((((a1 / 1000) * b1) / 1000) * FA_MATID(coid, 15)) * (nlun2 - 1)
            prz = prz + (FA_I_MATPR(coid, 15) * qt2)
        End If

        If oArg.Item(1) = "PREZZO" Then
            ot = O.ToRound(prz, 2, 0.5)

        ElseIf oArg.Item(1) = "TIMEA" Then

            Dim c1 As Double = 1.38659420517248E-44
            Dim c2 As Double = -2.73334966817687E-37
            Dim c3 As Double = -3.62410757394676E-31
            Dim c4 As Double = 4.24250570299815E-23
            Dim c5 As Double = -3.45063381414223E-16
            Dim c6 As Double = 9.95900710615196E-10
            Dim c7 As Double = -0.000463738260191316
            Dim c8 As Double = 366.00759478697
            ' Unlike the coil function, superf here is in square millimetres, which is why the
            ' polynomial coefficients are so small.
            Dim superf As Object = hint * sizeint
            Dim ptime As Object = (c1 * superf ^ 7) +
                     (c2 * superf ^ 6) +
                      (c3 * superf ^ 5) +
                      (c4 * superf ^ 4) +
                      (c5 * superf ^ 3) +
                      (c6 * superf ^ 2) +
                      (c7 * superf) +
                      c8

            ot = O.ToRound((((60) * ptime) / 1000), 0, 0.5)


        ElseIf oArg.Item(1) = "TIMEL" Then

            ' TIMEL depends only on the (possibly halved) width, as a fifth-degree polynomial in
            ' ln(hint).
            Dim ptime As Double = 5310905.784199 +
                    (-3709769.23652206 * Math.Log(hint)) +
                      (1034410.14264551 * Math.Log(hint) ^ 2) +
                      (-143905.18523049 * Math.Log(hint) ^ 3) +
                      (9987.12202161582 * Math.Log(hint) ^ 4) +
                      (-276.552548845152 * Math.Log(hint) ^ 5)

            ot = O.ToRound(((60 * ptime) / 1000), 0, 0.5)

        Else

            ' The weight total adds frame, fill, module-strip and cross-strip quantities.
            Dim xts As Double = peso + qtacu + qT1 + qT2
            ot = O.ToRound(xts, 2, 0.5)

        End If

        oArg.Command = "/OK"
        Return ot

    End Function

#End Region

#End Region


End Class
