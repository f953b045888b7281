' Computes weights, prices and work times for configured parts by reading values through the
' shared O object and returning a rounded result. Each function takes a label from oArg.Item(1)
' that selects what to return, and each sets oArg.Command before returning. FA_DOOR builds a list
' of hardware parts with quantities and totals their weight or price. FA_PANEL_EXTRA and
' FA_Batterie derive a mass from dimensions and material lookups and then a price from that mass.
' FA_GETTIMES and FA_GETPRICE wrap single lookups and signal a miss with "-1" and "/ERRORE".
Imports airCalcMacroWrapper
Partial Friend Class CCOMMON
    ''' <summary>
    ''' Uses oArg.Item(1) as the label: "PESO" sums weights and "PREZZO" sums prices; any other
    ''' label returns "" with "/OK".
    ''' </summary>
    Public Function FA_DOOR(ByVal oArg As Object) As Object
        Dim kgVal As Object
        Dim priceVal As Object
        Dim O_ As Object = ""
        Dim d As Double = 0
        Dim j As Double = 0
        Dim n As Double = 0

        ' p holds part codes and q the matching quantities, filled in step by n; the largest
        ' branch (RevID 7) fills five of the six slots.
        Dim p(5) As String : p(0) = "" : p(1) = "" : p(2) = "" : p(3) = "" : p(4) = "" : p(5) = ""
        Dim q(5) As Integer

        Dim Label As Object = oArg.Item(1)

        Dim RevID As Object = O.GetValue("RT.OUT.RevID")
        Dim LenA As Object = O.GetValue("RT.OUT.Height")
        Dim LenB As Object = O.GetValue("RT.OUT.Width")
        Dim Qta As Object = O.GetValue("GD.CT.ID") : Qta = 1

        ' Returns early from a lookup failure nowhere here; the result of Presspos is not used by
        ' the sums below.
        Dim Prsp As Object = O.Execute("Presspos", New Object() {""})

        Dim intheight As Object = O.GetValue("SE.OUT.IntHeight") / 1000
        Dim intwidth As Object = O.GetValue("SE.OUT.IntWidth") / 1000
        Dim StpQta As Object = O.GetValue("RT.OUT.StpQta")
        Dim hngQta As Object = O.GetValue("RT.OUT.hngqta")

        Dim keydoor As Object = O.ExecuteString("{MI:LISTTEST;RT.AC;OUT.textext;KEYDOOR}")

        Dim boolkeydoor As Boolean = False

        ' The list test result is reduced to a true/false flag that picks the key-handle variants
        ' in RevID 1, 6 and 7.
        If keydoor = 1 Then
            keydoor = True
        Else
            keydoor = False
        End If

        Dim Handle1 As String = "Maniglia_Singola"
        Dim Handle2 As String = "Maniglia_Doppia"
        Dim Handle3 As String = "Maniglia_Sicurezza"
        Dim Handle4 As String = "Maniglia_Sferica"
        Dim Handle5 As String = "Chiavistello_Ispezione"
        Dim Handle6 As String = "Maniglia_Ponte"
        Dim Handle7 As String = "Chiave_con_Manico"
        Dim HCap As String = "Volantino_Tappo"
        Dim Handle As String = "Rinforzo_Maniglia"
        Dim Handle9 As String = "Chiavistello_DiSicurezza"
        Dim Hinge As String = "Cerniera_Alluminio"
        Dim Handle_Key As String = "Maniglia_Chiave"
        Dim Handle_KeySC As String = "Maniglia_Chiave_SC"

        ' RevID picks the door hardware set. Example for RevID 1 with a key door, StpQta 3 and
        ' hngQta 2: Maniglia_Singola ×2, Maniglia_Chiave_SC ×1, Rinforzo_Maniglia ×3,
        ' Cerniera_Alluminio ×2.
        Select Case RevID
            Case 1
                ' With a key, one of the StpQta handles is swapped for a key handle, so the total
                ' handle count stays StpQta.
                If keydoor Then
                    p(n) = Handle1
                    q(n) = StpQta - 1
                    n = n + 1
                    p(n) = Handle_KeySC
                    q(n) = 1
                    n = n + 1
                Else
                    p(n) = Handle1
                    q(n) = StpQta
                    n = n + 1
                End If
                p(n) = Handle
                q(n) = StpQta
                n = n + 1
                p(n) = Hinge
                q(n) = hngQta
                n = n + 1
            Case 2
                p(n) = Handle5
                q(n) = StpQta
                n = n + 1
                p(n) = Handle
                q(n) = StpQta
                n = n + 1
                p(n) = Handle7
                q(n) = 1
                n = n + 1
                p(n) = Hinge
                q(n) = hngQta
                n = n + 1
            Case 3
                p(n) = Handle2
                q(n) = StpQta
                n = n + 1
                p(n) = Handle
                q(n) = StpQta
                n = n + 1
                p(n) = Hinge
                q(n) = hngQta
                n = n + 1
            Case 4
                Dim HCst As Object : HCst = 0
                ' Six caps when either dimension exceeds 930, otherwise four; e.g. Height 1000 and
                ' Width 800 gives 6.
                If LenA > 930 Or LenB > 930 Then
                    HCst = 6
                Else
                    HCst = 4
                End If

                p(n) = HCap
                q(n) = HCst
                n = n + 1
                p(n) = Handle6
                q(n) = 1
                n = n + 1
            ' RevID 5, like unmatched values, adds no parts, so n stays 0 and the label yields a
            ' rounded 0.
            Case 5
            Case 6
                If keydoor Then
                    p(n) = Handle3
                    q(n) = StpQta - 1
                    n = n + 1
                    p(n) = Handle_Key
                    q(n) = 1
                    n = n + 1
                Else
                    p(n) = Handle3
                    q(n) = StpQta
                    n = n + 1
                End If
                p(n) = Handle
                q(n) = StpQta
                n = n + 1
                p(n) = Hinge
                q(n) = hngQta
                n = n + 1
            Case 7
                ' A single hinge is raised to two for this door type before it is listed.
                If hngQta = 1 Then
                    hngQta = 2
                End If
                p(n) = Handle9
                q(n) = 1
                n = n + 1
                If keydoor Then
                    p(n) = Handle_Key
                    q(n) = 1
                    n = n + 1
                Else
                    p(n) = Handle3
                    q(n) = 1
                    n = n + 1
                End If
                ' One catch plus StpQta − 1 knob handles, so StpQta 3 lists two knob handles.
                p(n) = Handle4
                q(n) = StpQta - 1
                n = n + 1
                p(n) = Handle
                q(n) = StpQta
                n = n + 1
                p(n) = Hinge
                q(n) = hngQta
                n = n + 1
            Case Else
        End Select

        ' Each listed part contributes its unit weight or price times its quantity.
        If n > 0 Then
            For A = 0 To n - 1
                Select Case Label
                    Case "PESO"
                        ' A part with no weight or price stops the whole sum and returns "" while
                        ' still reporting "/OK".
                        If Not O.GetKg(p(A), kgVal) Then
                            O_ = ""
                            oArg.Command = "/OK"
                            Return O_
                        End If
                        d = d + kgVal * q(A)
                    Case "PREZZO"
                        If Not O.GetPrice(p(A), priceVal) Then
                            O_ = ""
                            oArg.Command = "/OK"
                            Return O_
                        End If
                        j = j + priceVal * q(A)
                    Case Else
                End Select
            Next A
        End If

        ' Totals are rounded to two decimals with the 0.5 rounding mode passed to O.ToRound.
        Select Case Label
            Case "PESO"
                O_ = O.ToRound(d, 2, 0.5)
            Case "PREZZO"
                O_ = O.ToRound(j, 2, 0.5)
            Case Else
        End Select

        oArg.Command = "/OK"

        Return O_
    End Function
    Public Function FA_PANEL_EXTRA(ByVal oArg As Object) As Object
        FA_PANEL_EXTRA = ""

        Dim Label As String = oArg.Item(1)

        ' The four profile lengths come from FA_PROFILELEN and FA_I_OPROFILE and are converted to
        ' numbers before use.
        Dim lenA As Double = O.ToVal(FA_PROFILELEN("L"))
        Dim lenB As Double = O.ToVal(FA_PROFILELEN("A"))
        Dim lenC As Double = O.ToVal(FA_PROFILELEN("P"))
        Dim lenE As Double = O.ToVal(FA_I_OPROFILE("L"))

        Dim LenperimeterT As Double = 0
        Dim profthick As Double = 0

        Dim ProfilePrice As Double = 0
        Dim ProfileWeight As Double = 0

        Dim Qta = O.GetValue("GD.CT.ID")
        Dim Inst = O.GetValue("GD.CT.classco")

        ' Qta and Inst are pinned to 1 and "P50", so the Select below always takes the first
        ' branch.
        If Qta <> 1 Then Qta = 1

        If Inst <> "P50" Then Inst = "P50"

        Dim MatID As Object = O.GetValue("GD.CQ.MatID1")
        Dim Thk As Object = O.GetValue("GD.CQ.Thk1")

        ' Perimeter is 2·lenA + lenB + lenC + 2·lenE; e.g. 1, 2, 0.5 and 1 give 6.5, and 0.14 ×
        ' 6.5 = 0.91.
        LenperimeterT = LenperimeterT + (lenA * 2) + lenB + lenC
        LenperimeterT = LenperimeterT + (lenE * 2)

        Select Case Qta
            Case 1
                profthick = 0.14

            Case 2
                profthick = 0.14

            Case 3
                profthick = 0.14

            Case Else
        End Select

        ProfileWeight = profthick * LenperimeterT

        Dim profmass As Object
        ' Thickness times 10 is formatted as two digits to form the material key; Thk 1.5 becomes
        ' "15".
        profmass = FA_I_MATPR(MatID, O.ToFormat(Thk * 10, "00"))

        Dim profprice = ProfileWeight * FA_MATID(MatID, O.ToFormat(Thk * 10, "00"))

        Dim profmassxprice As Object
        profmassxprice = profmass * profprice

        ' "PESO" returns the weight times the FA_MATID value; "PREZZO" further multiplies that by
        ' the FA_I_MATPR value. Other labels leave "".
        Select Case Label
            Case "PESO"
                FA_PANEL_EXTRA = O.ToRound(profprice, 2, 0.5)
            Case "PREZZO"
                FA_PANEL_EXTRA = O.ToRound(profmassxprice, 2, 0.5)

        End Select

        oArg.Command = "/OK"

        Exit Function
    End Function

    Public Function FA_GETTIMES(ByVal oArg As Object) As Object
        Dim MANID As Object = oArg.Item(1)
        ' Single quotes in the key are doubled so the value stays inside the quoted literal of the
        ' filter.
        Dim n As Object = O.Lookup("ManTime", "tblManTimes", "ManKey='" & Replace(MANID & "", "'", "''") & "'")

        ' A missing time returns "-1" and "/ERRORE" so the caller can tell it from a real value.
        If n.ToString <> "" Then
            FA_GETTIMES = O.ToStr(O.ToRound(n, 2, 0.5))
            oArg.Command = "/OK"
        Else
            FA_GETTIMES = O.ToStr(O.ToRound(-1, 0, 0.5))
            oArg.Command = "/ERRORE"
        End If

        Exit Function
    End Function

    Public Function FA_GETPRICE(ByVal oArg As Object) As Object
        Dim A As String = oArg.Item(1)
        Dim P As Double = 0

        ' GetPrice fills P by reference and reports whether a price was found.
        Dim B As Boolean = O.GetPrice(A, P)
        If B Then
            FA_GETPRICE = O.ToStr(O.ToRound(P, 2, 0.5))
            oArg.Command = "/OK"
        Else
            FA_GETPRICE = O.ToStr(O.ToRound(-1, 0, 0.5))
            oArg.Command = "/ERRORE"
        End If

        Exit Function
    End Function
    Public Function FA_Batterie(ByVal oArg As Object) As Object
        FA_Batterie = ""

        Dim profthick As Object

        Dim lenO As Object = O.GetValue("SE.OUT.IntWidth")
        Dim lenU As Object = O.GetValue("SE.OUT.IntHeight")
        Dim MatID As Object = i_MATID()

        Dim profmass1 As Double = 0
        Dim profmass2 As Double = 0
        Dim profmass3 As Double = 0
        Dim profmass4 As Double = 0
        Dim profprice2 As Double = 0

        Dim thickness1 As Object

        Dim MATHDEPTH As Object
        Dim prtwidthval As Object
        Dim CoWidthT As Object
        Dim CoWidth As Object
        Dim CoHeight As Object

        Dim r As Object
        Dim s As Object

        Dim RAFFTA As Integer = O.ListTest("SE.SC", "OUT.ClassKz", "TA") '1 SI '-1
        Dim RAFFTW As Integer = O.ListTest("SE.SC", "OUT.ClassKz", "TW") '1 SI '-1


        Dim Label As Object = oArg.Item(1)

        ' ERH and ERC read the CO.OUT values under their own sub-path (".KVT1." or ".KVT2.");
        ' other classes read directly under "CO.OUT." and take their thickness code from
        ' CO.OUT.ClassKz.
        Select Case O.GetValue("SE.OUT.ClassKz")
            Case "ERH"
                profthick = ".KVT1."
                thickness1 = "CH1"
            Case "ERC"
                thickness1 = "CK1"
                profthick = ".KVT2."
            Case Else
                thickness1 = O.GetValue("CO.OUT.ClassKz")
                profthick = "."
        End Select

        prtwidthval = O.GetValue("CO.OUT" & profthick & "DepthT")
        MATHDEPTH = O.GetValue("CO.OUT" & profthick & "HeightT")
        CoWidthT = O.GetValue("CO.OUT" & profthick & "WidthT")
        CoWidth = O.GetValue("CO.OUT" & profthick & "Width")
        CoHeight = O.GetValue("CO.OUT" & profthick & "Height")

        ' The first sheet uses material key 15, or 20 once the internal height exceeds 1200.
        Dim l As Integer : l = 15
        If lenU > 1200 Then l = 20

        r = lenU
        ' Example: IntWidth 800 and CoWidth 300 give s = 800 − 300 − 60 + 15 = 455; with IntHeight
        ' 1000 the area term is 1.0 × 0.455.
        s = (lenO - CoWidth) - 60 + 15

        ' Mass is the sheet area, each side divided by 1000, times the FA_MATID value; its price
        ' adds FA_I_MATPR times that mass.
        profmass1 = r / 1000 * s / 1000 * FA_MATID(MatID, l)
        profprice2 = profprice2 + FA_I_MATPR(MatID, l) * profmass1

        ' The second sheet is a fixed 123 deep strip, 4 shorter than the internal width, always
        ' with key 15.
        r = lenO - 4
        s = 123

        profmass2 = r / 1000 * s / 1000 * FA_MATID(MatID, 15)
        profprice2 = profprice2 + FA_I_MATPR(MatID, 15) * profmass2

        If oArg.Item(1) = "PREZZO" Then
            FA_Batterie = O.ToStr(O.ToRound(profprice2, 2, 0.5))
        ElseIf oArg.Item(1) = "TIMEA" Then
            ' TIMEA is computed by the shared Fa_Batterie_TIMEA routine in minutes from height and
            ' width.
            FA_Batterie = Condivise_.CondiviseF.Fa_Batterie_TIMEA(TempoIn.Minuti, lenU, lenO)
        ElseIf oArg.Item(1) = "TIMEL" Then

            Dim IntWidth_ As Double = -7.70184051161635E-26
            Dim IntWidth_1 As Double = 1.21540212518626E-21
            Dim IntWidth_2 As Double = -6.49563132366487E-18
            Dim IntWidth_3 As Double = 7.75608444961403E-15
            Dim IntWidth_4 As Double = 5.18735826823044E-11
            Dim IntWidth_5 As Double = -2.21326547947938E-07
            Dim IntWidth_6 As Double = 0.000352109879796102
            Dim IntWidth_7 As Double = -0.242104179173884
            Dim IntWidth_8 As Double = 89.3686950370725

            ' TIMEL evaluates an eighth-degree polynomial in the internal width.
            Dim secTimeH As Object = IntWidth_ * lenO ^ 8 + IntWidth_1 * lenO ^ 7 + IntWidth_2 * lenO ^ 6 + IntWidth_3 * lenO ^ 5 + IntWidth_4 * lenO ^ 4 + IntWidth_5 * lenO ^ 3 + IntWidth_6 * lenO ^ 2 + IntWidth_7 * lenO + IntWidth_8

            ' CH1, CH2 and CH3 double the time, so the ERH class, which sets CH1, always gets the
            ' doubled value.
            If thickness1 = "CH1" Or thickness1 = "CH2" Or thickness1 = "CH3" Then
                secTimeH = secTimeH * 2
            End If

            ' Scaled by 60/1000 and rounded to whole units; a polynomial value of 50 gives 3.
            FA_Batterie = O.ToRound(60 * secTimeH / 1000, 0, 0.5)
        ElseIf oArg.Item(1) = "PESO" Then
            ' Only the two sheets add mass; profmass3 and profmass4 stay 0 in this sum.
            FA_Batterie = O.ToRound(profmass1 + profmass2 + profmass3 + profmass4, 2, 0.5)
        End If

        oArg.Command = "/OK"

        Exit Function
    End Function


End Class
