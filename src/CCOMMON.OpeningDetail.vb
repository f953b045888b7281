' Computes placement figures for an opening from two input dimensions and from values read from
' the shared O store, and also computes a transition length from room dimensions and height zones.
' GETOPDETAILX and GETOPDETAIL both take d and w from items 1 and 2 of oArg. They derive modelW,
' modelN, modelU and modelV from a size-based default, then refine them in a Select on the class
' code at OP.OUT.ClassKz, and return the string "W;N;U;V". GETOPDETAIL first scans the SC entries
' of the listed OPs to count active JS entries and to find one whose LmQ and LevSide shift the U
' and V offsets. Fa_JalvenixLEN picks a cell of a fixed table by two room dimensions and adds an
' opening height. All three keep no state of their own between calls and set oArg.Command to "/OK"
' before returning.
Partial Friend Class CCOMMON
#Region "GETOPDETAIL"

    ''' <summary>
    ''' Results here depend only on d, w and the class code, and a class code not named in the
    ''' Select returns the size-based defaults computed first.
    ''' </summary>
    Public Function GETOPDETAILX(ByVal oArg As Object)

        Dim d, w As Double
        Dim modelW, modelN As Double
        Dim modelU, modelV As Double
        Dim classKZ As Object
        Dim tempN As Object

        d = O.ToVal(oArg.Item(1))
        w = O.ToVal(oArg.Item(2))
        modelW = 0 : modelN = 0
        modelU = 0 : modelV = 0

        classKZ = O.GetValue("OP.OUT.ClassKz")
        tempN = O.GetValue("GD.CT.ID") : tempN = 1

        ' And binds tighter than Or, so this tests whether d by w fits within 2220 by 1210 in
        ' either orientation.
        If d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210 Then
            ' modelW = d - 160*Fix((d-140)/160) + 30, the remainder of d on a 160 grid plus 30;
            ' e.g. d=1000 gives Fix(860/160)=5 and 1000-800+30=230.
            modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
            ' modelN = w - 160*Fix((w-100)/160) + 30; e.g. w=800 gives Fix(700/160)=4 and
            ' 800-640+30=190, so U=115 and V=95 below.
            modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)
            modelU = modelW / 2
            modelV = modelN / 2

        Else
            ' Outside the fit range, fixed sizes of 330 by 280 are used, with U and V at their
            ' halves, 165 and 140.
            modelW = 330
            modelN = 280
            modelU = modelW / 2
            modelV = modelN / 2
        End If

        Select Case classKZ

            Case "A", "B"
                If d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210 Then
                    modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)
                    modelU = modelW / 2
                    modelV = modelN / 2

                Else

                    modelW = 330
                    modelN = 160
                    ' Keeps N below the input width; for w=120, N becomes 118.
                    If modelN > w Then modelN = w - 2
                    modelV = 165
                    modelU = modelW / 2

                End If

            Case "C", "D"
                If d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210 Then
                    modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    ' For C and D, N is forced to 0, V is half of W with a floor of 105, and U is
                    ' fixed at 65; e.g. W=150 gives V=105.
                    modelN = 0
                    modelV = modelW / 2
                    If modelV < 105 Then modelV = 105
                    modelU = 65

                Else

                    modelW = 330
                    modelN = 160
                    If modelN > w Then modelN = w - 2
                    ' Here U takes the 165 that A/B put in V, so the C/D pair swaps the two
                    ' offsets.
                    modelU = 165
                    modelV = modelW / 2

                End If

            Case "E"
                If d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210 Then
                    modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)
                    modelU = modelW / 2
                    modelV = modelN / 2

                Else

                    modelW = 330
                    modelN = 280
                    modelU = modelW / 2
                    modelV = modelN / 2

                End If

            Case "F", "H"

                modelN = -20
                modelW = 5


            Case "G"

                modelN = 0
                modelW = 5

            Case "I", "K"
                modelN = -20
                modelW = 5

            Case "J"
                ' J changes only N; W, U and V stay as computed before the Select.
                modelN = -20
        End Select

        ' Joined in the fixed order W;N;U;V, with O.ToStr used for each number.
        GETOPDETAILX = O.ToStr(modelW) + ";" + O.ToStr(modelN) + ";" + O.ToStr(modelU) + ";" + O.ToStr(modelV)
        oArg.Command = "/OK"

    End Function

    ''' <summary>
    ''' Besides d, w and the class code, the result here also depends on ce (the number of active JS
    ''' entries), on opRefN from LmQ and npLevside from LevSide of one JS entry, and most cases
    ''' reset sizes that exceed the input to 0.
    ''' </summary>
    Function GETOPDETAIL(ByVal oArg As Object)

        Dim d, w As Double
        Dim modelW, modelN As Double
        Dim modelU, modelV As Double
        Dim ce As Integer
        Dim jciN As Integer
        Dim classKZ As Object
        Dim tempN As Object
        Dim opRefN As Integer
        Dim npLevside As Integer
        Dim refSeN As Integer

        d = O.ToVal(oArg.Item(1))
        w = O.ToVal(oArg.Item(2))
        modelW = 0 : modelN = 0
        modelU = 0 : modelV = 0
        ce = 0
        jciN = 0
        opRefN = 0
        refSeN = 0
        npLevside = 1
        ' SE.OP is a comma list whose length alone is used; OP numbers are taken as positions 1 to
        ' n, not as the list contents.
        Dim nops() = Split(O.GetValue("SE.OP"), ",")
        For i As Integer = 0 To UBound(nops)
            Dim scs As Object = Split(O.GetValue("OP" & i + 1 & ".SC"), ",")
            For n As Integer = 0 To UBound(scs)
                ' ce counts JS entries whose Internal value is neither "?" nor 0; two or more such
                ' entries send every case below to its second branch through the ce < 2 tests.
                If O.GetValue("SC" & scs(n) & ".OUT.ClassKz") = "JS" Then
                    If O.GetValue("SC" & scs(n) & ".INP.Internal") <> "?" Then
                        If O.GetValue("SC" & scs(n) & ".INP.Internal") <> 0 Then
                            ce = ce + 1
                        End If
                    End If
                End If
            Next
        Next

        ' A zero result is treated as no JS entry found in the current OP.
        jciN = O.ListID("OP.SC", "OUT.ClassKz", "JS")  'op

        ' Only when none is found, AirTyp is 5, SE.UN is 1 and a reference OP is set does the
        ' search move to that referenced OP's SC list.
        If jciN = 0 Then
            If O.GetValue("OP.OUT.AirTyp") = 5 Then
                If O.GetValue("SE.UN") = 1 Then
                    If O.GetValue("SE.CAD.refop") <> 0 Then
                        refSeN = O.GetValue("SE.CAD.refSe")
                        jciN = O.ListID("OP" & O.GetValue("SE.CAD.refop") & ".SC", "OUT.ClassKz", "JS") 'se
                    End If
                End If
            End If
        End If

        ' With no JS entry, opRefN stays 0 and npLevside stays 1, so the offsets below take their
        ' opRefN=0, side 1 values.
        If jciN <> 0 Then
            opRefN = O.GetValue("SC" & jciN & ".INP.LmQ")
            npLevside = O.GetValue("SC" & jciN & ".INP.LevSide")
        End If
        ' A LevSide of 0 is treated as 1, so the Else branches below run only for LevSide values
        ' other than 0 and 1.
        If npLevside = 0 Then npLevside = 1

        classKZ = O.GetValue("OP.OUT.ClassKz")
        tempN = O.GetValue("GD.CT.ID") : tempN = 1

        If d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210 Then
            modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
            modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)

            modelU = modelW / 2
            modelV = modelN / 2

        Else

            ' Outside the fit range, W uses a 300 offset: d - 160*Fix((d-300)/160) + 30; e.g.
            ' d=3000 gives Fix(2700/160)=16 and 3000-2560+30=470.
            modelW = d - Fix((d - 320 + 20) / 160) * 160 + 30
            modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)
            modelU = modelW / 2
            modelV = modelN / 2

        End If

        Select Case classKZ

            Case "A", "B"

                If (d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210) And ce < 2 Then

                    ' A/B use another grid offset, W = d - 160*Fix((d-90)/160) + 30; for d=1060
                    ' this gives 1060-960+30=130, where the default formula gives 290.
                    modelW = d - (Fix((d - 120 + 30) / 160) * 160 - 30)
                    modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)

                    ' B and A mirror each other: on side 1, B adds 23.5 per opRefN and A subtracts
                    ' 13.5, and the other side swaps them. E.g. with N=190 and opRefN=0,
                    ' U=95+5=100 for both; with opRefN=1 on side 1, B gives 118.5 and A gives
                    ' 81.5.
                    If classKZ = "B" Then
                        modelU = modelN / 2 + (1 - opRefN) * 5
                        If npLevside = 1 Then
                            modelU = modelU + (opRefN) * 23.5
                        Else
                            modelU = modelU + (opRefN) * -13.5

                        End If

                    Else
                        modelU = modelN / 2 + (1 - opRefN) * 5
                        If npLevside = 1 Then
                            modelU = modelU + (opRefN) * -13.5
                        Else
                            modelU = modelU + (opRefN) * 23.5

                        End If


                    End If

                    ' V shifts by 18.5 only when opRefN is 0, since (1-opRefN) is 0 at 1; B adds
                    ' on side 1 and A subtracts.
                    If classKZ = "B" Then
                        modelV = modelW / 2
                        If npLevside = 1 Then
                            modelV = modelV + (1 - opRefN) * 18.5

                        Else
                            modelV = modelV + (1 - opRefN) * -18.5
                        End If
                    Else
                        modelV = modelW / 2
                        If npLevside = 1 Then
                            modelV = modelV + (1 - opRefN) * -18.5

                        Else
                            modelV = modelV + (1 - opRefN) * 18.5
                        End If

                    End If

                Else
                    modelW = 330
                    modelN = 160

                    If modelN > w Then modelN = w - 2

                    modelV = 165
                    modelU = modelW / 2

                End If

                ' A size larger than the input dimension it is measured along is reported as 0.
                If (modelN > w) Then modelN = 0
                If (modelW > d) Then modelW = 0

            Case "C", "D"

                If (d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210) And ce < 2 Then

                    modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    ' N here uses Fix((w-90)/160), a 30 offset instead of the default's 20.
                    modelN = w - (Fix((w - 120 + 30.0) / 160) * 160 - 30)

                    ' V follows the same 18.5 rule, with C taking B's signs and D taking A's,
                    ' while U always uses A's rule.
                    If classKZ = "C" Then
                        modelV = modelW / 2
                        If npLevside = 1 Then
                            modelV = modelV + (1 - opRefN) * 18.5
                        Else
                            modelV = modelV + (1 - opRefN) * -18.5
                        End If
                    Else
                        modelV = modelW / 2
                        If npLevside = 1 Then
                            modelV = modelV + (1 - opRefN) * -18.5
                        Else
                            modelV = modelV + (1 - opRefN) * 18.5
                        End If
                    End If

                    modelU = modelN / 2 + (1 - opRefN) * 5
                    If npLevside = 1 Then
                        modelU = modelU + (opRefN) * -13.5
                    Else
                        modelU = modelU + (opRefN) * 23.5

                    End If


                Else

                    modelW = 330
                    modelN = 160
                    If modelN > w Then modelN = w - 2
                    modelU = 165
                    modelV = modelW / 2

                End If

                If (modelN > w) Then modelN = 0
                If (modelW > d) Then modelW = 0

            Case "E"
                If (d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210) And ce < 2 Then
                    modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    modelN = w - (Fix((w - 120 + 30.0) / 160) * 160 - 30)
                    ' V is half of N but at least 60; any nonzero opRefN replaces it with 41.5,
                    ' raised to 78.5 when the side is 1 and opRefN is exactly 1.
                    modelV = modelN / 2
                    If modelV < 60 Then modelV = 60
                    modelU = modelW / 2
                    ' U gains 18.5 on side 1, or loses 18.5 otherwise, only when opRefN is 0.
                    If npLevside = 1 Then
                        modelU = modelU + (1 - opRefN) * 18.5
                    Else
                        modelU = modelU + (1 - opRefN) * -18.5
                    End If
                    If opRefN Then
                        modelV = 41.5
                        If npLevside = 1 And opRefN = 1 Then
                            modelV = modelV + 37
                        End If
                    End If
                Else

                    modelW = 330
                    modelN = 280
                    modelU = modelW / 2
                    modelV = modelN / 2

                End If

            Case "F", "H"
                ' In the first branch V is 41.5, or 78.5 for side 1 with opRefN 1, independent of
                ' N; the second branch recomputes sizes with the 300-offset formula instead of
                ' fixed values.
                If (d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210) And ce < 2 Then

                    modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)
                    modelU = modelW / 2
                    If npLevside = 1 Then
                        modelU = modelU + (1 - opRefN) * 18.5
                    Else
                        modelU = modelU + (1 - opRefN) * -18.5
                    End If

                    modelV = 41.5
                    If npLevside = 1 And opRefN = 1 Then
                        modelV = modelV + 37
                    End If

                Else

                    modelW = d - Fix((d - 320 + 20) / 160) * 160 + 30
                    modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)
                    modelU = modelW / 2
                    modelV = modelN / 2

                End If

                If (modelN > w) Then modelN = 0
                If (modelW > d) Then modelW = 0

            Case "G"
                ' G always reports V as 0, and its fallback uses 330 by 160 with U=165.
                If (d <= 2220 And w <= 1210 Or w <= 2220 And d <= 1210) And ce < 2 Then
                    modelW = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    modelN = w - (Fix((w - 120 + 20.0) / 160) * 160 - 30)
                    modelU = modelW / 2
                    If npLevside = 1 Then
                        modelU = modelU + (1 - opRefN) * 18.5
                    Else
                        modelU = modelU + (1 - opRefN) * -18.5
                    End If
                    modelV = 0
                Else

                    modelW = 330
                    modelN = 160
                    modelU = modelW / 2
                    modelV = 0

                End If

                If (modelN > w) Then modelN = 0
                If (modelW > d) Then modelW = 0

            Case "I", "K"
                ' I, K and J use their own limits of 2210 by 1250 and derive N from d and W from
                ' w, so their zero checks compare N with d and W with w.
                If (d <= 2210 And w <= 1250 Or w <= 2210 And d <= 1250) And ce < 2 Then
                    modelN = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    modelW = w - (Fix((w - 120 + 30.0) / 160) * 160 - 30)

                    'op小于预定义尺寸，插入修复
                    modelU = 103.5
                    If (npLevside = 1 And opRefN = 1) Then
                        If classKZ = "K" And opRefN = 1 Then
                            modelU = modelU - 37
                        End If

                    Else
                        If Not (classKZ = "K" And opRefN = 1) Then
                            modelU = modelU - 37
                        End If

                    End If

                    ' V is half of W, minus 18.5 on side 1 or plus 18.5 otherwise, only when
                    ' opRefN is 0.
                    modelV = modelW / 2
                    If npLevside = 1 Then
                        modelV = modelV + (1 - opRefN) * -18.5
                    Else
                        modelV = modelV + (1 - opRefN) * 18.5

                    End If

                Else

                    ' Fallback sizes are fixed at W=280 and N=320.
                    modelW = 280
                    modelN = 320
                    modelU = 165
                    modelV = modelW / 2

                End If
                If (modelN > d) Then modelN = 0
                If (modelW > w) Then modelW = 0

            Case "J"
                If (d <= 2210 And w <= 1250 Or w <= 2210 And d <= 1250) And ce < 2 Then
                    modelN = d - Fix((d - 100 - 60 + 20) / 160) * 160 + 30
                    modelW = w - (Fix((w - 120 + 30.0) / 160) * 160 - 30)
                    modelU = 103.5
                    ' Within Case J the K test is never true, so U is 103.5 on side 1 with opRefN
                    ' 1, and 0 in every other case.
                    If (npLevside = 1 And opRefN = 1) Then
                        If classKZ = "K" And opRefN = 1 Then
                            modelU = modelU - 37
                        End If

                    Else
                        If Not (classKZ = "K" And opRefN = 1) Then
                            modelU = 0
                        End If

                    End If

                    modelV = modelW / 2
                    If npLevside = 1 Then
                        modelV = modelV + (1 - opRefN) * -18.5
                    Else
                        modelV = modelV + (1 - opRefN) * 18.5
                    End If

                Else

                    ' w - (w - 120) + 160 evaluates to 280 for any w, the same W as the I/K
                    ' fallback.
                    modelW = w - (w - 120) + 160
                    modelN = 320
                    modelU = 165
                    modelV = modelW / 2

                End If
                If (modelN > d) Then modelN = 0
                If (modelW > w) Then modelW = 0

        End Select

        GETOPDETAIL = O.ToStr(modelW) + ";" + O.ToStr(modelN) + ";" + O.ToStr(modelU) + ";" + O.ToStr(modelV)
        ' Debug.Print writes the result to the debug output.
        Debug.Print(GETOPDETAIL)

        oArg.Command = "/OK"
        Return GETOPDETAIL
    End Function
#End Region

    ''' <summary>
    ''' Returns a transition length: a table cell chosen by an RF band (row) and an RA band
    ''' (column), plus 150 per zone above the first when HT is below that zone count's limit.
    ''' </summary>
    Public Function Fa_JalvenixLEN(ByVal oArg As Object) As Object

        Dim RF As Double
        Dim RA As Double
        Dim HT As Integer
        Dim ZONE As Integer
        Dim OPENING_HEIGHT As Integer
        Dim LOW_WIDTH As Integer
        Dim i As Integer
        Dim j As Integer
        ' Rows follow RF bands and columns follow RA bands; within a column the values fall as the
        ' row grows, and several lower-left cells are 0.
        Dim Dat_Transition(,) As Double = {
                                            {900, 1100, 1400, 1800, 2300, 3500},
                                            {800, 1000, 1300, 1700, 2200, 3400},
                                            {700, 900, 1200, 1500, 2100, 3200},
                                            {500, 800, 1000, 1400, 1900, 2900},
                                            {0, 500, 800, 1200, 1700, 2700},
                                            {0, 0, 500, 1000, 1500, 2400},
                                            {0, 0, 0, 700, 1200, 2100},
                                            {0, 0, 0, 0, 800, 1700}
                                          }
        Dim OUT_Transition As Integer = 0
        RF = O.GetValue("SE.CO1.OUT.rfe")  '房间进深
        RA = O.GetValue("SE.CO1.OUT.rfa")  '房间开间
        HT = O.GetValue("SE.OUT.intheight")  '高度
        ZONE = O.GetValue("SE.CO1.OUT.lzqta") '高度区域数量
        LOW_WIDTH = 0
        OPENING_HEIGHT = 0
        ' RF is banded by the upper bounds 5, 10, 20 and so on up to 70; a value above 70 matches
        ' no case and leaves i at its initial 0, which selects the first row.
        Select Case RF
            Case Is <= 5
                i = 0
            Case Is <= 10
                i = 1
            Case Is <= 20
                i = 2
            Case Is <= 30
                i = 3
            Case Is <= 40
                i = 4
            Case Is <= 50
                i = 5
            Case Is <= 60
                i = 6
            Case Is <= 70
                i = 7
        End Select
        ' RA is banded from 40 to 90 in steps of 10; above 90 the empty Case Else leaves j at 0.
        Select Case RA
            Case Is <= 40
                j = 0
            Case Is <= 50
                j = 1
            Case Is <= 60
                j = 2
            Case Is <= 70
                j = 3
            Case Is <= 80
                j = 4
            Case Is <= 90
                j = 5
            Case Else
        End Select

        ' OPENING_HEIGHT is (ZONE-1)*150 only under the height limit: 150 for 2 zones when HT is
        ' under 400, 300 for 3 zones under 600, and 450 for 4 zones under 720; any other zone
        ' count adds nothing.
        Select Case ZONE
            Case 2
                If HT < 2 * 200 Then
                    OPENING_HEIGHT = (ZONE - 1) * 3 * 50
                End If
            Case 3
                If HT < 3 * 200 Then
                    OPENING_HEIGHT = (ZONE - 1) * 3 * 50
                End If
            Case 4
                If HT < 4 * 200 - 80 Then
                    OPENING_HEIGHT = (ZONE - 1) * 3 * 50
                End If
        End Select

        ' E.g. RF=15 and RA=55 select row 2, column 2, which holds 1200; with ZONE=3 and HT=500
        ' the result is 1500.
        OUT_Transition = Dat_Transition(i, j) + OPENING_HEIGHT

        Fa_JalvenixLEN = OUT_Transition
        oArg.Command = "/OK"
        Return Fa_JalvenixLEN
    End Function


End Class
