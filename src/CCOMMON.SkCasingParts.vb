' Computes the steel weights in kilograms, and some prices, of casing parts: feet, coil rails,
' drain pan, filter wall, wall panel, plate-exchanger guides and sound-attenuator supports, plus a
' weight-group code and two small lookups. Each function reads dimensions and codes from O by path
' strings and turns them into an area in square metres (millimetres divided by 1000). It
' multiplies that area by i_MATKG for a material and a second numeric argument. The result comes
' back as a string, and most functions set oArg.Command to "/OK" on every exit. Working values
' such as dW, dH and dKg1 are not declared in these functions, so each call overwrites state
' shared beyond the method.
Imports System.Math
Imports System.Convert
Imports System.Double

Partial Class CCOMMON

    ' -----------------------------------------------------------------------
    ' - WTGRP                                                               -
    ' -----------------------------------------------------------------------
    Public Function SETWTGRP(oArg As [Object])
        Dim iWtGrp As Integer = O.GetValue("CO.INP.WtID")
        Dim iOpt As Integer = O.GetValue("CO.INP.OptMd")
        Dim sType As String = O.GetValue("CO.OUT.classkz")
        Dim iRefID As Integer = O.GetValue("CO.INP.refid")
        With O
            ' The class code picks the group, and the value read from CO.INP.WtID is always
            ' replaced. For example, "CH2" gives 1, or 4 when refid is 8, and unknown codes fall
            ' back to 1.
            Select Case sType
                Case "CH1", "CK1", "CKV"
                    iWtGrp = 2
                Case "CH2", "CK2", "CH3"
                    iWtGrp = 1
                    If iRefID = 8 Then iWtGrp = 4
                Case Else
                    iWtGrp = 1
            End Select
            ' With OptMd 2 the group is returned before any dimensions are read or LmaFix is
            ' touched.
            If iOpt = 2 Then
                SETWTGRP = iWtGrp
                oArg.Command = "/OK"
                Exit Function
            End If
            dH = .GetValue("SE.OUT.IntHeight")
            dW = .GetValue("SE.OUT.IntWidth")
            If iWtGrp = 17 Then
                d = .GetValue("CO.INP.LmaFix")
                If d <> 2 And d <> 2.1 And d <> 2.5 And d <> 3 And d <> 0 Then
                    .SetValue("CO.INP.LmaFix") = ""
                    .SetValue("CO.INP.LmaMin") = 2.5
                End If
            End If
        End With

        SETWTGRP = iWtGrp
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - Kg Piedini                                                          -
    ' -----------------------------------------------------------------------
    Public Function SK_BASEFOOTPARTS(oArg As [Object])
        Dim iFood As Integer
        With O
            ' ListID gives the index of the accessory whose class is "FO", and that index builds
            ' the "AC<n>." path to its foot ID.
            iFood = .ListID("GD.AC", "SC.OUT.ClassKz", "FO")
            iFood = .GetValue("AC" & iFood & ".SC.INP.FoID")
            ' The foot ID is padded to two digits, so ID 3 gives the price code "FUSS 03".
            Part1Code = "FUSS " & .ToFormat(iFood, "00")
            dKg = 0.5
            ' "PRS" asks for a price rounded to 2 decimals, and any other first argument returns
            ' the fixed weight. A failed price lookup returns an empty string, not zero.
            If oArg.Item(1) = "PRS" Then
                dPriceT = 0
                With O
                    If .GetPrice(Part1Code, dPrice) = False Then SK_BASEFOOTPARTS = "" : oArg.Command = "/OK" : Exit Function
                    dPriceT = dPriceT + dPrice
                    SK_BASEFOOTPARTS = .ToStr(.ToRound(dPriceT, 2, 0.5))
                End With
            Else
                SK_BASEFOOTPARTS = .ToStr(.ToRound(dKg, 0, 0.5))
            End If
        End With
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - Kg Guide                                                            -
    ' -----------------------------------------------------------------------
    Public Function SK_COILRAILS(oArg As [Object])
        Dim iClsKz, dD As Object
        With O
            dW = .GetValue("SE.OUT.IntWidth")
            dH = .GetValue("SE.OUT.IntHeight")
            iMat = i_MATID()
            ' With no argument the section class picks the source. ERH forces CH1 with KVT1 sizes,
            ' ERC forces CK1 with KVT2 sizes, and anything else uses CO1. An argument of "1" picks
            ' CO1, and any other value picks CO2.
            If oArg.Count = 0 Then
                If .GetValue("SE.OUT.ClassKz") = "ERH" Then
                    dD = .GetValue("CO.OUT.KVT1.DepthT")
                    dHc = .GetValue("CO.OUT.KVT1.HeightT")
                    iClsKz = "CH1"
                ElseIf .GetValue("SE.OUT.ClassKz") = "ERC" Then
                    iClsKz = "CK1"
                    dD = .GetValue("CO.OUT.KVT2.DepthT")
                    dHc = .GetValue("CO.OUT.KVT2.HeightT")
                Else
                    iClsKz = .GetValue("SE.CO1.OUT.ClassKz")
                    dD = .GetValue("CO.OUT.DepthT")
                    dHc = .GetValue("CO.OUT.HeightT")
                End If
            Else
                If oArg.Item(1) = "1" Then
                    iClsKz = .GetValue("SE.CO1.OUT.ClassKz")
                    dD = .GetValue("SE.CO1.CO.OUT.DepthT")
                    dHc = .GetValue("SE.CO1.CO.OUT.HeightT")
                Else
                    iClsKz = .GetValue("SE.CO2.OUT.ClassKz")
                    dD = .GetValue("SE.CO2.CO.OUT.DepthT")
                    dHc = .GetValue("SE.CO2.CO.OUT.HeightT")
                End If
            End If

            ' CK classes force material 2 and use wider offsets (177 and 90) with argument 1.5.
            ' For example, other classes with depth 500 and width 1000 give (0.542 + 0.542) × 1.0
            ' = 1.084 m² times i_MATKG(iMat, 0.8).
            If iClsKz = "CK1" Or iClsKz = "CK2" Then
                iMat = 2
                dKg1 = ((((dD + 177) / 1000) + ((dD + 90) / 1000)) * dW / 1000) * i_MATKG(iMat, 1.5)
            Else
                dKg1 = ((((dD + 42) / 1000) + ((dD + 42) / 1000)) * dW / 1000) * i_MATKG(iMat, 0.8)
            End If
            SK_COILRAILS = .ToStr(.ToRound(dKg1, 0, 0.5))
        End With
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - Kg Drain Pan                                                        -
    ' -----------------------------------------------------------------------
    Public Function SK_DRAINPAN(oArg As [Object])
        Dim dD, dW, dH1 As Object
        With O
            dW = .GetValue("SC.OUT.Width")
            dD = .GetValue("SC.OUT.Depth")
            dH1 = .GetValue("SC.INP.Height")
            iMatFrame = .GetValue("SC.INP.MatID")
            ' The sheet is the pan footprint with both upstands added on each axis plus 45 on the
            ' depth. For example, W 1000, D 800, H1 50 gives 1.1 × 0.945 = 1.0395 m².
            dKg1 = (((dW + (2 * dH1)) / 1000) * (dD + (2 * dH1) + 45) / 1000) * i_MATKG(iMatFrame, 1.5)
            SK_DRAINPAN = .ToStr(.ToRound(dKg1, 0, 0.5))
        End With
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - Kg Filtro Air Lamir                                                 -
    ' -----------------------------------------------------------------------
    Public Function SK_FILTERAILSRF(oArg As [Object])
        Dim dFree As Double
        With O
            dW = .GetValue("SE.OUT.IntWidth")
            dH = .GetValue("SE.OUT.IntHeight")
            dKg1 = 0
            iMat = i_MATID
            iQta1 = .GetValue("CO.OUT.STP1.Fqta")
            iFa = .GetValue("CO.OUT.STP1.SizeFA")
            iFb = .GetValue("CO.OUT.STP1.SizeFB")
            iQta2 = .GetValue("CO.OUT.STP2.Fqta")
            ' The filter area is the size A times size B times the quantity of the first stage,
            ' and the second stage is added only when its quantity is nonzero.
            dFree = ((iFa / 1000) * iFb / 1000) * iQta1
            If iQta2 <> 0 Then
                iFa = .GetValue("CO.OUT.STP2.SizeFA")
                iFb = .GetValue("CO.OUT.STP2.SizeFB")
                dFree = dFree + ((iFa / 1000) * iFb / 1000) * iQta2
            End If
            ' The net area subtracts the section opening and adds a 0.1 m strip along the full
            ' perimeter. For example, four 592×592 filters in a 1200×1200 section give 1.4019 −
            ' 1.44 + 0.48 = 0.4419 m². Small filter totals can make the plate area smaller than
            ' the frame strip alone.
            dFree = dFree - ((dW / 1000) * dH / 1000) + (((dW + dH) / 1000) * 2 * 0.1) ' Superifice Mappa + telaio
            dKg1 = dFree * i_MATKG(iMat, 1.5)
            If oArg.Item(1) = "PRS" Then
                dPriceT = 0
                ' The price code is built from the material code, and the price is the unit price
                ' times the computed weight.
                sCod = "SH-" & i_MATCOD(iMat) & "-000"
                With O
                    If .GetPrice(sCod, dPrice) = False Then SK_FILTERAILSRF = "" : oArg.Command = "/OK" : Exit Function
                    dPriceT = dPriceT + (dPrice * dKg1)
                    SK_FILTERAILSRF = .ToStr(.ToRound(dPriceT, 2, 0.5))
                End With
            Else
                SK_FILTERAILSRF = .ToStr(.ToRound(dKg1, 0, 0.5))
            End If
        End With
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - Kg m2 Pareti                                                        -
    ' -----------------------------------------------------------------------
    Public Function SK_M2WALL(oArg As [Object])
        Dim dby As Object
        Dim iIdx As Integer
        Dim dFree, dFc As Object
        Dim iXX As Object = 2
        With O
            ' An index of 0 means no opening with air type 5 exists, so the weight is 0 and no
            ' dimensions are read.
            iIdx = .ListID("SE.OP", "OUT.Airtyp", 5)
            If iIdx = 0 Then
                dKg = 0
                SK_M2WALL = .ToStr(.ToRound(dKg, 0, 0.5))
                oArg.Command = "/OK"
                Exit Function
            End If
            dW = .GetValue("SE.OUT.IntWidth")
            dH = .GetValue("SE.OUT.IntHeight")
            ' The material comes from the SEMAT routine rather than i_MATID, and the second
            ' i_MATKG argument is fixed at 2 through iXX.
            iMatInt = .ToVal(.Execute("SEMAT", "MatID2", 0))
            ' The panel is width + 20 by height + 200, and the opening is cut out at width − 80.
            ' For example, 1000×1000 with a 600×400 opening gives 1.224 − 0.208 = 1.016 m².
            dFree = (dW - 80 + 100) / 1000 * (dH + 200) / 1000
            dby = .GetValue("OP" & iIdx & ".OUT.Width") - 80
            dFc = .GetValue("OP" & iIdx & ".OUT.Height")
            dFree = dFree - ((dby / 1000 * dFc) / 1000)
            dKg = dFree * i_MATKG(iMatInt, iXX)
            SK_M2WALL = .ToStr(.ToRound(dKg, 0, 0.5))
        End With
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - Kg Sup. Scambiatore                                                 -
    ' -----------------------------------------------------------------------
    Public Function SK_PLATEEXCHANGERGUIDES(oArg As [Object])
        Dim iFMode, dELpt As Object
        Dim dDL As Double
        With O
            dW = .GetValue("SE.OUT.IntWidth")
            dH = .GetValue("SE.OUT.IntHeight")
            dELpt = .GetValue("CO.OUT.PtuK")
            dL = .GetValue("SE.OUT.IntLength")
            iMat = i_MATID()
            iFMode = .GetValue("GD.DES.fmode")
            ' Sqrt(2·e·e) is e·√2, the diagonal of a square with side PtuK. For example, 600 gives
            ' about 848.5 mm, which is taken off each guide's length.
            dDL = Sqrt((2 * dELpt) * dELpt)
            ' In fmode 4 the guides run across width and length at height + 80. Otherwise height
            ' and length are used at width + 80. Both plates are summed.
            If iFMode = 4 Then
                dKg3 = (((dW - dDL + 160) / 1000) * (dH + 80) / 1000) * i_MATKG(iMat, 2)
                dKg4 = (((dL - dDL + 160) / 1000) * (dH + 80) / 1000) * i_MATKG(iMat, 2)
            Else
                dKg3 = (((dH - dDL + 160) / 1000) * (dW + 80) / 1000) * i_MATKG(iMat, 2)
                dKg4 = (((dL - dDL + 160) / 1000) * (dW + 80) / 1000) * i_MATKG(iMat, 2)
            End If
            SK_PLATEEXCHANGERGUIDES = .ToStr(.ToRound(dKg3 + dKg4, 0, 0.5))
        End With
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - Kg Supporti Attenuatore                                             -
    ' -----------------------------------------------------------------------
    Public Function SK_SOUNDATTENUATORSUPPORTS(oArg As [Object])
        With O
            dW = .GetValue("SE.OUT.IntWidth")
            dH = .GetValue("SE.OUT.IntHeight")
            dLs = .GetValue("CO.OUT.KLen")
            dHs = .GetValue("CO.OUT.KHeight")
            iMat = i_MATID()
            iQtaL = 1
            iQtaH = 1
            ' Lengths over 2000 and heights over 1860 are halved and their counts set to 2, but
            ' only the height count feeds the weight.
            If dLs > 2000 Then
                dLs = dLs / 2
                iQtaL = 2
            End If
            If dHs > 1860 Then
                dHs = dHs / 2
                iQtaH = 2
            End If
            ' There are four 0.09 m strips across the width for each height count. When the height
            ' was split, two 0.11 m strips along the height are added at argument 1.5. For
            ' example, width 1500 with a split height gives 0.135 × 2 × 4 = 1.08 m² at argument 2.
            dKg1 = (((0.09 * dW) / 1000) * iQtaH * 4) * i_MATKG(iMat, 2)
            If iQtaH > 1 Then dKg1 = dKg1 + (((0.11 * dH) / 1000) * 2 * i_MATKG(iMat, 1.5))
            SK_SOUNDATTENUATORSUPPORTS = .ToStr(.ToRound(dKg1, 0, 0.5))
        End With
        oArg.Command = "/OK"
    End Function
    ' -----------------------------------------------------------------------
    ' - TINDEX                                                              -
    ' -----------------------------------------------------------------------
    Public Function TINDEX(oArg As [Object])
        With O
            ' Returns i_TINDEX as text and does not change oArg.Command.
            TINDEX = .ToStr(i_TINDEX)
        End With
    End Function
    ' -----------------------------------------------------------------------
    ' - TUERRI                                                              -
    ' -----------------------------------------------------------------------
    Public Function TUERRI(oArg As [Object])
        With O
            ' 1 maps to "R", 2 to "L", and any other number to "X".
            Dim iU As Double = .ToVal(oArg.Item(1))
            If iU = 1 Then
                TUERRI = "R"
            ElseIf iU = 2 Then
                TUERRI = "L"
            Else
                TUERRI = "X"
            End If
        End With
    End Function

End Class
