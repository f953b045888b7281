' Estimates a cost figure, a quantity total and fixed times for a fan section and for a
' rotary-recovery section, using dimensions read through O.GetValue. Each function turns
' millimetre sizes into square-metre areas and multiplies each area by an FA_MATID factor for
' material code 15 or 20. It then adds that quantity times FA_I_MATPR to a running total.
' oArg.Item(1) picks the output: "PREZZO" returns the running total, "PESO" the sum of quantities,
' and "TIMEA" or "TIMEL" a time. oArg.Command is set to "/OK" even when no option matched and the
' result is "".
Imports VB = Microsoft.VisualBasic
Imports System.Math


Partial Friend Class CCOMMON


#Region "Funzioni Vendita"

    ''' <summary>
    ''' CO.OUT.ecmot equal to 0 takes the radial path and any other value the axial path. MOT_WEIGHT
    ''' collects FA_I_MATPR times each quantity, and nr_mot collects the bare quantities.
    ''' </summary>
    Public Function FA_Vent_PF(ByVal oArg As Object) As Object

        Dim res_vento As Object = ""
        Dim nr_mot As Double = 0
        Dim MAT_K As Object
        Dim MAT_RM As Object
        Dim MOT_WEIGHT As Double = 0
        Dim AREAFF As Double = 0

        Dim CONO_MATID As Object = i_MATID()
        Dim W_IN As Object = O.GetValue("SE.OUT.IntWidth")
        Dim H_IN As Object = O.GetValue("SE.OUT.IntHeight")
        Dim W_FAN As Object = O.GetValue("CO.OUT.sizea")
        Dim H_FAN As Object = O.GetValue("CO.OUT.sizeb")
        Dim FAN_TYPE As Object = O.GetValue("CO.OUT.ecmot")
        Dim MOT_SIZE As Object = O.GetValue("CO.OUT.sized")
        Dim FQTA As Object = O.GetValue("CO.INP.fqta")
        Dim RQTA As Object = O.GetValue("CO.INP.rqta")

        Dim FSDESIGN As Boolean = False
        If O.GetValue("CO.INP.fsdesign") = 1 Then
            FSDESIGN = True
        End If

        ' This is the number of fan openings, and only the axial path uses it.
        AREAFF = FQTA * RQTA

        If FAN_TYPE = 0 Then 'RADIAL FAN MODEL
            Dim MOT_COAT As Double = 0
            Dim MOT_ENT As Double = 0
            Dim MOT_CAV As Double = 0
            Dim CATKG As Double = 0
            ' CATKG multiplies the first radial piece, so sizes up to 355 make MOT_COAT zero.
            If MOT_SIZE <= 355 Then
                CATKG = 0
            ElseIf MOT_SIZE <= 560 Then
                CATKG = 2
            Else
                CATKG = 3
            End If

            MAT_K = W_IN - 4
            MAT_RM = 188
            ' Each /1000 turns millimetres into metres; for example, W_IN 1004 gives 1.000 × 0.188
            ' = 0.188 m² before the factor and CATKG.
            MOT_COAT = ((MAT_K / 1000 * MAT_RM) / 1000) * FA_MATID(CONO_MATID, 20) * CATKG
            MOT_WEIGHT = MOT_WEIGHT + FA_I_MATPR(CONO_MATID, 20) * MOT_COAT

            MAT_K = W_IN - 4
            MAT_RM = H_IN - 4
            MOT_ENT = (MAT_K / 1000 * MAT_RM) / 1000 * FA_MATID(CONO_MATID, 15)
            MOT_WEIGHT = MOT_WEIGHT + FA_I_MATPR(CONO_MATID, 15) * MOT_ENT

            If MOT_SIZE > 400 Then
                MAT_K = H_IN - 4
                MAT_RM = 102
                ' The /2 and *2 cancel, so the full (H_IN − 4) × 102 area is used.
                MOT_CAV = (MAT_K / 1000 * MAT_RM / 1000) / 2 * FA_MATID(CONO_MATID, 20) * 2
                MOT_WEIGHT = MOT_WEIGHT + FA_I_MATPR(CONO_MATID, 20) * MOT_CAV
            End If

            nr_mot = MOT_ENT + MOT_COAT + MOT_CAV
        Else 'AXIAL FAN MODEL

            Dim MOT_COAT As Double = 0
            Dim MOT_CAV As Double = 0

            MAT_K = W_IN - 4
            MAT_RM = H_IN - 4
            ' Net panel area minus all fan openings, scaled by 1.25. For example, a 1000 × 1000
            ' panel with two 500 × 500 fans gives 1 − 0.25 × 2 = 0.5 m².
            MOT_COAT = (MAT_K / 1000 * MAT_RM / 1000 - (W_FAN / 1000 * H_FAN / 1000) * AREAFF) * (FA_MATID(CONO_MATID, 20) * 1.25)
            MOT_WEIGHT = MOT_WEIGHT + FA_I_MATPR(CONO_MATID, 20) * MOT_COAT

            If MOT_SIZE > 450 Then
                MAT_K = 226
                MAT_RM = 426
                MOT_CAV = (MAT_K / 1000 * MAT_RM / 1000) / 2 * FA_MATID(CONO_MATID, 20) * 2
                MOT_WEIGHT = MOT_WEIGHT + FA_I_MATPR(CONO_MATID, 20) * MOT_CAV
            End If
            nr_mot = MOT_COAT + MOT_CAV
        End If

        ' Any other option leaves res_vento as "".
        If oArg.Item(1) = "PREZZO" Then
            res_vento = O.ToRound(MOT_WEIGHT, 2, 0.5)
        ElseIf oArg.Item(1) = "TIMEA" Then

            Dim res_temp As Double = 0
            ' The size band sets res_temp, and the result is 60 × res_temp / 1000 rounded to a
            ' whole number. For example, radial size 400 gives 700 and then 42; with fsdesign set,
            ' 42 × 2 × 1.3 = 109.2 rounds to 109.
            If FAN_TYPE = 0 Then
                If MOT_SIZE < 260 Then
                    res_temp = 500
                ElseIf MOT_SIZE < 360 Then
                    res_temp = 550
                ElseIf MOT_SIZE < 640 Then
                    res_temp = 700
                Else
                    res_temp = 1500
                End If
            Else
                If MOT_SIZE <= 500 Then
                    res_temp = 750
                Else
                    res_temp = 1500
                End If
            End If

            res_vento = O.ToRound((60 * res_temp) / 1000, 0, 0.5)
            If FSDESIGN = True Then
                res_vento = Math.Round(res_vento * 2 * 1.3)
            End If

        ElseIf oArg.Item(1) = "TIMEL" Then
            Dim res_temp As Double = 0
            ' Same formula with smaller band values, and the axial boundary is 420 instead of 500.
            If FAN_TYPE = 0 Then
                If MOT_SIZE < 260 Then
                    res_temp = 150
                ElseIf MOT_SIZE < 360 Then
                    res_temp = 150
                ElseIf MOT_SIZE < 640 Then
                    res_temp = 260
                Else
                    res_temp = 350
                End If
            Else
                If MOT_SIZE < 420 Then
                    res_temp = 180
                Else
                    res_temp = 260
                End If
            End If

            res_vento = O.ToRound((60 * res_temp) / 1000, 0, 0.5)
            If FSDESIGN = True Then
                res_vento = Math.Round(res_vento * 2 * 1.3)
            End If

        ElseIf oArg.Item(1) = "PESO" Then
            res_vento = O.ToRound(nr_mot, 2, 0.5)
        End If
        oArg.Command = "/OK"

        Return res_vento

    End Function

    ''' <summary>
    ''' Returns the same options as FA_Vent_PF, but TIMEA and TIMEL always give 0, and extra pieces
    ''' depend on the insulated flag.
    ''' </summary>
    Public Function FA_Rec_Rotativo(ByVal oArg As Object) As Object

        Dim res_vento As Object = ""
        Dim TOT_WEIGHT As Double = 0
        Dim PESO_UNI As Double = 0

        Dim CONO_MATID As Object = i_MATID()

        Dim RINS As Boolean = False
        Dim MAT_L As Double = 0
        Dim MAT_K As Object
        Dim MAT_W As Integer = 104
        Dim MAT_S As Double = 0
        Dim MAT_RM As Object
        Dim MAT_COD As Integer = 2
        Dim MAT_GRIDW As Double = 0
        Dim MAT_GRIDH As Double = 0
        Dim MAT_GRIDS As Double = 0
        Dim MAT_GRIDL As Double = 0
        Dim MAT_ISOLL As Double = 0
        Dim MAT_ISOLT As Double = 0

        Dim W_IN As Object = O.GetValue("SE.OUT.IntWidth")
        Dim H_IN As Object = O.GetValue("SE.OUT.IntHeight")
        Dim L_IN As Object = O.GetValue("SE.OUT.intlength ")
        Dim W_OUT As Object = O.GetValue("CO.OUT.width")
        Dim H_OUT As Object = O.GetValue("CO.OUT.height")
        Dim D_OUT As Object = O.GetValue("CO.OUT.depth")

        ' Any nonzero ListTest result for RINSULATED turns on the insulated extras.
        Dim RINSULATED As Integer = O.ListTest("SE.AC", "OUT.textext", "RINSULATED")
        If RINSULATED <> 0 Then RINS = True

        ' For example, W_IN 1000, H_IN 1200 and H_OUT 800 give 1050 × 471 mm, which is 0.49455 m²,
        ' counted four times.
        MAT_K = W_IN + 50
        MAT_RM = ((H_IN - H_OUT) / 2 + 220) + 51
        MAT_ISOLL = (MAT_K / 1000 * MAT_RM / 1000) * FA_MATID(CONO_MATID, 15) * 4
        TOT_WEIGHT = TOT_WEIGHT + FA_I_MATPR(CONO_MATID, 15) * MAT_ISOLL

        ' The piece count doubles with each width band: up to 1100 gives 2, up to 1580 gives 4, up
        ' to 2860 gives 8, and wider gives 16.
        If W_IN <= 1100 Then
            MAT_COD = 2
        ElseIf W_IN <= 1580 Then
            MAT_COD = 4
        ElseIf W_IN <= 2860 Then
            MAT_COD = 8
        Else
            MAT_COD = 16
        End If
        MAT_K = 487
        MAT_RM = ((H_IN - H_OUT) / 2 - 5) + 52
        MAT_GRIDH = (MAT_K / 1000 * MAT_RM / 1000) * FA_MATID(CONO_MATID, 20) * MAT_COD
        TOT_WEIGHT = TOT_WEIGHT + FA_I_MATPR(CONO_MATID, 20) * MAT_GRIDH

        MAT_K = W_IN - 4
        MAT_RM = 52
        MAT_GRIDW = (MAT_K / 1000 * MAT_RM / 1000) * FA_MATID(CONO_MATID, 15) * 4
        TOT_WEIGHT = TOT_WEIGHT + FA_I_MATPR(CONO_MATID, 15) * MAT_GRIDW

        ' The insulated block below reuses these MAT_K and MAT_RM values for MAT_GRIDL.
        MAT_K = W_IN - 4 + 54
        MAT_RM = L_IN - D_OUT + 54 + 54
        MAT_ISOLT = (MAT_K / 1000 * MAT_RM / 1000) * FA_MATID(CONO_MATID, 15)

        ' Without insulation, MAT_GRIDL stays 0, so the material 104 term adds nothing to the
        ' total.
        If RINS = True Then 'Se insonorizzato
            MAT_GRIDL = (MAT_K / 1000 * MAT_RM / 1000)
            MAT_ISOLT = MAT_ISOLT * 2
        End If

        TOT_WEIGHT = TOT_WEIGHT + FA_I_MATPR(CONO_MATID, 15) * MAT_ISOLT

        MAT_K = H_OUT
        MAT_RM = ((W_IN - W_OUT) / 2 + 30) + 17
        MAT_GRIDS = (MAT_K / 1000 * MAT_RM / 1000) * FA_MATID(CONO_MATID, 15) * 4
        TOT_WEIGHT = TOT_WEIGHT + FA_I_MATPR(CONO_MATID, 15) * MAT_GRIDS

        MAT_K = 102
        MAT_RM = W_IN - 13 + 88
        MAT_S = (MAT_K / 1000 * MAT_RM / 1000) * FA_MATID(CONO_MATID, 15) * 4
        TOT_WEIGHT = TOT_WEIGHT + FA_I_MATPR(CONO_MATID, 15) * MAT_S

        MAT_W = 104
        MAT_L = 48.8
        Dim Pesounit As Double = FA_I_MATPR(MAT_W, 999)
        Dim PesoUnit_Matcode_999 As Double = i_MATKG(MAT_W, MAT_L)
        ' PESO_UNI scales the i_MATKG result by MAT_GRIDL, so it is 0 when MAT_GRIDL is 0.
        PESO_UNI = MAT_GRIDL * PesoUnit_Matcode_999

        ' This follows the same pattern as the other pieces: quantity × i_MATKG result ×
        ' FA_I_MATPR(104, 999).
        TOT_WEIGHT = TOT_WEIGHT + (MAT_GRIDL * PesoUnit_Matcode_999 * Pesounit)

        If oArg.Item(1) = "PREZZO" Then
            res_vento = O.ToRound(TOT_WEIGHT, 2, 0.5)
        ElseIf oArg.Item(1) = "TIMEA" Then
            ' res_temp is never assigned a value here, so the result rounds 0 to 0.
            Dim res_temp As Double = 0
            res_vento = O.ToRound((60 * res_temp) / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "TIMEL" Then
            Dim res_temp As Double = 0
            res_vento = O.ToRound((60 * res_temp) / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "PESO" Then
            ' Sums the same quantities that fed TOT_WEIGHT, without the FA_I_MATPR multipliers.
            Dim TOT_WEIGHT1 As Double = MAT_ISOLL + MAT_GRIDH + MAT_GRIDW + MAT_ISOLT + MAT_GRIDS + MAT_S + PESO_UNI
            res_vento = O.ToRound(TOT_WEIGHT1, 2, 0.5)
        End If
        ' The command is set whichever option was requested.
        oArg.Command = "/OK"

        Return res_vento

    End Function

#End Region

End Class
