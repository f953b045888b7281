' Computes a pair of offset values for an opening and returns them as the text "A;B", or as
' "DETAIL" in one case, choosing the numbers by the mode passed as the first argument item. All
' inputs come from O.GetValue and O.ListID lookups: the opening class code, the surrounding
' element class, a side code, and whether the opening's SC list holds a JS-class entry. That
' entry, or failing it the class codes, sets an internal flag that cuts modes 1 and 2 short and
' picks branches in mode 3. Modes 3 and 4 also depend on the SC class code read into stProp.
Imports DrakeUI.Framework

Partial Class CCOMMON

#Region "ABC"

    ''' <summary>
    ''' oArg.Item(1) must hold the mode number, which O.ToVal converts; the result always puts stA
    ''' before stB, separated by a semicolon.
    ''' </summary>
    Public Function OPDif(oArg As Object) As Object
        Dim stTNum As Double, stProp As String, stSide As String
        Dim stClassKz As Object, stSEClassKz As Object, nCT As Object
        Dim RePos As Object
        Dim stA, stB, stDifSign As Double
        Dim dWidth As Double, dheight As Double, iH As Integer
        Dim bLmQ As Boolean, bInternal As Boolean
        Dim dH As Double, dW As Double
        Dim repoly As Integer
        ' Atif is added to stA only in mode 2 for classes A to D, and drops to 0 when the side
        ' code picked below is one of 1, 3, 4, 5, B, C or D.
        Dim Atif As Integer = 10
        Dim repoly1 As Integer = 0
        Dim IsBigOpening As Boolean = False, sStrsplit As String = String.Empty
        stTNum = O.ToVal(oArg.Item(1))
        stClassKz = O.GetValue("OP.OUT.ClassKz")
        stSEClassKz = O.GetValue("SE.OUT.ClassKz")
        nCT = O.GetValue("GD.CT.ID")
        ' The value just read is replaced, so every Select Case nCT below takes its Case 1 branch.
        nCT = 1
        RePos = O.GetValue("OP.CAD.RePos")
        Dim oSideT As Object = O.GetValue("SE.CAD.SideT")
        ' A leading 5 or 6 in RePos selects the fifth or sixth character of SideT as the side; any
        ' other leading character leaves the side empty, so Atif stays 10. For example RePos "52"
        ' with SideT "00003B" takes "3" and sets Atif to 0.
        If Left(RePos, 1) = "5" Then
            stSide = Mid(oSideT, 5, 1)
        ElseIf Left(RePos, 1) = "6" Then
            stSide = Mid(oSideT, 6, 1)
        Else
            stSide = ""
        End If
        Select Case stSide
            Case "1", "3", "B", "D", "4", "5", "C"
                Atif = 0
        End Select
        bLmQ = False : bInternal = False
        dheight = O.GetValue("OP.OUT.Height")
        dWidth = O.GetValue("OP.OUT.Width")
        ' A nonzero iH means the opening's SC list has an entry of class JS, whose Internal and
        ' LmQ inputs then set the two flags; without one, class D is internal unless the element
        ' class is UL, and class C is not.
        iH = O.ListID("OP.SC", "OUT.ClassKz", "JS")
        If iH <> 0 Then
            If O.GetValue("SC" & iH & ".INP.Internal") <> 0 Then bInternal = True
            If O.GetValue("SC" & iH & ".INP.LmQ") = 1 Then bLmQ = True
        Else
            If stClassKz = "D" Then
                If stSEClassKz = "UL" Then
                    bInternal = False
                Else
                    bInternal = True
                End If
            End If
            If stClassKz = "C" Then bInternal = False
        End If
        ' stProp is read only for modes other than 1 and 2, because only modes 3 and 4 test it.
        If stTNum <> 1 And stTNum <> 2 Then stProp = O.GetValue("SC.OUT.ClassKz")
        If stTNum = 1 Then
            ' In mode 1, an opening of air type 5 on a unit flagged 1 that refers to another
            ' opening becomes internal when the referenced opening's SC list has a JS entry; iH
            ' then holds that entry's position.
            If O.GetValue("OP.OUT.AirTyp") = 5 AndAlso O.GetValue("SE.UN") = 1 Then
                If O.GetValue("SE.CAD.refop") <> 0 Then
                    iH = O.ListID("OP" & O.GetValue("SE.CAD.refop") & ".SC", "OUT.ClassKz", "JS")
                    If iH <> 0 Then bInternal = True
                End If
            End If
            ' An internal opening in mode 1 yields the word DETAIL instead of numbers.
            If bInternal Then Return "DETAIL"
            Select Case nCT
                Case 1
                    stA = 0 : stB = 0
            End Select
            Select Case stClassKz
                Case "A", "B" : stB = 0 : stA = -20
                Case "C", "D"
                    stB = 0
                    If bInternal Then stA = 65 Else stA = 5
                Case "E"
                    If bInternal Then
                        dH = O.GetValue("SE.OUT.IntHeight") : dW = O.GetValue("SE.OUT.IntWidth")
                        stA = (dW - Fix((dW - 100 - 60 + 20) / 160) * 160 + 30) / 2
                        stB = (dH - (Fix((dH - 120 + 20) / 160) * 160 - 30)) / 2
                    Else
                        stB = -20 : stA = 5
                        ' This adjustment runs only when a JS entry was found, and it can only
                        ' replace stB.
                        If iH <> 0 Then
                            ' Uses the third comma-separated field of SE.CAD.npoint; without one
                            ' it counts as 0.
                            If Split(O.GetValue("SE.CAD.npoint").ToString(), ",").Count > 2 Then repoly1 = O.ToVal(Split(O.GetValue("SE.CAD.npoint").ToString(), ",")(2))
                            If repoly1 > 300 Then IsBigOpening = True
                            ' For PTD, PTDF, RTC and RTCF elements in design mode 3, repos 23 or
                            ' 13 also marks the opening as big; for any other element class an AC
                            ' group entry BFRAMEB clears the mark, even if the point count set it.
                            If stSEClassKz = "PTD" Or stSEClassKz = "PTDF" Or stSEClassKz = "RTC" Or stSEClassKz = "RTCF" Then
                                If O.GetValue("GD.DES.fmode") = 3 Then
                                    sStrsplit = O.GetValue("OP.CAD.repos")
                                    If sStrsplit = "23" Or sStrsplit = "13" Then IsBigOpening = True
                                End If
                            Else
                                Dim nNN As Integer = O.ListID("GD.AC", "OUT.zgrp", "BFRAMEB")
                                If nNN > 0 Then IsBigOpening = False
                            End If
                            If IsBigOpening Then
                                dH = O.GetValue("UN.US.sizeh ")
                                ' stB follows the unit height band: below 410 gives 50, below 1210
                                ' gives 60, below 2300 gives 40, and anything higher 60 again. A
                                ' height of 1500 therefore gives 40, returned as "5;40".
                                Select Case dH
                                    Case Is < 410
                                        stB = 50
                                    Case Is < 1210
                                        stB = 60
                                    Case Is < 2300
                                        stB = 40
                                    Case Else
                                        stB = 60
                                End Select
                            End If
                        End If
                    End If
                Case "F", "H"
                    stB = 0 : stA = 5
                Case "G" : stB = 0 : stA = 5
                Case "I", "K" : stA = -20
                Case "J" : stA = -20
            End Select
        ElseIf stTNum = 2 Then

            stA = 0 : stB = 0

            ' Mode 2 returns "0;0" for internal openings before any class rule applies.
            If bInternal Then Return "0;0"
            Select Case nCT
                Case 1
                    Select Case stClassKz
                        ' With Atif at 10, class A gives "15;-20"; on one of the listed sides it
                        ' gives "5;-20".
                        Case "A", "B" : stB = -20 : stA = 5 + Atif
                        Case "C", "D"
                            If bInternal Then
                                stB = 65
                                stA = 65
                            Else
                                stB = 5 : stA = 5 + Atif
                                ' PTD and PTDF elements push stA 10 further, so class C with Atif
                                ' 10 gives "25;5".
                                If stSEClassKz = "PTD" Or stSEClassKz = "PTDF" Then stA += 10
                            End If
                        Case "E"
                            If bInternal Then
                                dH = O.GetValue("SE.OUT.IntHeight") : dW = O.GetValue("SE.OUT.IntWidth")
                                stA = (dW - Fix((dW - 100 - 60 + 20) / 160) * 160 + 30) / 2
                                stB = (dH - (Fix((dH - 120 + 20) / 160) * 160 - 30)) / 2
                            Else
                                stB = -20 : stA = 5
                                ' For PTD and PTDF elements stB becomes -45.
                                If stSEClassKz = "PTD" Or stSEClassKz = "PTDF" Then stB -= 25
                            End If
                        Case "F", "H" : stB = -20 : stA = 5
                        Case "G" : stB = 0 : stA = 5
                        Case "I", "K" : stB = -20 : stA = 5
                        Case "J"
                            ' Class J sets only stB, so stA keeps the 0 from the reset above and
                            ' the result is "0;-20".
                            stB = -20
                    End Select
            End Select
        ElseIf stTNum = 3 Then
            stA = 0 : stB = 0
            ' For a JS entry that is not internal, classes A to K all give stA 10 and stB -10;
            ' classes L, M and N derive stB from the width and stA from the height through
            ' FA_I_Serranda_H, minus 10 and plus 10 respectively.
            If stProp = "JS" And Not bInternal Then
                Select Case nCT
                    Case 1

                        Select Case stClassKz
                            Case "A", "B"
                                stB = -10 : stA = 10
                            Case "C", "D"
                                stA = 10 : stB = -10
                            Case "E"
                                stA = 10 : stB = -10
                            Case "F", "H"
                                stA = 10 : stB = -10
                            Case "G"
                                stB = -10 : stA = 10
                            Case "I", "K"
                                stA = 10 : stB = -10
                            Case "J"
                                stB = -10 : stA = 10
                            Case "L", "M", "N"
                                stB = dWidth - FA_I_Serranda_H(dWidth) - 10
                                stA = dheight - FA_I_Serranda_H(dheight) + 10
                        End Select

                End Select
            End If
            ' Internal JS entries give the same 10 and -10 for classes A to K, while L, M and N
            ' keep 0.
            If stProp = "JS" And bInternal Then
                Select Case nCT
                    Case 1

                        Select Case stClassKz
                            Case "A", "B"
                                stA = 10 : stB = -10
                            Case "C", "D"
                                stA = 10 : stB = -10
                            Case "E"
                                stA = 10 : stB = -10
                            Case "F", "H"
                                stA = 10 : stB = -10
                            Case "G"
                                stB = -10 : stA = 10
                            Case "I", "K"
                                stA = 10 : stB = -10
                            Case "J"
                                stB = -10 : stA = 10
                        End Select

                End Select
            End If
            ' The single-line If makes all three statements conditional, so with LmQ set the pair
            ' swaps, turning 10 and -10 into "-10;10". It runs before the ST1, SVK and VSG rules,
            ' which need stProp other than JS and find both values still 0, so only JS results are
            ' affected.
            If bLmQ Then stDifSign = stA : stA = stB : stB = stDifSign

            If stProp = "ST1" And Not bInternal Then
                Select Case nCT
                    Case 1
                        Select Case stClassKz
                            Case "L", "M", "N"
                                ' For ST1 both offsets equal the width less FA_I_Serranda_H of the
                                ' width; SVK below does the same with FA_I_Serranda_SS.
                                stB = dWidth - FA_I_Serranda_H(dWidth)
                                stA = stB
                        End Select
                End Select
            End If
            If stProp = "SVK" And Not bInternal Then
                Select Case nCT
                    Case 1

                        Select Case stClassKz

                            Case "L", "M", "N"
                                stB = dWidth - FA_I_Serranda_SS(dWidth)
                                stA = stB
                        End Select

                End Select
            End If

            If stProp = "VSG" And Not bInternal Then
                ' When ListTest returns 0, classes L, M and N get -50 for both offsets; otherwise
                ' they use the same width and height formulas as a non-internal JS entry.
                repoly = O.ListTest("OP.SC", "OUT.ClassKz", "JS")
                Select Case nCT
                    Case 1
                        Select Case stClassKz
                            Case "L", "M", "N"
                                If repoly = 0 Then
                                    stB = -50
                                    stA = stB
                                Else
                                    stB = dWidth - FA_I_Serranda_H(dWidth) - 10
                                    stA = dheight - FA_I_Serranda_H(dheight) + 10
                                End If
                        End Select
                End Select
            End If
        ElseIf stTNum = 4 Then
            ' Every assignment in mode 4 writes 0, so this mode always returns "0;0".
            stA = 0 : stB = 0
            If stProp = "JS" And Not bInternal Then
                Select Case nCT
                    Case 1

                        Select Case stClassKz
                            Case "A", "B"
                                stA = 0
                            Case "C", "D"
                                stA = 0
                            Case "E"
                                stA = 0 : stB = 0
                            Case "F", "H"
                                stB = 0
                            Case "G"
                                stA = 0 : stB = 0
                            Case "I", "K"
                                stA = 0
                            Case "J"
                                stA = 0
                        End Select

                End Select
            End If
            If stProp = "JS" And bInternal Then
                Select Case nCT
                    Case 1

                        Select Case stClassKz
                            Case "A", "B"
                                stA = 0
                            Case "C", "D"
                                stA = 0
                            Case "E"
                                stA = 0 : stB = 0
                            Case "F", "H"
                                stA = 0 : stB = 0
                            Case "G"
                                stA = 0 : stB = 0
                            Case "I", "K"
                                stA = 0
                            Case "J"
                                stA = 0
                        End Select

                End Select
            End If

        End If
        ' Mode numbers other than 1 to 4 reach here with both values still at their default 0,
        ' giving "0;0".
        Return O.ToStr(stA) & ";" & O.ToStr(stB)
    End Function

#End Region

End Class
