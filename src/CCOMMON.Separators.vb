' Price, weigh and time separator components for a quote. Each function reads the current item's
' width, height and material from O, branches on the keyword in oArg.Item(1), and sets
' oArg.Command to "/OK" before returning. FA_Separatore and FA_FLANGIA add up the areas of several
' sides, weight each with FA_MATID and FA_I_MATPR factors to get a price, and answer TIMEA and
' TIMEL with fitted curves in the same dimensions. FA_SEP_PACCO instead finds the nearest
' catalogue size in xtblPricesComp, builds a DE- code from it, and scales that code's stored price
' or weight to the actual size.
Imports System.Windows.Forms
Imports System.Data.SqlClient

Imports SELLENIX.Module1
Imports System.Math

Partial Friend Class CCOMMON
#Region "Declarations"
    '-------ROTOLI----
    '-----------------
#End Region

    Public Function FA_Separatore(ByVal oArg) As Object
        Dim Result As Object = ""

        Dim L = O.GetValue("SE.OUT.IntWidth")
        Dim H = O.GetValue("SE.OUT.IntHeight")

        ' The polynomial time curves are used only when matid2 equals 9; any other matid2 selects
        ' the fallback formulas further down.
        Dim bFlagMatID1 = True
        Dim ivMaterialeOre = O.GetValue("SC.INP.matid1")
        Dim ivMaterialeAlti = O.GetValue("SC.INP.matid2")
        If ivMaterialeAlti <> 9 Then
            bFlagMatID1 = False
        End If

        ' A matid1 of 9 is replaced by i_MATID() before any factor lookup, so every side below
        ' uses the resolved material.
        If ivMaterialeOre = 9 Then ivMaterialeOre = i_MATID()

        Dim LatoA As Double = 0
        Dim LatoB As Double = 0
        Dim LatoC As Double = 0
        Dim Fondo As Double = 0
        Dim Peso As Double = 0
        ' The second factor argument for the paired C sides switches on height: for example H=1200
        ' keeps 15, while H=1201 gives 20.
        Dim LFSS As Integer = 15
        If H > 1200 Then LFSS = 20

        ' Side A spans the width less 15 mm. For example, L=1000 gives 0.985 m times 0.2745 m, or
        ' 0.2703825 before the material factor.
        Dim dDistanza = L - 5 - 10
        Dim dX As Double = 274.5
        LatoA = dDistanza / 1000 * dX / 1000 * FA_MATID(ivMaterialeOre, 20)
        Peso = Peso + FA_I_MATPR(ivMaterialeOre, 20) * LatoA

        dDistanza = L - 4
        dX = 52
        ' The factor of 2 counts two identical C sides of width less 4 mm by 52 mm.
        LatoC = ((dDistanza / 1000) * dX / 1000 * FA_MATID(ivMaterialeOre, LFSS)) * 2
        Peso = Peso + FA_I_MATPR(ivMaterialeOre, LFSS) * LatoC

        dDistanza = H - 50
        dX = 227
        LatoB = (dDistanza / 1000 * dX / 1000 * FA_MATID(ivMaterialeOre, 10))
        Peso = Peso + FA_I_MATPR(ivMaterialeOre, 10) * LatoB

        ' Any keyword other than the four handled leaves Result as "", but Command is still set to
        ' "/OK".
        If oArg.Item(1) = "PREZZO" Then
            Result = O.ToRound(Peso, 2, 0.5)
        ElseIf oArg.Item(1) = "TIMEA" Then
            Dim c1, c2, c3, c4, c5, c6, c7, c8, c9, c10, c11, dPeso As Object

            If bFlagMatID1 Then
                c1 = -0.00199041502698997
                c2 = 0.102588360996248
                c3 = -2.25031047908534
                c4 = 27.3529822008362
                c5 = -201.061234017123
                c6 = 916.393633852424
                c7 = -2561.70357703283
                c8 = 4220.81643657516
                c9 = -3810.31643700855
                c10 = 1751.57752302823
                c11 = -109.285132621105

                ' The curve input is the area in square metres. For example, H=2000 and L=1500
                ' give xx=3.0.
                Dim xx = H / 1000 * L / 1000

                dPeso = (c1 * (xx ^ 10) + c2 * (xx ^ 9) + c3 * (xx ^ 8) + c4 * (xx ^ 7) + c5 * (xx ^ 6) + c6 * (xx ^ 5) + c7 * (xx ^ 4) _
                    + c8 * (xx ^ 3) + c9 * (xx ^ 2) + c10 * xx + c11)
            Else
                c1 = 2.64655128200000
                c2 = -11.8358024200000
                c3 = 0.000481063458900000

                ' This branch depends on width only, as a power of L damped by an exponential in
                ' L.
                dPeso = (L ^ c1) * Math.Exp(c2 - c3 * L)
            End If
            ' The curve value is multiplied by 60 and divided by 1000 before rounding to 0 places.
            ' For example, a dPeso of 500 gives 30.
            Result = O.ToRound((60 * dPeso) / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "TIMEL" Then
            Dim c1, c2, c3, c4, c5, c6, dPeso As Object

            If bFlagMatID1 Then
                c1 = 0.0229526885458375
                c2 = -0.641840629496674
                c3 = 5.66341816440371
                c4 = -14.6174679047155
                c5 = 21.5525642833197
                c6 = 67.9538215646971
                Dim xx = H / 1000 * L / 1000
                dPeso = (c1 * xx ^ 5 + c2 * xx ^ 4 + c3 * xx ^ 3 + c4 * xx ^ 2 + c5 * xx + c6)

            Else
                c1 = -0.0000000622308247900000
                c2 = 0.000455441226500000
                c3 = 0.0747722787500000
                c4 = 257.604294600000
                ' This branch depends on height only, through a cubic in H.
                dPeso = (c1 * H ^ 3 + c2 * H ^ 2 + c3 * H + c4)

            End If

            Result = O.ToRound(60 * dPeso / 1000, 0, 0.5)

        ElseIf oArg.Item(1) = "PESO" Then
            ' The weight answer is the sum of the bare side areas, without the FA_MATID or
            ' FA_I_MATPR factors used for the price.
            Result = O.ToRound(LatoA + LatoC + LatoB + Fondo, 2, 0.5)
        End If

        oArg.Command = "/OK"

        Return Result

    End Function

    Public Function FA_SEP_PACCO(ByVal oArg) As Object
        Dim x As Object
        Dim mydoc As Object
        Dim CodSpec As Object
        Dim BordoI As Double = 0
        mydoc = oArg.Item(1)
        'LEGGO NOME MATERIALE
        Dim matid = O.GetValueF("SC.INP.matid1")
        Dim matidR As Object = i_MATCOD(O.GetValue("SC.INP.matid2"))
        Dim matidV As Object = O.GetValue("SC.INP.matid2")
        'LEGGO LUNGHEZZA MASSIMA DELLO SMONTABILE IN MM
        Dim LMAXS = O.GetValue("SC.CAD.lma")
        Dim myquantity = 1
        Dim eSalvAfe = O.ExecuteString("{UN.SE+1.OUT.ClassKz}")
        Dim LT As Object = O.GetValue("SC.OUT.width")
        Dim ALT As Object = O.GetValue("SC.OUT.height")
        Dim area As Object = LT * ALT                                                       'CALCOLO AREA SCHEDA
        ' Non-PVC separators are counted as whole pieces of at most LMAXS. For example, LT=3000
        ' and LMAXS=1400 give Fix(2.14)=2, while PVC stays at 1.
        If matidR <> "PVC" Then myquantity = Fix(LT / LMAXS)
        Dim vn As Double = 0
        Dim MisuraSmontInter As Object
        Dim MisuraSmontInter2 As Object


        Dim strSQL As Object
        ' First, take the smallest catalogue height at or above ALT whose base also covers LT, or
        ' whose base is NULL.
        strSQL = "SELECT TOP 1 Altezza, Base FROM xtblPricesComp WHERE classeComp='DE' " & _
                 "and Altezza>=" & ALT & " and  (Base>=" & LT & " or Base is NULL) " & _
                 "AND Materiale =  " & matidV & _
                 " ORDER BY Altezza, Base "
        x = O.Mkr.OpenRs(strSQL, True)
        If x.EOF = True Then
            x.Close()
            x = Nothing
            ' If nothing covers the size, fall back to the largest catalogue entry lying strictly
            ' below both height and width.
            strSQL = "SELECT TOP 1 Altezza, Base FROM xtblPricesComp WHERE classeComp='DE' " & _
                     "and Altezza<" & ALT & " and  (Base<" & LT & " or Base is NULL) " & _
                     "AND Materiale =  " & matidV & _
                     " ORDER BY Altezza desc, Base desc"
            x = O.Mkr.OpenRs(strSQL, True)
            If x.EOF = True Then
            Else
                MisuraSmontInter = x.Fields("Altezza").value
                If matidR = "PVC" Then
                    MisuraSmontInter2 = x.Fields("Base").value
                    ' For PVC, BordoI holds the catalogue entry's area; later it divides the real
                    ' area to scale the price or weight.
                    BordoI = MisuraSmontInter * MisuraSmontInter2
                Else
                    MisuraSmontInter2 = ""
                End If
            End If
        Else
            MisuraSmontInter = x.Fields("Altezza").value
            If matidR = "PVC" Then
                MisuraSmontInter2 = x.Fields("Base").value
                BordoI = MisuraSmontInter * MisuraSmontInter2
            Else
                MisuraSmontInter2 = ""
            End If
        End If
        x.Close()
        x = Nothing
        ' The code joins the material and the chosen catalogue size. For example, PVC with 2000 by
        ' 1000 gives "DE-PVC-2000-1000", while other materials end with a trailing "-".
        CodSpec = "DE-" & matidR & "-" & MisuraSmontInter & "-" & MisuraSmontInter2

        If mydoc = "PREZZO" Then
            Dim findedPrice As Double = 0#
            If O.GetPrice(CodSpec, findedPrice) = True Then
                If matidR = "PVC" Then
                    ' PVC scales the catalogue price by area ratio, while other materials scale
                    ' linearly by height against the catalogue height.
                    findedPrice = (findedPrice * area) / BordoI
                Else
                    findedPrice = (findedPrice * ALT) / MisuraSmontInter
                End If
            Else
                findedPrice = 0
            End If
            ' PVC taller than 2260 is priced at zero when the class string read from UN.SE+1 is
            ' "WTE".
            If matidR = "PVC" And ALT > 2260 And eSalvAfe = "WTE" Then
                findedPrice = 0
            End If
            vn = O.ToRound(findedPrice * myquantity, 0, 0.5)
        ElseIf mydoc = "PESO" Then
            Dim findedKg As Double = 0#
            If O.GetKg(CodSpec, findedKg) = True Then
                If matidR = "PVC" Then
                    findedKg = (findedKg * area) / BordoI
                Else
                    findedKg = (findedKg * ALT) / MisuraSmontInter
                End If
            Else
                findedKg = 0
            End If
            vn = O.ToRound(findedKg * myquantity, 2, 0.5)
        ElseIf mydoc = "CODICE" Then
            ' CODICE returns the code immediately, so no price or weight is computed.
            oArg.Command = "/OK"
            Return CodSpec
        ElseIf mydoc = "TIMEA" Then
            Dim dTempoA As Double = 0#
            vn = 60 * dTempoA / 1000
            vn = Math.Round(vn, 1)
        End If
        ' Assigning to the function name sets the return value, so the "/OK" line still runs
        ' afterwards.
        FA_SEP_PACCO = vn
        oArg.Command = "/OK"
    End Function

    Public Function FA_FLANGIA(ByVal oArg) As Object

        Dim Result As Object = ""

        Dim L As Double = O.GetValue("SC.OUT.width")
        Dim H As Double = O.GetValue("SC.OUT.height")
        Dim itemMaterial = O.GetValue("SC.INP.matid")
        ' Whatever matid is read, the material is forced to 1 for both sides.
        If itemMaterial <> 1 Then itemMaterial = 1

        Dim dLatoA As Double = 0
        Dim dLatoC As Double = 0
        Dim dPeso As Double = 0

        Dim dLato As Double
        Dim iSpessore As Integer

        dLato = L
        iSpessore = 104
        ' Each side is its length times 104 mm, in square metres. For example, L=1000 gives 0.104
        ' before the material factor.
        dLatoA = ((dLato / 1000 * iSpessore) / 1000) * FA_MATID(itemMaterial, 15)
        dPeso = dPeso + FA_I_MATPR(itemMaterial, 15) * dLatoA

        dLato = H
        iSpessore = 104
        dLatoC = ((dLato / 1000 * iSpessore) / 1000) * FA_MATID(itemMaterial, 15)
        dPeso = dPeso + FA_I_MATPR(itemMaterial, 15) * dLatoC

        If oArg.Item(1) = "PREZZO" Then
            Result = O.ToRound(dPeso, 2, 0.5)
        ElseIf oArg.Item(1) = "TIMEL" Then

            Dim a As Double = L
            Dim b As Double = H
            Dim c1, c2, c3, c4, c5, c6, c7 As Double

            c1 = 67294.98341
            c2 = -40054.97591
            c3 = 8941.069786
            c4 = -883.6467531
            c5 = 32.66043494
            c6 = -69.75964232
            c7 = 7.586193695

            ' Log is the natural logarithm from System.Math, so L and H must be positive. The fit
            ' is a quartic in log width plus a quadratic in log height.
            Dim Time = c1 + c2 * Log(a) + c3 * Log(a) ^ 2 + c4 * Log(a) ^ 3 + c5 * Log(a) ^ 4 + c6 * Log(b) + c7 * Log(b) ^ 2

            Result = O.ToRound((60 * Time) / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "TIMEA" Then

            Dim a As Double = L
            Dim b As Double = H

            Dim c1, c2, c3, c4, c5, c6, c7, c8, c9, c10 As Double
            c1 = 144.4816081
            c2 = -0.1147971774
            c3 = -0.1593449497
            c4 = 0.00005958033203
            c5 = 0.0001090820056
            c6 = 0.0002036283194
            c7 = -0.00000001382748644
            c8 = 0.00000004069719992
            c9 = -0.0000001466242815
            c10 = 0.00000003674386507

            ' This is a full cubic surface in width a and height b, with mixed terms a*b, a*b^2
            ' and a^2*b.
            Dim Time = c1 + c2 * a + c3 * b + c4 * a ^ 2 + c5 * b ^ 2 + c6 * a * b + c7 * a ^ 3 + c8 * b ^ 3 + c9 * a * b ^ 2 + c10 * a ^ 2 * b

            Result = O.ToRound((60 * Time) / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "PESO" Then
            ' As in FA_Separatore, the weight is the raw sum of the two side areas, without the
            ' material factors.
            Result = O.ToRound(dLatoA + dLatoC, 2, 0.5)
        End If

        oArg.Command = "/OK"

        Return Result

    End Function

End Class
