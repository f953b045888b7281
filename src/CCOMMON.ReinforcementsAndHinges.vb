' Computes hardware figures for a frame from model data read through the shared O object. The main
' function counts the intermediate pieces that split the frame spans and returns a length, cost,
' count or per-kind count as a two-decimal string. A thin command wrapper around it reports /OK or
' /ERRORE through oArg.Command. A second function builds a handle and hinge code string from
' scope, grouping, quantity and material, and accessory groups on the current section override the
' material. A third reports whether none, some or all sections of units 1 and 2 hold a VDRENA or
' VTS item.
Imports System.Math
Imports airCalcMacroWrapper
Partial Friend Class CCOMMON

''' <summary>
''' Sums pieces across five groups: section dividers, per-section option classes, Ret, Tet and Fon.
''' Each group gives a count and a length, where each piece is its span less 0.073. One figure is
''' then picked by sParametro, and an unrecognised parameter yields 0.
''' </summary>
Public Function FA_I_OPROFILE(ByVal sParametro) 'L lunghezza K costo materiale N numero perni P numero perni + 4 FRO RET TET FON numero per tipo
        Dim ret As Double
        Dim p_ml As Double = 0.0#
        Dim p_mr As Double = 0.0#
        Dim s_ml As Double = 0.0#
        Dim s_mr As Double = 0.0#
        Dim pf_ml As Double = 0.0#
        Dim sf_ml As Double = 0.0#
        Dim Costo_mat As Double = 0.0#
        Dim NumTotal As Double = 0.0#
        Dim LunTotal As Double = 0.0#
        Dim TetDerTot As Double = 0.0#
        Dim RetNum As Double = 0.0#
        Dim TetNum As Double = 0.0#
        Dim FonNum As Double = 0.0#
        Dim RetTot As Double = 0.0#
        Dim NumFOi As Double = 0.0#
        Dim NumPerni As Double = 0.0#
        Dim TetDerSur As Double = 0.0#
        Dim RetSur As Double = 0.0#
        Dim TetSur As Double = 0.0#
        Dim FonSur As Double = 0.0#
        Dim RetSurTot As Double = 0.0#
        Dim pf_mr As Double = 0.0#
        Dim sf_mr As Double = 0.0#
        Dim L4F As Boolean = False
        Dim matID7 As Double = CDbl(O.GetValue("GD.CQ.matid7"))
        Dim matID3 As Double = CDbl(O.GetValue("GD.CQ.matid3"))
        '----------------------------------------------
        Select Case matID7
            Case 102, 103, 104, 105
                'pvc,elisir,linea 5 mm
                pf_ml = 0.45
                sf_ml = 1.25
                pf_mr = 0.45
                sf_mr = 1.25
            Case Else
                pf_ml = 1.89
                sf_ml = 2.21
                pf_mr = 1.09
                sf_mr = 1.25
        End Select
        '----------------------------------------------
        Select Case matID7
            Case 102, 103, 104, 105
                p_ml = 1.25
                p_mr = 2.21
                s_ml = 1.09
                s_mr = 1.89
                L4F = True
            Case Else
                p_ml = 1.89
                p_mr = 2.21
                s_ml = 1.09
                s_mr = 1.25
        End Select
        '----------------------------------------------
        Dim DlTotal As Double
        Dim DaTotal As Double
        Dim DderTET As Double
        ' Three spans come from FA_PROFILELEN. L is the length that Ret, Tet and Fon pieces
        ' divide, A sets the Ret and divider piece length, and P sets the Tet and Fon piece
        ' length.
        DlTotal = O.ToVal(FA_PROFILELEN("L"))
        DaTotal = O.ToVal(FA_PROFILELEN("A"))
        DderTET = O.ToVal(FA_PROFILELEN("P"))
        Dim ClID As Integer
        Dim ClC As String
        Dim MyProf As String
        'leggo la classe di costo del telaio
        ClID = O.GetValue("GD.CT.ID")
        ClC = O.GetValue("GD.CT.classco")
        ClID = 1 ' telaio fisso
        If ClC <> "P50" Then ClC = "P50"
        MyProf = O.Lookup("MatID", "tblMat", "MatPrd='" & ClC & "O'")
        Costo_mat = FA_MATID(MyProf, 999)
        Dim mySE As String
        Dim myTET As Double
        Dim myRET As Integer
        Dim oldRetMult As Boolean
        Dim L4FD As String
        mySE = String.Empty
        myTET = 0
        myRET = 0
        oldRetMult = False
        L4FD = CStr(False)
        mySE = CStr(O.GetValue("DS.OUT.SEIDS"))
        ' For PTD or PTDF, a ptuk above 1420 quadruples dividers and Ret when the P span exceeds
        ' 2.4, and doubles them otherwise. The two flags can never both be set.
        If mySE.Trim = "PTDF" Or mySE = "PTD" Then
            ' situazione speciale
            myRET = O.GetValue("DS.SE")
            myTET = O.GetValue("SE" & myRET & ".CO1.OUT.ptuk")
            If myTET > 1420 Then
                If DderTET > 2.4 Then
                    L4FD = CStr(True)
                Else
                    oldRetMult = True
                End If
            End If
        End If
        '----------------------------------------------
        Dim vSE As String
        Dim SE() As String
        Dim NumSE As Double
        vSE = O.GetValue("DS.SE")
        SE = Split(vSE, ",", , CompareMethod.Binary)
        ' UBound gives the section count minus one, so there is one divider between each pair.
        ' Three sections add two dividers, each one A span long less 0.073.
        NumSE = UBound(SE)
        '----------------------------------------------
        Dim LarSE As Double
        Dim vLarSE As Double
        TetDerTot += NumSE
        TetDerSur = NumSE * (DaTotal - 0.073)
        Dim vIndex As Integer
        For vIndex = 0 To UBound(SE)
            LarSE = O.GetValue("SE" & SE(vIndex) & ".OUT.lengthrs")
            ' The section width is scaled here: a lengthrs of 5 gives (800 - 30) / 1000 = 0.77.
            vLarSE = (LarSE * 160 - 30) / 1000
            ' Fix(x / step + 0.99999) - 1 is the ceiling of x / step minus one, the number of
            ' inner pieces that split x into parts no longer than step. For example, 0.77 with
            ' step 2.21 gives Fix(1.348) - 1 = 0. A larger A span picks a shorter step, and an A
            ' span above p_mr adds nothing here.
            If DaTotal <= s_ml Then
                NumPerni = Fix(vLarSE / p_mr + 0.99999) - 1
                TetDerTot += NumPerni
                TetDerSur += (NumPerni * (DaTotal - 0.073))
            ElseIf DaTotal <= s_mr Then
                NumPerni = Fix(vLarSE / p_ml + 0.99999) - 1
                TetDerTot += NumPerni
                TetDerSur += (NumPerni * (DaTotal - 0.073))
            ElseIf DaTotal <= p_ml Then
                NumPerni = Fix(vLarSE / s_mr + 0.99999) - 1
                TetDerTot += NumPerni
                TetDerSur += (NumPerni * (DaTotal - 0.073))
            ElseIf DaTotal <= p_mr Then
                NumPerni = Fix(vLarSE / s_ml + 0.99999) - 1
                TetDerTot += NumPerni
                TetDerSur += (NumPerni * (DaTotal - 0.073))
            End If
            Dim ClasseKs As String
            Dim MySC As String
            Dim vC As Boolean
            Dim MyID As Integer
            Dim vas As Object
            ' Each option of the section is classed by its classkz letter. An E counts only when
            ' its JS-class child has Internal = 1.
            ClasseKs = O.GetValue("SE" & SE(vIndex) & ".OP")
            vas = Split(ClasseKs, ",", , CompareMethod.Binary)
            For mySEC As Integer = 0 To UBound(vas)
                MySC = O.GetValue("OP" & vas(mySEC) & ".OUT.classkz")
                vC = False
                If MySC = "E" Then
                    MyID = O.ListID("OP" & vas(mySEC) & ".SC", "OUT.ClassKz", "JS")
                    If MyID <> 0 Then
                        If O.GetValue("SC" & MyID & ".INP.Internal") = 1 Then
                            vC = True
                        End If
                    End If
                End If
                ' A to D add nothing. F, H and G pieces run along the P span, and I, K and J along
                ' the A span, with G and J counting double. L, M, N and a qualifying E only raise
                ' NumFOi, which feeds the FRO result.
                Select Case MySC
                    Case "A", "B"
                        'aste
                    Case "C", "D"
                    Case "E"
                        If vC = True Then
                            NumFOi += 1
                        End If
                    Case "F", "H"
                        RetTot += 1
                        NumFOi += 1
                        RetSurTot += (DderTET - 0.073)
                    Case "G"
                        RetTot += (1 * 2)
                        NumFOi += (1 * 2)
                        RetSurTot += ((DderTET - 0.073) * 2)
                    Case "I", "K"
                        RetTot += 1
                        NumFOi += 1
                        RetSurTot += (DaTotal - 0.073)
                    Case "J"
                        RetTot += (1 * 2)
                        NumFOi += (1 * 2)
                        RetSurTot += ((DaTotal - 0.073) * 2)
                    Case "L"
                        NumFOi += 1
                    Case "M", "N"
                        'aste
                        NumFOi += 1
                End Select
            Next
        Next
        '----------------------------------------------
        'aRet
        If DaTotal <= s_ml Then
            NumPerni = Fix(DlTotal / p_mr + 0.99999) - 1
            RetNum += (NumPerni)
            RetSur = NumPerni * (DaTotal - 0.073)
        ElseIf DaTotal <= s_mr Then
            NumPerni = Fix(DlTotal / p_ml + 0.99999) - 1
            RetNum += (NumPerni)
            RetSur = NumPerni * (DaTotal - 0.073)
        ElseIf DaTotal <= p_ml Then
            NumPerni = Fix(DlTotal / s_mr + 0.99999) - 1
            RetNum += (NumPerni)
            RetSur = NumPerni * (DaTotal - 0.073)
        ElseIf DaTotal <= p_mr Then
            NumPerni = Fix(DlTotal / s_ml + 0.99999) - 1
            RetNum += (NumPerni)
            RetSur = NumPerni * (DaTotal - 0.073)
        ElseIf DaTotal > p_mr Then
            RetSur += (DlTotal - 0.073)
            RetNum += 1
        End If
        'aTet
        If DderTET <= s_ml Then
            NumPerni = Fix(DlTotal / p_mr + 0.99999) - 1
            TetNum += (NumPerni)
            TetSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET <= s_mr Then
            NumPerni = Fix(DlTotal / p_ml + 0.99999) - 1
            TetNum += (NumPerni)
            TetSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET <= p_ml Then
            NumPerni = Fix(DlTotal / s_mr + 0.99999) - 1
            TetNum += (NumPerni)
            TetSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET <= p_mr Then
            NumPerni = Fix(DlTotal / s_ml + 0.99999) - 1
            TetNum += (NumPerni)
            TetSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET > p_mr Then
            TetSur += (DlTotal - 0.073)
            TetNum += 1
            ' And binds tighter than Or, so this reads as three (half P, L) pairs. Any pair that
            ' holds adds two more full-length pieces.
            If DderTET / 2 <= s_mr And DlTotal > p_ml Or DderTET / 2 <= p_ml And DlTotal > s_mr Or DderTET / 2 <= p_mr And DlTotal > s_ml Then
                TetSur += ((DlTotal - 0.073) * 2)
                TetNum += (1 * 2)
            End If
        End If
        'ante da cerniere orizzontali con piedein lungh variabile
        If DderTET <= pf_mr Then
            'pvc
            NumPerni = Fix(DlTotal / sf_ml + 0.99999) - 1
            ' Fon uses the pf/sf set, dividing L by sf_ml, pf_ml, sf_mr or pf_mr as the P span
            ' grows. For materials 102 to 105 the limits are 0.45 and 1.25, so P spans above 1.25
            ' go straight to the grid case.
            FonNum += (NumPerni)
            FonSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET <= sf_mr Then
            NumPerni = Fix(DlTotal / pf_ml + 0.99999) - 1
            FonNum += (NumPerni)
            FonSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET <= pf_ml Then
            NumPerni = Fix(DlTotal / sf_mr + 0.99999) - 1
            FonNum += (NumPerni)
            FonSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET <= sf_ml Then
            NumPerni = Fix(DlTotal / pf_mr + 0.99999) - 1
            FonNum += (NumPerni)
            FonSur = NumPerni * (DderTET - 0.073)
        ElseIf DderTET > sf_ml Then
            Dim NumDer1 As Double
            Dim DSur2 As Double
            ' In the grid case, NumDer1 pieces split the P span by sf_ml and DSur2 pieces split L
            ' by pf_mr. The longer direction runs through, and the other is counted once per
            ' segment. For example, outside materials 102 to 105 with P = 3.0 and L = 2.0, NumDer1
            ' = 1 and DSur2 = 1, and since P > L, FonNum = 1 + 1 × 2 = 3.
            NumDer1 = Fix(DderTET / sf_ml + 0.99999) - 1
            DSur2 = Fix(DlTotal / pf_mr + 0.99999) - 1
            FonSur = NumDer1 * (DderTET - 0.073)
            FonSur += DSur2 * (DlTotal - 0.073)
            If DderTET > DlTotal Then
                FonNum = FonNum + NumDer1 + DSur2 * (NumDer1 + 1)
            Else
                FonNum = FonNum + DSur2 + (DSur2 + 1) * NumDer1
            End If
        End If
        ' The multipliers apply after all groups are counted and scale only dividers and Ret, not
        ' section options, Tet or Fon.
        If oldRetMult = True Then
            TetDerTot = TetDerTot * 2
            TetDerSur = TetDerSur * 2
            RetNum = RetNum * 2
            RetSur = RetSur * 2
        End If
        If CBool(L4FD) = True Then
            TetDerTot = TetDerTot * 4
            TetDerSur = TetDerSur * 4
            RetNum = RetNum * 4
            RetSur = RetSur * 4
        End If
        ' With L4F, Tet takes the Fon figures, so the Fon count and length enter each total twice.
        If L4F = True Then
            TetSur = FonSur
            TetNum = FonNum
        End If
        LunTotal = TetDerSur + RetSur + TetSur + FonSur + RetSurTot
        NumTotal = TetDerTot + RetNum + TetNum + FonNum + RetTot
        '---------------------------
        If sParametro = "L" Then
            ret = LunTotal
        ElseIf sParametro = "K" Then
            ret = LunTotal * Costo_mat
        ElseIf sParametro = "N" Then
            ret = NumTotal
        ElseIf sParametro = "P" Then
            ret = 4 + NumTotal
        ElseIf sParametro = "FRO" Then
            ret = 1 + TetDerTot
            ret += NumFOi
        ElseIf sParametro = "RET" Then
            ret = 1 + RetNum
        ElseIf sParametro = "TET" Then
            ret = 1 + TetNum
        ElseIf sParametro = "FON" Then
            ret = 1 + FonNum
        End If
        ' The result is rounded to two decimals by O.ToRound and returned as a string.
        Return O.ToStr(O.ToRound(ret, 2, 0.5))
    End Function

    ''' <summary>
    ''' This is the command entry. Its first argument is the parameter letter, and an empty result
    ''' sets /ERRORE while anything else sets /OK.
    ''' </summary>
    Public Function FA_OPROFILE(ByVal oArg)
        Dim ret
        Dim sParam As String
        sParam = CStr(oArg.Item(1))
        ret = FA_I_OPROFILE(sParam)
        If ret = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Builds a code of three @-separated fields: the scope letters (with C appended when atrtipogr
    ''' is 1), a fixed REG, and a quantity band from 1 to 3.
    ''' </summary>
    Function FA_ManiglieCerniere(ByVal oArg As Object) As Object
        Dim s_Var As String = String.Empty 'variabile di risp.
        Dim P_Ambito As String = String.Empty 'primo parametro
        Dim P_atrtipogr As String = String.Empty
        Dim P_quantita As String = String.Empty
        Dim P_materiale As String = String.Empty
        Dim mySE As Integer = 0
        Dim myPR40 As String = String.Empty
        Dim myPRM40 As String = String.Empty
        Dim myPR100 As String = String.Empty
        Dim myPRM100 As String = String.Empty
        'prese accessorie
        mySE = O.ExecuteString("{MI:GetRsField;SE;NONE}")
        myPR40 = O.ListID("SE" & mySE & ".AC", "OUT.cgrp", "SNDPR40")
        myPRM40 = O.ListID("SE" & mySE & ".AC", "OUT.cgrp", "SNDPRM40")
        myPR100 = O.ListID("SE" & mySE & ".AC", "OUT.cgrp", "SNDPR100")
        myPRM100 = O.ListID("SE" & mySE & ".AC", "OUT.cgrp", "SNDPRM100")
        P_Ambito = oArg.Item(1) 'tt
        P_atrtipogr = oArg.Item(2) 'atrtipogr
        P_quantita = oArg.Item(3)  'qta
        P_materiale = oArg.Item(4) 'materiale
        'tirante-------------------------------------------------
        If CDbl(myPR40) > 0 Then
            P_materiale = 102
        End If
        If CDbl(myPRM40) > 0 Then
            P_materiale = 102
        End If
        'manicotto-------------------------------------------------
        If CDbl(myPR100) > 0 Then
            P_materiale = 104
        End If
        If CDbl(myPRM100) > 0 Then
            P_materiale = 104
        End If
        '--------------------------------------------------------------------------
        s_Var = "MC@"
        ' An unknown scope writes ERRORE into the first field instead of failing.
        If P_Ambito = "1" Then
            s_Var += "1#PCM"
        ElseIf P_Ambito = "6" Then
            s_Var += "1#PDS"
        ElseIf P_Ambito = "7" Then
            s_Var += "1#PTS"
        ElseIf P_Ambito = "3" Then
            s_Var += "1#PDM"
        Else
            s_Var += "1#ERRORE"
        End If
        If P_atrtipogr = "1" Then
            s_Var += "C"
        End If
        s_Var += "@2#REG" 'inizio seconda variabile con valore fisso di default
        ' Material 101 allows band 2 up to 1730, while other materials allow it only below 1090.
        ' For example, scope 6, atrtipogr 1, quantity 1200 and material 102 give
        ' MC@1#PDSC@2#REG@3#3, but with material 101 the band is 2. Quantities above 9999 leave
        ' the third field off, and a non-numeric quantity makes CInt throw.
        Select Case P_materiale
            Case 101
                'tubolare
                If CInt(P_quantita) <= 370 Then
                    s_Var += "@3#1"
                ElseIf CInt(P_quantita) <= 1730 Then
                    s_Var += "@3#2"
                ElseIf CInt(P_quantita) <= 9999 Then
                    s_Var += "@3#3"
                End If
            Case Else
                If CInt(P_quantita) <= 370 Then
                    s_Var += "@3#1"
                ElseIf CInt(P_quantita) < 1090 Then
                    s_Var += "@3#2"
                ElseIf CInt(P_quantita) <= 9999 Then
                    s_Var += "@3#3"
                End If
        End Select
        FA_ManiglieCerniere = s_Var

    End Function

    ''' <summary>
    ''' Counts the sections across units 1 and 2, skipping a unit whose SE is "?", and how many of
    ''' them hold a VDRENA or VTS item. It returns NO, TUTTI or ALCUNI, and every branch sets /OK.
    ''' </summary>
    Function FA_EsistePannDrenante(ByVal oArg As Object) As Object
        Dim retVal As Object
        retVal = False
        Dim NumSE As Integer
        Dim PanNum As Integer = 0
        Dim PanPan As Integer = 0
        Dim vUN As Integer
        For vUN = 1 To 2
            If O.GetValue("UN" & vUN & ".SE") <> "?" Then
                NumSE = UBound(Split(O.GetValue("UN" & vUN & ".SE"), ",", , CompareMethod.Binary))
                ' Sections are addressed by their 1-based position in the unit, not by the ids in
                ' the SE list.
                For vSeIndex As Integer = 0 To NumSE Step 1
                    PanNum += 1
                    If O.ListTest("UN" & vUN & ".SE" & vSeIndex + 1 & ".SC", "Out.name", "VDRENA") = -1 Then
                        PanPan += 1
                        ' A section holding both VDRENA and VTS adds one to PanPan.
                    ElseIf O.ListTest("UN" & vUN & ".SE" & vSeIndex + 1 & ".SC", "Out.name", "VTS") = -1 Then
                        PanPan += 1
                    End If
                Next vSeIndex
            End If
        Next vUN
        ' With no sections at all, both counts are 0 and the result is NO.
        If PanPan = 0 Then
            retVal = "NO"
            oArg.Command = "/OK"
        ElseIf PanPan = PanNum Then
            retVal = "TUTTI"
            oArg.Command = "/OK"
        Else
            retVal = "ALCUNI"
            oArg.Command = "/OK"
        End If
        Return retVal
    End Function

End Class
