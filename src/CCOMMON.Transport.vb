' Two late-bound entry points read values by key path and list query and turn them into text. One
' computes a transport size as length x height x depth, or a labelled breakdown of it, by adding
' allowances to the raw DS dimensions. The other builds a section code from a prefix and an
' extension selector. Each takes its arguments from oArg.Item and sets oArg.Command to "/OK".
' Neither keeps state between calls, so each result follows whatever the queried values are at
' call time.
Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    ''' <summary>
    ''' oArg.Item(1) picks the output: "L" gives the labelled breakdown built in s_out, and any
    ''' other value gives "LxHxD" from the adjusted totals. The allowances come from three stages:
    ''' flags from the DS and GD.AC values, a walk over every SE and its CO and OP children that
    ''' accumulates opening amounts, and the final sums. "SI" is only a starting value, because the
    ''' final Select and the Catch both reassign the result.
    ''' </summary>
    Public Function FA_DS_Trasportabile(ByVal oArg) As Object
        FA_DS_Trasportabile = "SI"
        Dim s As String = oArg.Item(1)
        Dim s_out As String = String.Empty
        Dim i_DS_LUNG As Integer = 0
        Dim i_DS_ALT As Integer = 0
        Dim i_DS_PROF As Integer = 0
        Dim i_DS_BF As Integer = 0
        Dim i_BF_Alt As Integer = 0
        Dim s_seids As String = String.Empty
        Dim b_TcElements As Boolean = False
        Dim b_Tetto As Boolean = False
        Dim i_GDAC_ROOF As Integer = 0
        Dim i_GDAC_ROOFS As Integer = 0
        Dim i_GDAC_Camion As Integer = 0
        Dim i_GDAC_Container As Integer = 0
        Dim i_GDAC_PACK3 As Integer = 0
        Dim i_GDAC_PACK4 As Integer = 0
        Dim b_Camion As Boolean = False
        Dim b_Container As Boolean = False

        Dim b_PallInPiedi As Boolean = False
        Try
            ' CInt here and the implicit conversions on the next lines throw on non-numeric text,
            ' which sends control to the Catch and makes the result an empty string.
            i_DS_LUNG = CInt(O.GetValue("DS.OUT.length"))
            i_DS_ALT = O.GetValue("DS.OUT.height")
            i_DS_PROF = O.GetValue("DS.OUT.width")
            i_DS_BF = O.GetValue("DS.OUT.bframe")
            s_seids = O.GetValue("DS.OUT.seids")
            ' Contains is a substring test on the whole seids text, so any listed code appearing
            ' anywhere in it sets b_TcElements, which later offers 110 as a depth candidate.
            If s_seids.Contains("ERC") Then b_TcElements = True
            If s_seids.Contains("ERH") Then b_TcElements = True
            If s_seids.Contains("WTH") Then b_TcElements = True
            If s_seids.Contains("WTK") Then b_TcElements = True
            If s_seids.Contains("DB") Then b_TcElements = True
            If s_seids.Contains("PTD") Then b_TcElements = True
            If s_seids.Contains("RTC") Then b_TcElements = True
            If s_seids.Contains("HK") Then b_TcElements = True
            If s_seids.Contains("KH") Then b_TcElements = True

            ' Each LISTTEST result is compared with 1, and only an exact 1 raises the matching
            ' flag.
            i_GDAC_Camion = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CAMION}")
            i_GDAC_Container = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CONTAINER}")
            If i_GDAC_Camion = 1 Then b_Camion = True
            If i_GDAC_Container = 1 Then i_GDAC_Container = -1
            i_GDAC_PACK3 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK3}")
            i_GDAC_PACK4 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK4}")
            ' b_PallInPiedi raises the height allowance from 120 to 150 and replaces the depth and
            ' length rules with a flat 300 each, unless mode "P" clears it further down.
            If i_GDAC_PACK3 = 1 Or i_GDAC_PACK4 = 1 Then b_PallInPiedi = True


            i_GDAC_ROOF = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;ROOF}")
            i_GDAC_ROOFS = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;ROOFS}")
            If i_GDAC_ROOF = 1 Or i_GDAC_ROOFS = 1 Then b_Tetto = True

            Dim i_Bfid As Integer = 0
            ' The BFRAME accessory height is read only when DS.OUT.bframe is 1; otherwise i_BF_Alt
            ' stays 0 and adds nothing to the height.
            If i_DS_BF = 1 Then
                i_Bfid = O.ListID("GD.AC", "OUT.cgrp", "BFRAME")
                i_BF_Alt = O.GetValue("AC" & i_Bfid & ".SC.INP.Height")
            End If

            'SPAZIO PER ENTRARE
            Dim s_DS_SE As String = O.GetValue("DS.SE")

            Dim arr_SE() As String = Nothing
            Dim s_SE_CLASSKZ As String = String.Empty
            Dim s_SC_IH As String = String.Empty
            Dim i_SC_IH As Integer = 0
            Dim i_SC_INTERR As Integer = 0
            Dim i_Interr As Integer = 0
            Dim i_Valvola As Integer = 0
            Dim b_ValvolaK As Boolean = False
            Dim s_Interr As String = String.Empty
            Dim s_Valvola As String = String.Empty

            Dim s_SE_CO As String = String.Empty
            Dim arr_Co() As String = Nothing
            Dim s_CO_CLASSKZ As String = String.Empty
            Dim s_SE_OP As String = String.Empty
            Dim arr_op() As String = Nothing
            Dim s_OP_CLASSKZ As String = String.Empty
            Dim s_OP_SE As String = String.Empty
            Dim arr_OP_SC() As String = Nothing
            Dim s_SC_CLASSKZ As String = String.Empty
            Dim i_Joint As Integer = 0
            Dim i_Slider1 As Integer = 0
            Dim i_Slider2 As Integer = 0
            Dim i_Slider3 As Integer = 0
            Dim i_nrOp As Integer = 0
            Dim i_nrVerso As Integer = 0

            Dim b_RulliA As Boolean = False
            Dim i_RulliA_Opening As Integer = 0
            Dim b_RulliB As Boolean = False
            Dim i_RulliB_Opening As Integer = 0
            Dim b_RulliC As Boolean = False
            Dim i_RulliC_Opening As Integer = 0

            ' A blank DS.SE skips the whole walk, leaving every opening at 0 and every Rulli flag
            ' off.
            If s_DS_SE.Trim.Length > 0 Then
                arr_SE = StringEx.Split(s_DS_SE.Trim, ",", False)
                For Each s_SE In arr_SE
                    'CONTATTO SPORGENTE COLONNA
                    Erase arr_op
                    ' i_SC_IH is overwritten by each SE whose REP query returns text, so the last
                    ' such SE decides, not the largest. A non-numeric result throws and ends in an
                    ' empty return.
                    s_SC_IH = O.ExecuteString("{MI:ACFIELD;SE" & s_SE & ".SC;OUT.classkz;REP;OUT.depth;NF}")
                    If s_SC_IH.Length > 0 Then i_SC_IH = s_SC_IH
                    s_Interr = O.ExecuteString("{MI:ACFIELD;SE" & s_SE & ".SC;OUT.classkz;FU;INP.cable;NF}")
                    ' The FU depth counts only when the cable input is exactly "1", and
                    ' i_SC_INTERR keeps the largest such depth over all SE.
                    If s_Interr = "1" Then
                        i_Interr = O.ToVal(O.ExecuteString("{MI:ACFIELD;SE" & s_SE & ".SC;OUT.classkz;FU;OUT.depth;NF}"))
                        If i_SC_INTERR < i_Interr Then i_SC_INTERR = i_Interr
                    End If
                    s_SE_CLASSKZ = O.GetValue("SE" & s_SE & ".OUT.classkz")
                    ' CO depths are checked only for SE with these four class codes. Any CH1 or
                    ' CK1 child with a positive HWV depth sets b_ValvolaK, which later replaces
                    ' every other depth allowance with a flat 500.
                    If s_SE_CLASSKZ.Trim = "WTH" Or s_SE_CLASSKZ.Trim = "WTK" Or
                       s_SE_CLASSKZ.Trim = "HK" Or s_SE_CLASSKZ.Trim = "KH" Then
                        s_SE_CO = O.GetValue("SE" & s_SE & ".CO")
                        If s_SE_CO.Trim.Length > 0 Then
                            arr_Co = StringEx.Split(s_SE_CO.Trim, ",", False)
                            For Each s_CO In arr_Co
                                s_CO_CLASSKZ = O.GetValue("CO" & s_CO & ".OUT.classkz")
                                Dim i_CO_Depth As Integer = 0
                                If s_CO_CLASSKZ.Trim = "CH1" Or s_CO_CLASSKZ.Trim = "CK1" Then
                                    i_CO_Depth = O.ToVal(O.ExecuteString("{MI:ACFIELD;CO" & s_CO & ".AC;OUT.zgrp;HWV;OUT.depth;NF}"))
                                    If i_CO_Depth > 0 Then
                                        If i_Valvola < i_CO_Depth Then i_Valvola = i_CO_Depth
                                        b_ValvolaK = True
                                    End If
                                End If

                            Next
                        End If
                    End If

                    ' Each OP of the SE adds to one of three opening accumulators chosen by its
                    ' class letter, so the amounts add up across all OP of all SE.
                    s_SE_OP = O.GetValue("SE" & s_SE & ".OP")
                    If s_SE_OP.Trim.Length > 0 Then
                        arr_op = StringEx.Split(s_SE_OP.Trim, ",", False)
                        For Each s_OP In arr_op
                            s_OP_CLASSKZ = O.GetValue("OP" & s_OP & ".OUT.classkz")
                            ' The JS test and the three slider tests are read again for each OP,
                            ' and i_nrVerso and i_Joint are reset so no count carries over from
                            ' the previous OP.
                            i_nrOp = O.ExecuteString("{MI:LISTTEST;OP" & s_OP & ".SC;OUT.classkz;JS}")
                            i_Slider1 = O.ExecuteString("{MI:LISTTEST;OP" & s_OP & ".SC;OUT.classkz;ST1}")
                            i_Slider2 = O.ExecuteString("{MI:LISTTEST;OP" & s_OP & ".SC;OUT.classkz;SVK}")
                            i_Slider3 = O.ExecuteString("{MI:LISTTEST;OP" & s_OP & ".SC;OUT.classkz;RAU}")
                            i_nrVerso = 0
                            i_Joint = 0
                            ' With a JS entry the OP counts 1 plus one per slider flag, but only
                            ' when i_Joint ends at 0. Without JS, only the slider flags count.
                            ' Example: JS present, no joint, and ST1 and RAU both at 1 gives
                            ' i_nrVerso = 3.
                            If i_nrOp = 1 Then
                                'Verificare se ha un joint
                                s_OP_SE = O.GetValue("OP" & s_OP & ".SC")
                                If s_OP_SE.Trim.Length > 0 Then
                                    arr_OP_SC = StringEx.Split(s_OP_SE.Trim, ",", False)
                                    For Each F_Se In arr_OP_SC
                                        s_SC_CLASSKZ = O.GetValue("SC" & F_Se & ".OUT.classkz")
                                        If s_SC_CLASSKZ.Trim = "JS" Then
                                            i_Joint = O.GetValue("SC" & F_Se & ".INP.internal")
                                            ' The loop stops at the first JS child with internal
                                            ' 1. A JS child with any other nonzero value also
                                            ' leaves i_Joint nonzero, and that too blocks the
                                            ' count.
                                            If i_Joint = 1 Then Exit For 'Se ha un Joint non ribalto
                                        End If
                                    Next
                                End If
                                If i_Joint = 0 Then
                                    i_nrVerso += 1
                                    If i_Slider1 = 1 Then i_nrVerso += 1
                                    If i_Slider2 = 1 Then i_nrVerso += 1
                                    If i_Slider3 = 1 Then i_nrVerso += 1
                                End If
                            Else
                                If i_Slider1 = 1 Then i_nrVerso += 1
                                If i_Slider2 = 1 Then i_nrVerso += 1
                                If i_Slider3 = 1 Then i_nrVerso += 1
                            End If

                            ' Each counted OP adds 120 per count, minus 70 when RAU is 1. A and B
                            ' feed the B opening (depth), C, D, M and N feed the A opening
                            ' (height), and E to L feed the C opening (length). Example: class C
                            ' with i_nrVerso 3 and RAU set adds 360 - 70 = 290 to the A opening.
                            If i_nrVerso > 0 Then
                                Select Case s_OP_CLASSKZ
                                    Case "A"
                                        b_RulliB = True
                                        i_RulliB_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliB_Opening -= 70
                                    Case "B"
                                        b_RulliB = True
                                        i_RulliB_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliB_Opening -= 70
                                    Case "C"
                                        b_RulliA = True
                                        i_RulliA_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliA_Opening -= 70
                                    Case "D"
                                        b_RulliA = True
                                        i_RulliA_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliA_Opening -= 70

                                    Case "M"
                                        b_RulliA = True
                                        i_RulliA_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliA_Opening -= 70
                                    Case "N"
                                        b_RulliA = True
                                        i_RulliA_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliA_Opening -= 70

                                    Case "E"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70
                                    Case "F"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70
                                    Case "G"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70
                                    Case "H"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70
                                    Case "I"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70
                                    Case "J"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70

                                    Case "K"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70

                                    Case "L"
                                        b_RulliC = True
                                        i_RulliC_Opening += 120 * i_nrVerso
                                        If i_Slider3 = 1 Then i_RulliC_Opening -= 70
                                    ' Any other class letter adds nothing, even though i_nrVerso
                                    ' was counted.
                                    Case Else

                                End Select
                            End If

                        Next
                    End If
                Next 's_SE
            End If

            ' Mode "P" turns the pallet flag off, so that size uses the 120 height allowance and
            ' the non-pallet depth and length rules.
            If s <> "P" Then
            Else
                b_PallInPiedi = False
            End If

            Dim i_CAMION_PROF As Integer = 0
            Dim i_CAMION_LARG As Integer = 0
            If b_Camion Then
                i_CAMION_PROF = VarGlob.Camion.Altezza - 0
                i_CAMION_LARG = VarGlob.Camion.Profondità - 50
            End If

            If b_Container Then
                i_CAMION_PROF = VarGlob.Container.Altezza - 70
                i_CAMION_LARG = VarGlob.Container.Profondità - 270
            End If

            ' Height total = DS height + BFRAME height + 120 or 150 + 50 for ROOF or ROOFS + the A
            ' opening. Example: 2000 + 100 + 120 + 50 + 290 = 2560. s_out records each addend with
            ' its label in the same order.
            Dim i_DS_ALT_CALC As Integer = i_DS_ALT + i_BF_Alt
            Dim i_DS_PROF_CALC As Integer = i_DS_PROF
            Dim i_DS_LUNG_CALC As Integer = i_DS_LUNG
            s_out = s_out & "ALTE: " & CStr(Math.Ceiling(i_DS_ALT))
            If i_BF_Alt > 0 Then s_out = s_out & "+" + CStr(Math.Ceiling(i_BF_Alt)) & "(Basamento)"

            If b_PallInPiedi Then
                i_DS_ALT_CALC += 150
                s_out = s_out & "+150(Pallet)"
            Else
                i_DS_ALT_CALC += 120
                s_out = s_out & "+120(Zoccol)"
            End If

            If b_Tetto Then
                i_DS_ALT_CALC += 50
                s_out = s_out & "+50(Tetto)"
            End If

            If b_RulliA Then
                i_DS_ALT_CALC += i_RulliA_Opening
                s_out = s_out & "+" & CStr(Math.Ceiling(i_RulliA_Opening)) & "(S.Sup)"
            End If


            ' Depth allowances follow a priority: "+500(Valvole)" first, then the 300 pallet
            ' allowance, and otherwise the largest of four candidates: 110 from the seids codes,
            ' the FU depth, the B opening and the REP depth.
            Dim i_PROF_CALC As Integer = 0
            Dim s_PROF_CALC As String = String.Empty
            s_out = s_out & "-PROF: " & CStr(Math.Ceiling(i_DS_PROF))
            If b_ValvolaK Then
                i_DS_PROF_CALC += 500
                s_out = s_out & "+500(Valvole)"
            ElseIf b_PallInPiedi Then
                i_DS_PROF_CALC += 300
                s_out = s_out & "+300(Pallet)"
            Else
                If b_TcElements Then
                    If i_PROF_CALC < 110 Then i_PROF_CALC = 110
                    s_PROF_CALC = "+110(Collet)"
                End If

                If i_SC_INTERR > 0 Then
                    If i_PROF_CALC < i_SC_INTERR Then i_PROF_CALC = i_SC_INTERR
                    s_PROF_CALC = "+" & CStr(Math.Ceiling(i_SC_INTERR)) & "(Inverter)"
                End If

                If b_RulliB Then
                    If i_PROF_CALC < i_RulliB_Opening Then i_PROF_CALC = i_RulliB_Opening
                    s_PROF_CALC = "+" & CStr(Math.Ceiling(i_RulliB_Opening)) & "(S.Prof)"
                End If

                If i_SC_IH > 0 Then
                    If i_PROF_CALC < i_SC_IH Then i_PROF_CALC = i_SC_IH
                    s_PROF_CALC = "+" & CStr(Math.Ceiling(i_SC_IH)) & "(Interr)"
                End If
                ' The largest candidate is added once. If none applies, 0 is added and s_PROF_CALC
                ' stays empty.
                i_DS_PROF_CALC += i_PROF_CALC
                s_out += s_PROF_CALC
            End If
            Dim i_LARG_CALC As Integer = 0
            ' Length adds 300 when the pallet flag is set, otherwise the C opening when any E to L
            ' OP was counted, and otherwise nothing.
            s_out = s_out & "-LUNG: " & CStr(Math.Ceiling(i_DS_LUNG))
            If b_PallInPiedi Then
                i_DS_LUNG_CALC += 300
                s_out = s_out & "+300(Pallet)"
            Else
                If b_RulliC Then
                    i_DS_LUNG_CALC += i_RulliC_Opening
                    s_out = s_out & "+" & CStr(Math.Ceiling(i_RulliC_Opening)) & "(S.Lungh)"
                End If
            End If

            ' Only "L" returns the breakdown text. "P" and every other value return the numeric
            ' string in length, height, depth order.
            Select Case s
                Case "P"
                    FA_DS_Trasportabile = CStr(i_DS_LUNG_CALC) & "x" & CStr(i_DS_ALT_CALC) & "x" & CStr(i_DS_PROF_CALC)
                Case "L"
                    FA_DS_Trasportabile = s_out

                Case Else
                    FA_DS_Trasportabile = CStr(i_DS_LUNG_CALC) & "x" & CStr(i_DS_ALT_CALC) & "x" & CStr(i_DS_PROF_CALC)
            End Select


        Catch ex As Exception
            FA_DS_Trasportabile = ""
        Finally
            ' Set in Finally, so the caller gets "/OK" on both the success path and the exception
            ' path.
            oArg.Command = "/OK"
        End Try
    End Function

    ''' <summary>
    ''' The result is an optional "L" plus oArg.Item(1) as prefix, then a suffix chosen by
    ''' oArg.Item(2) from flags derived from the SE class code. There is no exception handling here,
    ''' so a failed conversion of a query result reaches the caller and oArg.Command is not set.
    ''' </summary>
    Public Function FA_SezDivise(ByVal oArg) As Object
        Dim s_out As String = String.Empty
        Dim s_P As String = oArg.Item(1)
        Dim s_Ext As String = oArg.Item(2)
        Dim s_SE_CLASSKZ As String = String.Empty
        Dim b_PTDTelmetia As Boolean = False
        Dim b_PTD1 As Boolean = False
        Dim b_PTD2 As Boolean = False
        Dim b_RT_Rot As Boolean = False
        Dim s_SC_ROTSPLIT As String = String.Empty
        Dim b_ColonnaAcc As Boolean = False
        Dim i_DoubleBase As Boolean = False
        Dim b_DB As Boolean = False
        Dim i_Fabid As Integer = 0
        Dim s_GDClo_CGRP As String = String.Empty

        Dim s_SE As String = String.Empty
        ' Extensions "3" and "4" read the first SE under DS, and the others read SE directly. This
        ' prefix is reused for every later read of the class code, the CO1 values and the height.
        If s_Ext = "3" Or s_Ext = "4" Then
            s_SE = "DS.SE1."
        Else
            s_SE = "SE."
        End If
        s_SE_CLASSKZ = O.GetValue(s_SE & "OUT.classkz")
        ' Only RTC and RTCF set b_DB. For them the height check decides b_PTDTelmetia, and
        ' rotsplit "2" on CO1 sets b_RT_Rot; together these add the C and D letters.
        If s_SE_CLASSKZ = "RTC" Or s_SE_CLASSKZ = "RTCF" Then
            b_DB = True
            Dim i_CO_H As Integer = 0
            Dim i_SE_H As Integer = 0
            i_CO_H = O.GetValue(s_SE & "CO1.OUT.height")
            i_SE_H = O.GetValue(s_SE & "OUT.height")
            s_SC_ROTSPLIT = O.GetValue(s_SE & "CO1.OUT.rotsplit")
            If s_SC_ROTSPLIT = "2" Then
                b_RT_Rot = True
            End If
            Dim s_BF_TextExt As String = String.Empty
            Dim s_MFD As String = String.Empty
            Dim i_BF_ID As Integer = 0
            ' 120 is the base height kept when the BFRAME field query is blank or no AC with cgrp
            ' BFRAME is found.
            Dim i_BF_MUSIS As Integer = 120
            s_BF_TextExt = O.ExecuteString("{MI:ACFIELD;GD.AC;OUT.Cgrp;BFRAME;OUT.textext;NF}")
            If s_BF_TextExt.Trim.Length > 0 Then
                Dim arr_AC() As String = Nothing
                s_MFD = O.GetValue("GD.AC")
                If s_MFD.Trim.Length > 0 Then
                    arr_AC = StringEx.Split(s_MFD.Trim, ",", False)
                    ' The first AC in GD.AC whose cgrp is BFRAME is taken. Its id text converts to
                    ' an Integer, and only a positive id triggers the BFC height query.
                    For Each s_AC In arr_AC
                        s_GDClo_CGRP = O.GetValue("AC" & s_AC & ".OUT.cgrp")
                        If s_GDClo_CGRP.Trim = "BFRAME" Then
                            i_BF_ID = s_AC
                            Exit For
                        End If
                    Next
                    If i_BF_ID > 0 Then
                        i_BF_MUSIS = O.ToVal(O.ExecuteString("{MI:ACFIELD;AC" & i_BF_ID & ".SC;OUT.classkz;BFC;INP.height;NF}"))
                    End If
                End If
            End If
            Dim i_CSTOT As Integer = 0
            ' The average of the CO1 and SE heights plus the base height is compared with 2300,
            ' and 2300 or more sets b_PTDTelmetia. The division is floating-point, and storing it
            ' in an Integer rounds half to even. Example: (2001 + 2000) / 2 + 120 = 2120.5, stored
            ' as 2120. With heights of 2200 each, the total is 2320 and the flag is set.
            i_CSTOT = (i_CO_H + i_SE_H) / 2 + i_BF_MUSIS
            If i_CSTOT < 2300 Then
            Else
                b_PTDTelmetia = True
            End If
        End If
        'FINE CONTROLLO PTD TELMETIA

        'CONTROLLO DBX2
        If s_Ext = "4" Then
            ' For extension 4, every SE in DS.SE is scanned. A DB entry sets i_DoubleBase unless
            ' its CO1 fabid is 99, and the last DB entry decides. Any AC with textext TC sets
            ' b_ColonnaAcc. Each of these flags adds 1 to the count built in case 4.
            Dim DS_SE As String = O.GetValue("DS.SE")
            Dim arr_SE() As String = Nothing
            arr_SE = StringEx.Split(DS_SE, ",", False)
            For Each s_SE_ID In arr_SE
                If O.GetValue("SE" & s_SE_ID & ".OUT.classkz") = "DB" Then
                    i_Fabid = O.GetValue("SE" & s_SE_ID & ".CO1.OUT.FAB.fabid")
                    Select Case i_Fabid
                        Case "99"
                            i_DoubleBase = False
                        Case Else
                            i_DoubleBase = True
                    End Select
                End If
                Dim s_SE_AC As String = O.GetValue("SE" & s_SE_ID & ".AC")
                Dim arr_AC() As String = Nothing
                Dim s_AC As String = String.Empty
                arr_AC = StringEx.Split(s_SE_AC, ",", False)
                For Each s_AC In arr_AC
                    ' Empty ids are skipped, so no key is built from a bare "AC" prefix.
                    If s_AC.Length > 0 Then
                        If O.GetValue("AC" & s_AC & ".OUT.textext") = "TC" Then
                            b_ColonnaAcc = True
                        End If
                    End If
                Next
            Next
        End If
        'FINE CONTROLLO DBX2

        'CONTROLLO PTD
        If s_SE_CLASSKZ = "PTD" Or s_SE_CLASSKZ = "PTDF" Then
            Dim i_CO_PTUK As Integer = 0
            Dim i_SE_SETHICK As Integer = 0
            Dim i_SE_INTWIDTH As Integer = 0
            ' b_PTD1 is set when the CO1 ptuk value is over 1420. b_PTD2 is set only inside that
            ' check, when intwidth is over 2300, so it can be true only together with b_PTD1.
            ' Example: ptuk 1500 and intwidth 2400 set both flags, while ptuk 1400 sets neither,
            ' whatever the width.
            i_CO_PTUK = O.GetValue(s_SE & "CO1.OUT.ptuk")
            i_SE_INTWIDTH = O.GetValue(s_SE & "OUT.intwidth")
            If i_CO_PTUK > 1420 Then
                b_PTD1 = True
                If i_SE_INTWIDTH > 2300 Then
                    b_PTD2 = True
                End If
            End If
        End If
        'FINE CONTROLLO PTD

        If s_P.ToString.Trim.Length > 0 Then
            ' A non-blank first argument becomes "L" plus its text. A blank one leaves the result
            ' empty before the suffix is added.
            s_out = "L" & s_P
        Else
        End If
        ' The cases are numeric, so the text in s_Ext is converted to a number for matching.
        ' Non-numeric text throws, and with no handler here the error reaches the caller.
        Select Case s_Ext

            Case 1
                ' Extension 1 gives A for RTC types, A+C at or above the height limit, and A+C+D
                ' when rotsplit is also 2. Other types get A, A+C or A+C+D from the PTD flags,
                ' with the "+30mm PROF" note when b_PTD2 is set.
                If b_DB Then
                    If b_PTDTelmetia Then
                        If Not b_RT_Rot Then
                            s_out = s_out & "A+C"
                        Else
                            s_out = s_out & "A+C+D"
                        End If
                    Else
                        s_out = s_out & "A"
                    End If
                Else
                    If b_PTD1 Then
                        If b_PTD2 Then
                            s_out = s_out & "A+C+D  (+30mm PROF)"
                        Else
                            s_out = s_out & "A+C"
                        End If
                    Else
                        If b_PTD2 Then
                            s_out = s_out & "A+C  (+30mm PROF)"
                        Else
                            s_out = s_out & "A"
                        End If
                    End If
                End If
            Case 2
                ' Extension 2 gives B, except B+E+F with the note when b_PTD2 is set outside the
                ' RTC types.
                If b_DB Then
                    s_out = s_out & "B"
                Else
                    If b_PTD2 Then
                        s_out = s_out & "B+E+F (+30mm PROF)"
                    Else
                        s_out = s_out & "B"
                    End If
                End If

            Case 3
                ' Extension 3 follows extension 1 with B after A: A+B, A+B+C or A+B+C+D for RTC
                ' types, and A+B, A+B+C or A+B+C+D+E+F from the PTD flags.
                If b_DB Then
                    If b_PTDTelmetia Then
                        If Not b_RT_Rot Then
                            s_out = s_out & "A+B+C"
                        Else
                            s_out = s_out & "A+B+C+D"
                        End If
                    Else
                        s_out = s_out & "A+B"
                    End If
                Else
                    If b_PTD1 Then
                        If b_PTD2 Then
                            s_out = s_out & "A+B+C+D+E+F"
                        Else
                            s_out = s_out & "A+B+C"
                        End If
                    Else
                        If b_PTD2 Then
                            s_out = s_out & "A+B+C+D+E"
                        Else
                            s_out = s_out & "A+B"
                        End If
                    End If
                End If

            Case 4
                ' Extension 4 appends a number instead of letters. A base of 1, 2, 3 or 5 comes
                ' from the same flags and is reduced by 1, then 1 is added for i_DoubleBase and 1
                ' for b_ColonnaAcc. Example: RTC at or above the limit with rotsplit 2 gives 3,
                ' reduced to 2, and a TC accessory makes "3". A plain case reduces to 0 and, with
                ' no extras, appends nothing.
                Dim i_CalcoBase As Integer = 0
                ' The base is taken only for these class codes. Any other code starts at 0, so
                ' only the two extra flags count.
                If s_SE_CLASSKZ = "RTC" OrElse s_SE_CLASSKZ = "RT" OrElse s_SE_CLASSKZ = "RTCF" OrElse s_SE_CLASSKZ = "PTD" OrElse s_SE_CLASSKZ = "PTDF" Then
                    If b_DB Then
                        If b_PTDTelmetia Then
                            If Not b_RT_Rot Then
                                i_CalcoBase = 2
                            Else
                                i_CalcoBase = 3
                            End If
                        Else
                            i_CalcoBase = 1
                        End If
                    Else
                        If b_PTD1 Then
                            If b_PTD2 Then
                                i_CalcoBase = 5
                            Else
                                i_CalcoBase = 2
                            End If
                        Else
                            If b_PTD2 Then
                                i_CalcoBase = 3
                            Else
                                i_CalcoBase = 1
                            End If
                        End If
                    End If
                    If i_CalcoBase > 0 Then i_CalcoBase -= 1
                End If


                If i_DoubleBase Then
                    i_CalcoBase += 1
                End If

                If b_ColonnaAcc Then
                    i_CalcoBase += 1
                End If
                If i_CalcoBase > 0 Then s_out = s_out & CStr(i_CalcoBase)
            Case Else
                ' Any other extension yields A+B whether or not b_DB is set.
                If b_DB Then
                    s_out = s_out & "A+B"
                Else
                    s_out = s_out & "A+B"
                End If
        End Select
        FA_SezDivise = s_out
        ' Reached only when nothing above threw, so "/OK" is set only after a successful build.
        oArg.Command = "/OK"
    End Function

End Class
