' Computes cost, weight and sizing figures for a plate recuperator from unit dimensions read
' through O, and returns the figure chosen by the selector string in oArg.Item(1). FA_Rec_Piastre
' adds up panel, strip, bracket and filter pieces as areas in square metres. It sums each piece's
' area-based quantity times a material factor into a price, or sums the quantities alone for PESO.
' FA_Filtro_Rec decides whether a filter fits at a 60° base position and sizes an extension in 320
' mm steps. FA_Kit_Giunzione hands its time figure to CondiviseF. Each function sets oArg.Command
' to "/OK" before returning.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports SELLENIX.Condivise_.CondiviseF
Imports SELLENIX.Condivise_
Imports airCalcMacroWrapper

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Each piece area is (w/1000)*(h/1000) m². For example, with Fmode not 4, DS_W 1000, DS_H 800
    ''' and ptuk 100, Spess_Rev is 141.42, the first panel is 1068 by 820.58 and its area is about
    ''' 0.876 m². A selector other than the four handled returns "".
    ''' </summary>
    Public Function FA_Rec_Piastre(ByVal oArg) As Object
        Dim vRetVal As Object = ""
        Dim par_buff As Double = 0
        Dim par_buff_pastre As Double = 0
        Dim piastre As Object = i_MATID()
        Dim bInsu As Boolean = False
        Dim par_buff_insu As Double = 0
        Dim bspes As Double = 0

        'filtro standard
        Dim bspes_multiplo As Integer = 104
        Dim par_buff_filtro As Double = 0
        Dim cff_1 As Double = 0
        Dim cff_2 As Double = 0

        Dim cff_3 As Double = 0
        Dim cff_4 As Double = 0

        Dim cff_5 As Double = 0
        Dim cff_6 As Double = 0
        Dim cff_7 As Double = 0
        Dim cff_8 As Double = 0

        Dim DS_W As Object = O.GetValue("SE.OUT.IntWidth")
        Dim DS_H As Object = O.GetValue("SE.OUT.IntHeight")
        Dim DS_L As Object = O.GetValue("SE.OUT.intlength ")

        Dim Fmode As Object = O.GetValue("GD.DES.Fmode")

        Dim Spess_Plata As Object = O.GetValue("CO.OUT.ptuk")
        ' Spess_Rev is the plate thickness times an approximation of √2.
        Dim Spess_Rev As Object = Spess_Plata * 1.4142
        'Parametri Rec Aria
        Dim Larghezza_Losa As Object = O.GetValue("CO.OUT.ptul")
        Dim RecircleYesNo As Object = O.GetValue("CO.INP.rcjs")

        If O.ListTest("SE.AC", "OUT.textext", "RINSULATED") Then bInsu = True

        '1 COsta Rec

        Dim wCORB_1 As Object
        Dim hCORB_1 As Object

        Dim parBufferCOR_1 As Object
        ' Fmode 4 maps the first panel the other way round: its width comes from DS_H and its
        ' height from DS_W.
        If Fmode <> 4 Then

            wCORB_1 = ((DS_W - 4) + 72)
            hCORB_1 = ((DS_H - Spess_Rev - 60) + 222)

            parBufferCOR_1 = (((wCORB_1 / 1000) * hCORB_1) / 1000) * FA_MATID(piastre, 20)
            ' par_buff_pastre keeps the last panel area assigned to it, and that value is reused
            ' for the standard filter further down.
            par_buff_pastre = (((wCORB_1 / 1000) * hCORB_1) / 1000)

        Else

            wCORB_1 = DS_H - 2
            hCORB_1 = ((DS_W - Spess_Rev - 240) + 454)
            parBufferCOR_1 = (((wCORB_1 / 1000) * hCORB_1) / 1000) * FA_MATID(piastre, 20)
            par_buff_pastre = (((wCORB_1 / 1000) * hCORB_1) / 1000)

        End If

        ' For insulated units the panel quantity is doubled before pricing.
        If bInsu Then
            par_buff_insu += par_buff_pastre
            parBufferCOR_1 = parBufferCOR_1 * 2
        End If


        par_buff += FA_I_MATPR(piastre, 20) * parBufferCOR_1

        If Fmode <> 4 Then
            wCORB_1 = ((DS_W - 2) + 72)
            hCORB_1 = ((DS_L - Spess_Rev - 64) + 222)

        Else

            wCORB_1 = DS_H - 10
            hCORB_1 = ((DS_L - Spess_Rev - 60) + 193.0)

        End If


        Dim lCorb_parbuf As Double = 0


        ' When recirculation is on, the recirculation damper's opening (width × height in m²) is
        ' subtracted from the second panel's area.
        If RecircleYesNo <> 0 Then
            Dim RecircleDamperIndex As Integer = O.ListID("SE.SC", "OUT.classtx", "recircle air damper")
            Dim wCS_RCLDamper As Object = O.GetValue("SC" & RecircleDamperIndex & ".OUT.width")
            Dim hCS_RCLDamper As Object = O.GetValue("SC" & RecircleDamperIndex & ".OUT.height")

            lCorb_parbuf = (wCS_RCLDamper / 1000) * hCS_RCLDamper / 1000

        End If

        cff_2 = (((wCORB_1 / 1000) * hCORB_1) / 1000 - lCorb_parbuf) * FA_MATID(piastre, 20)

        If bInsu Then
            ' par_buff_pastre is reassigned only on insulated units, so the filter below uses the
            ' second panel's area in that case and the first panel's area otherwise.
            par_buff_pastre = (((wCORB_1 / 1000) * hCORB_1) / 1000 - lCorb_parbuf)
            par_buff_insu += par_buff_pastre
            cff_2 = cff_2 * 2
        End If

        par_buff += FA_I_MATPR(piastre, 20) * cff_2

        '3 CORB_3
        If Fmode <> 4 Then


            wCORB_1 = (DS_W - 20)
            hCORB_1 = 56
            cff_3 = (((wCORB_1 / 1000) * hCORB_1) / 1000) * FA_MATID(piastre, 20) * 4
            par_buff += FA_I_MATPR(piastre, 20) * cff_3

        End If

        If Fmode <> 4 Then

            wCORB_1 = (DS_W - 13) + 88
            hCORB_1 = 164

            cff_4 = ((wCORB_1 / 1000) * hCORB_1) / 1000 * FA_MATID(piastre, 15)
            par_buff += FA_I_MATPR(piastre, 15) * cff_4
        End If


        If Fmode <> 4 Then
            wCORB_1 = (DS_W - 13) + 88
            hCORB_1 = 97
            cff_5 = ((wCORB_1 / 1000) * hCORB_1) / 1000 * FA_MATID(piastre, 15)
            par_buff += FA_I_MATPR(piastre, 15) * cff_5
        Else

            wCORB_1 = DS_H + 37
            hCORB_1 = 97
            cff_4 = (((wCORB_1 / 1000) * hCORB_1) / 1000 * FA_MATID(piastre, 15)) * 4
            par_buff += FA_I_MATPR(piastre, 15) * cff_4
        End If
        'Faccio mensole
        If Spess_Plata > 1420 Then
            If DS_W < 2400 Then
                wCORB_1 = Spess_Plata + 50
                hCORB_1 = (63)
                cff_6 = ((((wCORB_1 / 1000) * hCORB_1) / 1000) * FA_MATID(piastre, 15)) * 2
                par_buff += FA_I_MATPR(piastre, 15) * cff_6
            Else
                wCORB_1 = Spess_Plata + 50
                hCORB_1 = (63)
                cff_6 = ((((wCORB_1 / 1000) * hCORB_1) / 1000) * FA_MATID(piastre, 15)) * 4
                par_buff += FA_I_MATPR(piastre, 15) * cff_6
            End If

        End If

        bspes_multiplo = 104
        bspes = 48.8

        'Filtro Standard
        cff_7 = FA_I_MATPR(bspes_multiplo, 999)
        cff_8 = i_MATKG(bspes_multiplo, bspes)
        ' par_buff_filtro is area × cff_8 alone and feeds PESO. The price adds the same product
        ' multiplied by cff_7.
        par_buff_filtro = par_buff_pastre * cff_8
        par_buff += par_buff_pastre * cff_8 * cff_7

        If oArg.Item(1) = "PREZZO" Then
            vRetVal = O.ToRound(par_buff, 2, 0.5)

        ElseIf oArg.Item(1) = "TIMEA" Then

            Dim r_timeA As Double = 0
            vRetVal = O.ToRound(60 * r_timeA / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "TIMEL" Then
            Dim r_timeL As Double = 0
            vRetVal = O.ToRound(60 * r_timeL / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "PESO" Then
            Dim par_buffPeso As Double
            ' PESO sums the quantities before any price factor is applied, plus the filter
            ' quantity.
            par_buffPeso = ((((((parBufferCOR_1 + cff_2) + cff_3) + cff_4) + cff_5) + par_buff_filtro) + cff_6)
            vRetVal = O.ToRound(par_buffPeso, 2, 0.5)

        End If
        oArg.Command = "/OK"
        Return vRetVal
    End Function

    ''' <summary>
    ''' Returns 0/1 for TEST (1 means the base filter position fails), the extension size for
    ''' MISURA, or a fixed length for MISURA2. Other selectors return 0.0.
    ''' </summary>
    Public Function FA_Filtro_Rec(ByVal oArg) As Object
        Dim vRetVal As Object = 0.0
        Dim FiltroOPeso As Integer = 0
        Dim Base As Boolean = True
        Dim vMisura As Double = 0
        Dim plen As Integer = 0

        Dim DS_W As Object = O.GetValue("SE.OUT.IntWidth")
        Dim DS_H As Object = O.GetValue("SE.OUT.IntHeight")
        Dim lunghezza_Plata As Object = O.GetValue("SE.OUT.intlength ")

        Dim Spess_Plata As Object = O.GetValue("SE.CO1.OUT.ptuk")
        Dim Spess_Rev As Object = Spess_Plata * 1.4142
        Dim Profondita_C_P As Object = O.GetValue("SE.CO1.INP.posz")
        Dim Parametrizzazione_Offset As Object
        ' The offset is half of (DS_H - 114), shifted by the configured depth. For example, with
        ' DS_H 2000 and depth 0 it is 943. A positive depth with DS_H strictly between 2200 and
        ' 3000 also removes 890 before halving.
        If Profondita_C_P = 0 Then

            Parametrizzazione_Offset = ((DS_H - 70 - 44) / 2)
        ElseIf Profondita_C_P < 0 Then

            Parametrizzazione_Offset = ((DS_H - 70 - 44) / 2) - Profondita_C_P

        Else
            If DS_H > 2200 And DS_H < 3000 Then

                Parametrizzazione_Offset = (((DS_H - 890 - 70 - 44) / 2) - Profondita_C_P)

            Else

                Parametrizzazione_Offset = ((DS_H - 70 - 44) / 2) - Profondita_C_P

            End If
        End If


        'Filtro Utile

        If DS_H > 600 Then
            ' The value read from intlength is replaced here, so the filter length starts at only
            ' 58 or 50.
            lunghezza_Plata = 58
        Else
            lunghezza_Plata = 50
        End If


        'FILTRO  UTILE SE C'E UNO STACCO 
        FiltroOPeso = O.ListID("SE.CO", "OUT.classkz", "CFH")
        ' When a CFH component exists, the second ";" field of its layout is split on "," and each
        ' value minus 18 is added. For example, "x;100,60" turns 58 into 182. A layout without a
        ' ";" makes the index fail.
        If FiltroOPeso > 0 Then
            Dim ClasLayout As Object = O.GetValue("CO" & FiltroOPeso & ".CAD.layout")
            plen = O.GetValue("CO" & FiltroOPeso & ".OUT.flen")
            Dim sClasLayout As Object = Split(ClasLayout, ";")
            Dim sPos As Object = Split(sClasLayout(1), ",")
            For i As Integer = 0 To UBound(sPos)
                lunghezza_Plata = lunghezza_Plata + (sPos(i) - 18)
            Next
        End If

        'Profondita del rec

        Dim filtro_lunghezza As Object = lunghezza_Plata * Math.Cos(1.047197551)
        ' 1.047197551 rad is 60°, so the filter projects as half its length horizontally and about
        ' 0.866 of it vertically.
        Dim filtro_profondita As Object = lunghezza_Plata * Math.Sin(1.047197551)
        Dim layoutrec_lunghezza As Object = Spess_Rev / 2
        ' Fix(x/160 + 0.99999)*160 rounds up to a multiple of 160. For example, Spess_Rev 1414.2
        ' gives 707.1, and (707.1+110)/160 ≈ 5.11 becomes 6, so the result is 960 - 50 = 910.
        Dim Vis_Offset As Object = Fix(((layoutrec_lunghezza + 110) / 160) + 0.99999) * 160 - 30 - 20

        If filtro_lunghezza < layoutrec_lunghezza Then
            Base = False
        Else
            If filtro_profondita > Parametrizzazione_Offset Then
                Base = False
            End If
        End If

        ' The base position gives either a single 320 step or nothing. Otherwise the 45°
        ' projection (cos 0.785398163) is used, and its excess over the offset, or over layoutrec
        ' + 107, is rounded up to whole 320 steps.
        If Base Then
            If filtro_lunghezza > layoutrec_lunghezza + 107 Then
                vMisura = 320
            Else
                vMisura = 0
            End If
        Else
            Dim filtro_lunghezza_45 As Object = lunghezza_Plata * Math.Cos(0.785398163)

            If filtro_lunghezza_45 > Parametrizzazione_Offset Then
                vMisura = Fix(((filtro_lunghezza_45 - Parametrizzazione_Offset) / 320) + 0.99999) * 320
            Else
                If filtro_lunghezza_45 > layoutrec_lunghezza + 107 Then
                    vMisura = Fix(((filtro_lunghezza_45 - (layoutrec_lunghezza + 107)) / 320) + 0.99999) * 320
                Else
                    vMisura = 0
                End If
            End If
        End If


        If oArg.Item(1) = "TEST" Then
            If Base = True Then
                vRetVal = 0
            Else
                vRetVal = 1
            End If

        ElseIf oArg.Item(1) = "MISURA" Then
            vRetVal = O.ToRound(vMisura, 2, 0.5)
        ElseIf oArg.Item(1) = "MISURA2" Then
            ' MISURA2 ignores vMisura. plen stays 0 without a CFH component, which gives 130.
            If plen < 50 Then
                vMisura = 130
            Else
                vMisura = 290

            End If
            vRetVal = O.ToRound(vMisura, 2, 0.5)
        End If


        oArg.Command = "/OK"

        Return vRetVal

    End Function

    ''' <summary>
    ''' Only TIMEA is handled. It passes height and width to CondiviseF after CInt, which rounds
    ''' halves to the even integer. Any other selector returns "".
    ''' </summary>
    Public Function FA_Kit_Giunzione(ByVal oArg) As Object
        Dim vRetVal As Object = ""
        Dim vDSWidth As Double = O.GetValue("DS.OUT.Width")
        Dim vDSHeight As Double = O.GetValue("DS.OUT.Height")

        If oArg.Item(1) = "TIMEA" Then
            vRetVal = CondiviseF.Fa_Kit_Giunzione_TIMEA(TempoIn.Minuti, CInt(vDSHeight), CInt(vDSWidth))

        End If
        oArg.Command = "/OK"
        Return vRetVal

    End Function

End Class
