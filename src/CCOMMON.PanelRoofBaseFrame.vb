' Provides three price and quantity functions on the CCOMMON partial class, each choosing its
' result through the first argument item. Inputs come from O.GetValue paths, unit prices from
' O.GetPrice using codes built by i_MATCOD, and weights from i_MATKG. PANELPRICE sums up to two
' laminate layers, a flex item and a fixed sheet term. ROOFDATA derives roof geometry and returns
' a weight, area, length or price. SK_BASEFRAME returns a frame material id, weight or price, and
' every exit of all three functions sets oArg.Command to "/OK".
Option Strict Off
Option Explicit On

Imports System.Math

Partial Friend Class CCOMMON

    Public Function PANELPRICE(oArg As Object) As Object
        Dim PanelType = xVal(oArg.Item(1))
        Dim MatID7 = O.GetValue("GD.CQ.MatID7")
        Dim MatID2, Thk2 As Object
        ' Types 1 and 3 take the second layer from MatID2 and Thk2, and any other type takes it
        ' from MatID3 and Thk3. An input thickness of 0 falls back to the GD.CQ value.
        If (PanelType = 1) Or (PanelType = 3) Then
            MatID2 = O.ToVal(O.Execute("SEMAT", "MatID2", 0))
            Thk2 = O.GetValue("SE.INP.Thk2")
            If Thk2 = 0 Then Thk2 = O.GetValue("GD.CQ.Thk2")
        Else
            MatID2 = O.ToVal(O.Execute("SEMAT", "MatID3", 0))
            Thk2 = O.GetValue("SE.INP.Thk3")
            If Thk2 = 0 Then Thk2 = O.GetValue("GD.CQ.Thk3")
        End If
        Dim MatID1, Thk1 As Object
        ' Type 3 gives the first layer the same material and thickness as the second layer.
        If PanelType <> 3 Then
            MatID1 = O.GetValue("GD.CQ.MatID1")
            Thk1 = O.GetValue("GD.CQ.Thk1")
        Else
            MatID1 = MatID2
            Thk1 = Thk2
        End If
        ' The thickness is multiplied by 100 and formatted with pattern 000, so 0.8 becomes 80
        ' before formatting.
        Dim CodeDEC1 = "LAM-" & i_MATCOD(O.ToStr(MatID1)) & "-" & O.ToFormat(Thk1 * 100, "000")
        Dim CodeDAFO = "LAM-" & i_MATCOD(O.ToStr(MatID2)) & "-" & O.ToFormat(Thk2 * 100, "000")
        Dim CodeFLEX = i_MATCOD(O.ToStr(MatID7))
        Dim Total As Double = 0, UnitPrice As Object
        ' Any failed price lookup returns "" instead of a partial total.
        If O.GetPrice(CodeDEC1, UnitPrice) = False Then
            PANELPRICE = ""
            oArg.Command = "/OK"
            Exit Function
        End If
        Total += UnitPrice * i_MATKG(MatID1, Thk1)
        ' A second-layer material id of 0 leaves that layer out of the price.
        If MatID2 <> 0 Then
            If O.GetPrice(CodeDAFO, UnitPrice) = False Then
                PANELPRICE = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            Total += UnitPrice * i_MATKG(MatID2, Thk2)
        End If
        If O.GetPrice(CodeFLEX, UnitPrice) = False Then
            PANELPRICE = ""
            oArg.Command = "/OK"
            Exit Function
        End If
        ' The flex item is added once at its unit price and is not weighted.
        Total += UnitPrice
        ' This fixed term is the weight of material 1 at thickness 0.8, times 0.11, times 2.
        Dim SH400x50x3wt = i_MATKG(1, 0.8) * 0.11 * 2
        Dim shcode = "SH-" & i_MATCOD(1) & "-000"
        If O.GetPrice(shcode, UnitPrice) = False Then
            PANELPRICE = ""
            oArg.Command = "/OK"
            Exit Function
        End If
        Total += UnitPrice * SH400x50x3wt
        PANELPRICE = O.ToStr(O.ToRound(Total, 2, 0.5))
        oArg.Command = "/OK"
    End Function

    Public Function ROOFDATA(oArg As Object) As Object
        ROOFDATA = ""
        Dim RoofQ = O.GetValue("DS.OUT.RoofQ")
        ' Width and length are both divided by 1000 before use.
        Dim RoofWidth = O.GetValue("DS.OUT.Width") / 1000
        Dim l1 = O.GetValue("DS.OUT.Length") / 1000
        Dim Rand5 = O.GetValue("DS.CAD.Side5")
        Dim Rand6 = O.GetValue("DS.CAD.Side6")
        Dim dku As Object
        ' A side 5 or side 6 code of "4", "5" or "C" sets the matching flag to 1, which adds 0.05
        ' to the length and one width to l2.
        If (Rand5 = "4") Or (Rand5 = "5") Or (Rand5 = "C") Then dku = 1 Else dku = 0
        Dim dkl As Object
        If (Rand6 = "4") Or (Rand6 = "5") Or (Rand6 = "C") Then dkl = 1 Else dkl = 0
        ' The length is shortened so that the margined area equals RoofQ. For example, with width
        ' 1, RoofQ 2.2, both flags set and l1 2: 1.1 times 2.1 is 2.31, which exceeds 2.2, so l1
        ' becomes 2.2/1.1 minus 0.1, which is 1.9.
        If (RoofWidth + 0.1) * (l1 + dku * 0.05 + dkl * 0.05) > RoofQ Then l1 = RoofQ / (RoofWidth + 0.1) - (dku * 0.05) - (dkl * 0.05)
        Dim l2 = RoofWidth * (dku + dkl) + l1 * 2
        Dim flBlech = (((RoofWidth + 0.15) * (dku + dkl) + (l1 + (dku * 0.075) + (dkl * 0.075))) * 2) * 0.125
        Dim DachFl = (flBlech * 0.9)
        Dim flDafo = ((((RoofWidth + 0.1) * (dku + dkl) + (l1 + (dku * 0.05) + (dkl * 0.05))) * 2) * 0.1) * i_MATKG(1, 0.8)
        Dim dafoKG = (RoofWidth + 0.1) * (l1 + (dku * 0.05) + (dkl * 0.05)) * 1.1
        Dim dafoKG16 = dafoKG * 1.5
        Dim dafoKG18 = dafoKG * 1.65
        ' The selectors are KG, QM, LF and PRS, and any other selector leaves the result "".
        If oArg.Item(1) = "KG" Then
            ROOFDATA = O.ToStr(O.ToRound(DachFl + flDafo + dafoKG16 + dafoKG18, 1, 0.5))
        ElseIf oArg.Item(1) = "QM" Then
            ROOFDATA = O.ToStr(O.ToRound(dafoKG, 2, 0.5))
        ElseIf oArg.Item(1) = "LF" Then
            ROOFDATA = O.ToStr(O.ToRound(l2, 2, 0.5))
        ElseIf oArg.Item(1) = "PRS" Then
            ' PRS sums four unit prices, each times a quantity derived above.
            Dim rpreis As Double
            Dim RoofMatPrice As String = 0
            Dim rcode = "SH-" & i_MATCOD(1) & "-000"
            If O.GetPrice(rcode, rpreis) = False Then
                ROOFDATA = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            RoofMatPrice = RoofMatPrice + rpreis * flDafo
            If O.GetPrice("DAFO BLECH", rpreis) = False Then
                ROOFDATA = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            RoofMatPrice = RoofMatPrice + rpreis * flBlech
            If O.GetPrice("DAFO", rpreis) = False Then
                ROOFDATA = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            RoofMatPrice = RoofMatPrice + rpreis * dafoKG
            If O.GetPrice("DAFO KLE 18", rpreis) = False Then
                ROOFDATA = ""
                oArg.Command = "/OK"
                Exit Function
            End If
            RoofMatPrice = RoofMatPrice + rpreis * dafoKG18
            ROOFDATA = O.ToStr(O.ToRound(RoofMatPrice, 2, 0.5))
        End If

        oArg.Command = "/OK"
    End Function

    Public Function SK_BASEFRAME(oArg As Object) As Object
        Dim acIndex As Integer
        Dim Price, CaddPrice, baseFrameCode As String
        Dim SkMat, M1, SkMatId, SkGWE, SkBr, RoofWith, RoofLength, FPrice
        Dim K4, K5, skDafoHole As Double
        ' Series 2 uses frame sizes fixed by a configuration test and takes roof sizes from
        ' i_DGKData. Any other series reads them from the accessory whose class is BFC.
        If O.GetValue("GD.SER.ID") = 2 Then
            If O.ExecuteString("{MI:CuTestCfg;GRC}") = 1 Then
                M1 = 2
                SkGWE = 0
                SkBr = 50
            Else
                M1 = 3
                SkGWE = 1
                SkBr = 80
            End If
            SkMat = O.GetValue("GD.UDF.INP.GrH")
            SkMatId = 1
            RoofWith = i_DGKData("W")
            RoofLength = i_DGKData("D")
        Else
            acIndex = O.ListID("GD.AC", "SC.OUT.ClassKz", "BFC")
            SkMatId = O.GetValue("AC" & acIndex & ".OUT.MatID")
            SkBr = O.GetValue("AC" & acIndex & ".SC.CAD.Sized1")
            M1 = O.GetValue("AC" & acIndex & ".SC.INP.Thick")
            SkMat = O.GetValue("AC" & acIndex & ".SC.INP.Height")
            SkGWE = O.GetValue("AC" & acIndex & ".SC.INP.GWeld")
            RoofWith = O.GetValue("DS.OUT.Width")
            RoofLength = O.GetValue("DS.OUT.Length")
        End If

        If oArg.Item(1) = "MAT" Then
            SK_BASEFRAME = SkMatId
            oArg.Command = "/OK"
        Else
            K4 = 0
            K5 = 0
            ' K4 and K5 are 0, so FPrice is the perimeter divided by 1000. For example, 3000 by
            ' 2000 gives 10.
            FPrice = (((((RoofLength / 1000) * 2) + ((RoofWith / 1000) * 2)) + ((RoofLength / 1000) * K5)) + ((RoofWith / 1000) * K4))
            ' With weld flag 0, the section is height plus twice the width, otherwise twice the
            ' sum. For height 100 and width 50, that gives 200 and 300.
            If SkGWE = 0 Then
                CaddPrice = ((((FPrice) * (SkMat + (SkBr * 2))) / 1000) * i_MATKG(SkMatId, M1))
            Else
                CaddPrice = ((((FPrice) * (SkMat + SkBr) * 2) / 1000) * i_MATKG(SkMatId, M1))
            End If
            If oArg.Item(1) = "PRS" Then
                Price = 0
                If SkGWE = 0 Then
                    baseFrameCode = "SH-" & i_MATCOD(SkMatId) & "-000"
                Else
                    ' A nonzero weld flag prices against a fixed item code rather than a material
                    ' code.
                    baseFrameCode = "FORO 120-80-3 V"
                End If
                If O.GetPrice(baseFrameCode, skDafoHole) = False Then
                    SK_BASEFRAME = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If
                Price = Price + skDafoHole * CaddPrice
                SK_BASEFRAME = O.ToStr(O.ToRound(Price, 2, 0.5))
            Else
                ' Selectors other than MAT and PRS return the weight rounded to a whole number.
                SK_BASEFRAME = O.ToStr(O.ToRound(CaddPrice, 0, 0.5))
            End If

            oArg.Command = "/OK"
        End If
    End Function

End Class
