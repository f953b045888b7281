' Computes either a price or a quantity total for two fan-related parts, a duct and the motor
' fixing parts, from values read through O. Each function reads its sizes and material IDs,
' derives amounts, then branches on oArg.Item(1). "PRS" looks up unit prices and sums them times
' the amounts, rounded to 2 decimals. Any other value returns the amounts summed and rounded to a
' whole number. A failed price lookup returns an empty string, and oArg.Command is set to "/OK" on
' every path.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Friend Class CCOMMON
    Function SK_DUCTFORFAN(oArg As Object) As Object
        Dim Tmp As Object
        Dim LofA, LofB As String
        Dim AreaA, AreaC, AweigA As Object
        Dim MATIDs, MATIDd As Object
        Dim TothVOL As Object
        Dim EXECMD As String
        Dim EXEVAL, IScommand As Object
        Dim CODs As String


        Dim SIZEa, SIZEb As Object
        Dim XLEN, HEIt, THth As Object
        Dim CADCE As Object
        SIZEa = O.GetValue("SC.OUT.Width")
        SIZEb = O.GetValue("SC.OUT.Height")
        HEIt = O.GetValue("SC.INP.Depth")
        CADCE = O.GetValue("SE.CO1.CAD.ConV3")
        XLEN = CADCE + O.GetValue("GD.CT.Thick") + HEIt

        MATIDd = O.GetValue("SC.INP.MatID")

        ' Material IDs 2 and 3 form group 2 and all others group 1; the group picks the part codes
        ' below.
        If MATIDd = 2 Or MATIDd = 3 Then
            MATIDs = 2
        Else
            MATIDs = 1
        End If

        ' Tmp is the factor passed to i_MATKG, chosen by the larger side: 600 x 400 gives 0.8 and
        ' 900 x 300 gives 1.
        If SIZEa > 800 Or SIZEb > 800 Then
            Tmp = 1
        ElseIf SIZEa > 500 Or SIZEb > 500 Then
            Tmp = 0.8
        Else
            Tmp = 0.6
        End If

        'Calculate DUCT
        AreaA = 2 * (SIZEa + SIZEb + 20)
        ' For 600 x 400, AreaA = 2040 and AreaC = 2000, so LofA = 2.0 and LofB = 1.2 (0.6 x 2.0,
        ' as no side exceeds 799).
        AreaC = (SIZEa + SIZEb) * 2
        TothVOL = XLEN / 1000 * AreaA / 1000 'GLASS VOLUME
        AweigA = TothVOL * Me.i_MATKG(MATIDd, Tmp)
        If MATIDs = 1 And (SIZEa > 799 Or SIZEb > 799) Then
            CODs = "82002 E30" : LofA = AreaC / 1000 : LofB = 0.9 * AreaC / 1000 : EXECMD = "82005 H30" : THth = 4 : EXEVAL = 0.48
            'regular-a insulation
        ElseIf MATIDs = 1 Then
            CODs = "82001 E20" : LofA = AreaC / 1000 : LofB = 0.6 * AreaC / 1000 : EXECMD = "82004 H20" : THth = 4 : EXEVAL = 0.2
            'regular-a
        ElseIf MATIDs = 2 And (SIZEa > 799 Or SIZEb > 799) Then
            CODs = "82012 E30I" : LofA = AreaC / 1000 : LofB = 0.9 * AreaC / 1000 : EXECMD = "82014 H30I" : THth = 4 : EXEVAL = 0.48
            'improve-a with insulation
        Else
            CODs = "82011 E20I" : LofA = AreaC / 1000 : LofB = 0.6 * AreaC / 1000 : EXECMD = "82013 H20I" : THth = 4 : EXEVAL = 0.2
            'improve-a without insulation
        End If

        If oArg.Item(1) = "PRS" Then
            Dim iTmpVal As Double = 0
            ' Tmp is reused for the looked-up price, so the size factor is gone after this line.
            ' Each failed lookup returns an empty string through 999.
            IScommand = "SH-" & Me.i_MATCOD(MATIDd) & "-000" : If Not O.GetPrice(IScommand, Tmp) Then SK_DUCTFORFAN = "" : GoTo 999
            iTmpVal += Tmp * AweigA

            IScommand = CODs : If Not O.GetPrice(IScommand, Tmp) Then SK_DUCTFORFAN = "" : GoTo 999
            iTmpVal += Tmp * LofA
            IScommand = EXECMD : If Not O.GetPrice(IScommand, Tmp) Then SK_DUCTFORFAN = "" : GoTo 999
            iTmpVal += Tmp * THth

            SK_DUCTFORFAN = O.ToStr(O.ToRound(iTmpVal, 2, 0.5))
        Else
            ' The non-price result adds AweigA, the LofB length and the fixed EXEVAL as plain
            ' numbers.
            SK_DUCTFORFAN = O.ToStr(O.ToRound(AweigA + LofB + EXEVAL, 0, 0.5))
        End If
999:    ''20170720 LIC Temp Error Process
        oArg.Command = "/OK"
    End Function

    Function SK_FANMOTORFIXINGPARTS(oArg As Object) As Object
        Dim Tmp, AratH As Object
        Dim LofA, TotLOF, AweigA As Object
        Dim MATIDd, tickn, BrMtot As Object
        Dim IScommand As Object
        Dim SIZEa, SIZEb As Object
        Dim TS, BL, BH, BA, BB, Mcod, MOTcode As Object
        Dim XLEN, RoomSize, CADCE As Object

        MATIDd = Me.i_MATID
        ' Material 5 is costed and weighed as material 1.
        If MATIDd = 5 Then : MATIDd = 1
        End If

        SIZEa = O.GetValue("SE.OUT.IntWidth")
        SIZEb = O.GetValue("SE.OUT.IntHeight")

        ' Tmp first holds the frame length; LofA must be computed before the price lookups
        ' overwrite it.
        Tmp = O.GetValue("SE.CO1.CAD.BfrmLen")
        TS = O.GetValue("SE.CO1.CAD.bfrmhei")
        BH = O.GetValue("SE.CO1.CAD.sdbshei")
        BL = O.GetValue("SE.CO1.CAD.sdbswid")

        '' Define for FanMotorBedPlate
        AratH = O.GetValue("SE.CO1.OUT.OpRi")
        BA = O.GetValue("SE.CO1.OUT.SizeA")
        BB = O.GetValue("SE.CO1.OUT.SizeB")
        XLEN = ((O.GetValue("SE.CO2.OUT.Bgr") * 2) + 60)
        CADCE = O.GetValue("SE.CO1.CAD.ConV3")
        ' A negative ConV3 or an AratH of 2 or less zeroes CADCE, which makes TotLOF zero.
        If CADCE < 0 Or AratH <= 2 Then CADCE = 0
        Mcod = O.GetValue("SE.CO1.CAD.BfrmCode")
        MOTcode = O.GetValue("SE.CO1.CAD.hmotcode")
        BrMtot = O.GetValue("SE.CO1.CAD.hmotkg")
        tickn = O.GetValue("SE.CO1.INP.Fqta")

        ' For BH 100, BL 200 and a SIZEa of 1000, the factor is (200+200+50)/1000 x 1 x 2 = 0.9
        ' before i_MATKG.
        AweigA = (((((BH * 2) + BL + 50) / 1000 * SIZEa / 1000) * 2) * Me.i_MATKG(MATIDd, 2))

        'LOF.NO.1
        TotLOF = ((((BA / 1000 + BB / 1000) * 2) * CADCE) / 1000) * Me.i_MATKG(MATIDd, 0.8)
        'BENT WIDTH

        'LOF.NO.2
        If TS = 40 Then
            LofA = 2.1 * ((Tmp / 1000) + ((BA + TS * 2) / 1000)) * 2
            If MATIDd = 2 Or MATIDd = 3 Then
                Mcod = "FORO 40-40-2 N"
            Else
                Mcod = "FORO 40-40-2 V"
            End If
        ElseIf TS = 50 Then
            LofA = 3.1 * ((Tmp / 1000) + ((BA + TS * 2) / 1000)) * 2
            If MATIDd = 2 Or MATIDd = 3 Then
                Mcod = "FORO 50-50-2 N"
            Else
                Mcod = "FORO 50-50-2 V"
            End If
        Else
            LofA = 7.1 * ((Tmp / 1000) + ((BA + TS * 2) / 1000)) * 2
            If MATIDd = 2 Or MATIDd = 3 Then
                Mcod = "FORO 80-80-2 N"
            Else
                Mcod = "FORO 80-80-2 V"
            End If
        End If


        'PANEL AREA / DEDUCT
        Dim ColPanelArea As Double = 0
        ' The panel term applies only when VRSHEETPAN returns 1; otherwise ColPanelArea stays 0.
        If O.Execute("VRSHEETPAN") = 1 Then
            'Sheet A
            ColPanelArea = ((SIZEb / 1000 * SIZEa) / 1000)

            ' The area of the tickn bed sheets is subtracted when the internal height exceeds
            ' 1240, or always outside price mode.
            If O.GetValue("SE.OUT.IntHeight") > 1240 Or oArg.Item(1) <> "PRS" Then
                'Deduct BedSheet Metarial Weight
                ColPanelArea -= (tickn * ((O.GetValue("SE.CO1.OUT.SizeA") / 1000) * O.GetValue("SE.CO1.OUT.SizeB") / 1000))
            End If

            ' RoomSize holds the panel material ID from SEMAT, not a size, and also picks the
            ' sheet price code below.
            RoomSize = O.ToVal(O.Execute("SEMAT", "MatID2", 0))
            ColPanelArea *= Me.i_MATKG(RoomSize, 2)
        End If

        If oArg.Item(1) = "PRS" Then
            Dim iTmpVal As Double = 0

            'PANNEL AREA /DEDUCT
            IScommand = "SH-" & Me.i_MATCOD(MATIDd) & "-000" : If Not O.GetPrice(IScommand, Tmp) Then SK_FANMOTORFIXINGPARTS = "" : GoTo 999
            iTmpVal += Tmp * (AweigA + (TotLOF * tickn))
            ' The second sheet price is looked up only when a panel area exists, so a missing code
            ' for it cannot fail the call otherwise.
            If ColPanelArea <> 0 Then
                IScommand = "SH-" & Me.i_MATCOD(RoomSize) & "-000" : If Not O.GetPrice(IScommand, Tmp) Then SK_FANMOTORFIXINGPARTS = "" : GoTo 999
                iTmpVal += Tmp * ColPanelArea
            End If

            IScommand = Mcod : If Not O.GetPrice(IScommand, Tmp) Then SK_FANMOTORFIXINGPARTS = "" : GoTo 999
            iTmpVal += Tmp * LofA * tickn
            IScommand = MOTcode : If Not O.GetPrice(IScommand, Tmp) Then SK_FANMOTORFIXINGPARTS = "" : GoTo 999
            iTmpVal += Tmp * tickn

            SK_FANMOTORFIXINGPARTS = O.ToStr(O.ToRound(iTmpVal, 2, 0.5))
        Else
            ' Here the per-unit terms LofA, BrMtot and TotLOF are scaled by tickn, and AweigA and
            ' ColPanelArea are added once.
            SK_FANMOTORFIXINGPARTS = O.ToStr(O.ToRound(AweigA + (LofA * tickn) + ColPanelArea + (BrMtot * tickn) + (TotLOF * tickn), 0, 0.5))
        End If
999:    ''20170720 LIC Temp Error Process
        ' Reached after both success and a failed lookup, so callers tell them apart by the empty
        ' result.
        oArg.Command = "/OK"
    End Function
End Class
