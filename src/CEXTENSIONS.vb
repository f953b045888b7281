Imports System.Text
Imports airCalcMacroWrapper

Friend Class CEXTENSIONS
    Friend Property MacroWrapper As CAclMkrHelper

    Private ReadOnly Property O As CAclMkrHelper
        Get
            Return _MacroWrapper
        End Get
    End Property

    Private ReadOnly Property Mtu As Object
        Get
            Return _MacroWrapper.Mkr.Mtu
        End Get
    End Property

    Private ReadOnly Property Mkr As Object
        Get
            Return _MacroWrapper.Mkr.Mkr
        End Get
    End Property

    Private ReadOnly Property Hlp As Object
        Get
            Return _MacroWrapper.Hlp
        End Get
    End Property

    Public Function ALTEZZAPTD(ByVal oArg As Object) As String
        Dim sspid As Integer
        Dim iFMode As Integer

        ' The SPCU inputs are filled only when sspid is 0 and FMode is 3. In every other case all
        ' five are reset to 0. The return value is always "0".
        sspid = O.ListID("SE.SC", "OUT.ClassKz", "SSP")
        iFMode = O.GetValue("GD.DES.FMode")
        If sspid = 0 And iFMode = 3 Then
            O.SetValue("SE.INP.SPCU.spcsz") = 1
            O.SetValue("SE.INP.SPCU.unitid") = O.GetValue("UN1.US.UnitID")
            If iFMode = 3 Then
                O.SetValue("SE.INP.SPCU.intwidth") = O.GetValue("UN1.US.SizeB")
                ' Inner height is the mean of the two unit heights less 44. With heights 2000 and
                ' 1800 this gives 1856.
                O.SetValue("SE.INP.SPCU.intheight") = (O.GetValue("UN1.US.SizeH") + O.GetValue("UN2.US.SizeH")) / 2 - 44
                O.SetValue("SE.INP.SPCU.aside") = 0
            Else
                O.SetValue("SE.INP.SPCU.intheight") = O.GetValue("UN1.US.SizeH")
                O.SetValue("SE.INP.SPCU.intwidth") = (O.GetValue("UN1.US.SizeB") + O.GetValue("UN2.US.SizeB")) / 2 - 94
                O.SetValue("SE.INP.SPCU.aside") = 0
            End If

        Else
            O.SetValue("SE.INP.SPCU.spcsz") = 0
            O.SetValue("SE.INP.SPCU.unitid") = 0
            O.SetValue("SE.INP.SPCU.intwidth") = 0
            O.SetValue("SE.INP.SPCU.intheight") = 0
            O.SetValue("SE.INP.SPCU.aside") = 0

        End If

        Return "0"
    End Function

    ''' <summary>
    ''' Returns "2" or "3" for class "E", depending on the Internal flag of SC id2. Class "L" always
    ''' gives "3", and every other class gives "0" or "1".
    ''' </summary>
    Public Function SerInterna(ByVal oArg As Object) As String
        Dim id2 As Integer
        Dim secla As String
        Dim classkz As String
        Dim airtyp As String

        id2 = O.ListID("OP.SC", "OUT.ClassKz", "JS")
        secla = O.GetValue("OP.OUT.classkz")
        classkz = O.GetValue("SE.OUT.classkz")
        airtyp = O.GetValue("OP.OUT.airtyp")
        If secla = "E" Then
            ' With no JS entry (id2 = 0) there is no SC key to read, so the fallback rules apply.
            If id2 = 0 Then
                Return "2"
            Else
                If O.GetValue("SC" & id2 & ".INP.Internal") = 1 Then
                    Return "3"
                Else
                    Return "2"
                End If
            End If
        Else
            If secla = "L" Then
                Return "3"
            Else
                'OP SSP
                If id2 = 0 Then
                    If airtyp = "5" Then
                        If secla = "C" Then
                            Return "0"
                        Else
                            Return "1"
                        End If
                    Else
                        Return "0"
                    End If
                Else
                    If O.GetValue("SC" & id2 & ".INP.Internal") = 1 Then
                        Return "1"
                    Else
                        Return "0"
                    End If
                End If
            End If
        End If
    End Function

    Public Function OPLAYOUT(ByVal oArg As Object) As String
        oArg.Command = "/OK /END"

        Dim Width, Height, tuhoc, tuhoh, totco, totch As Double
        Dim htuleft, hturight As Double, hptd As Double
        Dim topX As Integer
        Dim typotorc As Integer
        Dim sspid As Integer
        Dim ris As Integer
        Dim typtu As Integer


        Dim xtopcusc As Double
        Dim layz(3) As Double

        Dim tutops, tulef, tuge, turi As Double

        Dim codiceTU As String

        Dim TuLayout() As Double
        Dim hptdf As Double
        Dim testoline As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim ntu As Double
        Dim totr1, totr3, totr4, totr8 As Double
        Dim [Throw] As Double, Spessore As Double

        Width = Val(oArg.Item(1))
        Height = Val(oArg.Item(2))
        tuhoc = Val(oArg.Item(3))
        tuhoh = Val(oArg.Item(4))
        totco = Val(oArg.Item(5))
        totch = Val(oArg.Item(6))

        topX = Val(oArg.item(7)) 'Z1
        typtu = Val(oArg.item(8)) 'POSHOR
        typotorc = Val(oArg.item(9)) 'Z2
        sspid = Val(oArg.Item(10))
        codiceTU = oArg.Item(11)
        ris = CInt(Val(oArg.Item(12)))


        ' Codes 90 and above are laid out by OPLAYOUTE with the same arguments. The "LAYOUT"
        ' header is written there, not here.
        If ris >= 90 Then

            Return OPLAYOUTE(oArg)
        End If
        testoline.AppendLine("LAYOUT")
        ' Free margins around the opening. With tuhoc=2000, Width=800 and totco=300, the right
        ' margin turi is 2000-800-300 = 900.
        tulef = totco
        turi = tuhoc - Width - totco
        tutops = totch
        tuge = tuhoh - totch - Height

        ' The layout constants and TuLayout are assigned only when sspid is 1.
        If sspid <> 1 Then
        Else
            [Throw] = 30
            Spessore = 62
            hptd = 37
            hptdf = 60
            ntu = 160
            xtopcusc = 60
            TuLayout = New Double() {0, 30, 62, 62, 15, 15, 15, 15, 0, 0}
        End If

        ' For typtu 3 or 4 both sides use the panel thickness. Otherwise the right side uses hptd.
        If typtu = 3 Or typtu = 4 Then
            htuleft = Spessore
            hturight = Spessore

        Else

            htuleft = Spessore


            hturight = hptd
        End If
        ' Each digit of codiceTU picks one of the ten TuLayout entries. Digit 1 gives the top
        ' frame (totr8), digit 2 the right (totr1), digit 3 the bottom (totr3) and digit 4 the
        ' left (totr4). A digit outside 0-9, or a missing character, cannot index the array.
        totr4 = TuLayout(Val(Mid(codiceTU, 4, 1)))
        totr1 = TuLayout(Val(Mid(codiceTU, 2, 1)))
        ' Both the bottom and the top lose 25 when the third digit is "3" and typtu is not 3 or 4.
        ' The test reads the third digit on both lines. With digit 3 this gives 62 - 25 = 37.
        totr3 = TuLayout(Val(Mid(codiceTU, 3, 1))) - IIf(typtu <> 3 And typtu <> 4 And Mid(codiceTU, 3, 1) = "3", 25, 0)
        totr8 = TuLayout(Val(Mid(codiceTU, 1, 1))) - IIf(typtu <> 3 And typtu <> 4 And Mid(codiceTU, 3, 1) = "3", 25, 0)


        Dim width_op As Double = tuhoc - totr4 - totr1
        Dim heigh_op As Double = tuhoh - totr3 - totr8
        Dim spazio_occupato_immondizie As Boolean = False
        ' Only ris 92 turns on the fit checks below. Other codes below 90 go straight to the
        ' margin rules.
        If ris = 92 Then
            spazio_occupato_immondizie = True
        End If
        If spazio_occupato_immondizie = True Then
            ' VB's And binds tighter than Or, so this reads as (w<=1250 And h<=2210) Or (h<=1250
            ' And w<=2210). The opening fits within 1250 x 2210 in either orientation.
            If width_op <= 1250 And heigh_op <= 2210 Or heigh_op <= 1250 And width_op <= 2210 Then
                testoline.AppendLine(String.Format("SETPANFIX;{0};{1}", Str(totco + (Width / 2)), Str(totch + (Height / 2))))
                Return testoline.ToString
            End If
        End If


        If tutops - totr8 <= ntu And tulef - totr4 <= ntu And turi - totr1 <= ntu And tuge - totr3 = ntu Then
            testoline.AppendLine(String.Format("SETPANFIX;{0};{1}", Str(totco + (Width / 2)), Str(totch + (Height / 2))))
            Return testoline.ToString
        End If
        ' layz holds one candidate split per side: 0 top, 1 right, 2 bottom, 3 left. A side gets a
        ' candidate only when its free margin beyond the frame reaches ntu. With tulef=900,
        ' totr4=15 and ntu=160, layz(3)=900-60=840.
        If tulef - totr4 >= ntu Then layz(3) = tulef - xtopcusc
        If turi - totr1 >= ntu Then layz(1) = turi - xtopcusc
        If tuge - totr3 >= ntu Then layz(2) = tuge - xtopcusc
        If tutops - totr8 >= ntu Then layz(0) = tutops - xtopcusc

        ' For ris 92, each side in turn checks whether the opening left after its split fits the
        ' size limit. If it does, the other sides are reset to their frame widths. Later checks
        ' run on the reset values, so their order decides which split survives.
        If spazio_occupato_immondizie = True Then

            If layz(3) > totr4 Then
                heigh_op = tuhoh - totr3 - totr8
                width_op = tuhoc - layz(3) - [Throw] / 2 - totr1
                If width_op <= 1250 And heigh_op <= 2210 Or heigh_op <= 1250 And width_op <= 2210 Then
                    layz(0) = totr8
                    layz(1) = totr1
                    layz(2) = totr3
                End If
            End If

            If layz(1) > totr1 Then
                heigh_op = tuhoh - totr3 - totr8
                width_op = tuhoc - layz(1) + [Throw] / 2 - totr4
                If width_op <= 1250 And heigh_op <= 2210 Or heigh_op <= 1250 And width_op <= 2210 Then
                    layz(0) = totr8
                    layz(3) = totr4
                    layz(2) = totr3
                End If
            End If
            If layz(2) > totr3 Then
                heigh_op = tuhoh - layz(2) + [Throw] / 2 - totr8
                width_op = tuhoc - totr4 - totr1
                If width_op <= 1250 And heigh_op <= 2210 Or heigh_op <= 1250 And width_op <= 2210 Then
                    layz(0) = totr8
                    layz(1) = totr1
                    layz(3) = totr4
                End If
            End If
            If layz(0) > totr8 Then
                heigh_op = tuhoh - layz(0) - [Throw] / 2 - totr3
                width_op = tuhoc - totr4 - totr1
                If width_op <= 1250 And heigh_op <= 2210 Or heigh_op <= 1250 And width_op <= 2210 Then
                    layz(1) = totr1
                    layz(2) = totr3
                    layz(3) = totr4
                End If
            End If
            If layz(3) > totr1 And layz(1) > totr4 Then
                width_op = tuhoc - layz(3) - layz(1) + [Throw]
                heigh_op = tuhoh - totr3 - totr8
                If width_op <= 1250 And heigh_op <= 2210 Or heigh_op <= 1250 And width_op <= 2210 Then
                    layz(0) = totr8
                    layz(2) = totr3
                End If
            End If

            If layz(0) > totr8 And layz(2) > totr3 Then
                width_op = tuhoc - totr4 - totr1
                heigh_op = tuhoh - layz(0) - layz(2) + [Throw]
                If width_op <= 1250 And heigh_op <= 2210 Or heigh_op <= 1250 And width_op <= 2210 Then
                    layz(3) = totr4
                    layz(1) = totr1
                End If
            End If
        End If

        Dim topToc As Double
        For cbo = 0 To 3
            Select Case cbo
                Case 0
                    topToc = totr8
                Case 1
                    topToc = totr1
                Case 2
                    topToc = totr3
                Case 3
                    topToc = totr4
            End Select
            If layz(cbo) > topToc Then

                ' Each split position is snapped to a 160 grid measured from the frame edge plus
                ' the throw. With L=840, topToc=15 and Throw=30: Fix((840-15-30+30)/160)=5, so
                ' 5*160-30+15+30 gives 815. Fix truncates toward zero, so the position only ever
                ' moves inward.
                layz(cbo) = Fix((layz(cbo) - topToc - [Throw] + 30) / 160) * 160 - 30 + topToc + [Throw]
                ' If the snapped split leaves less than ntu beyond the frame and half the throw,
                ' that side falls back to its frame width and gets no split.
                If layz(cbo) - topToc - ([Throw] / 2) < ntu Then
                    layz(cbo) = topToc
                End If
            Else
                layz(cbo) = topToc

            End If

        Next


        ' When the remaining opening is over 2210 on either side, or over 1250 on both, only one
        ' split is emitted, followed by SPA. Otherwise SPAC or a set of ordered splits follows.
        If tuhoc - layz(1) - layz(3) > 2210 Or tuhoh - layz(0) - layz(2) > 2210 Or tuhoc - layz(1) - layz(3) > 1250 And tuhoh - layz(0) - layz(2) > 1250 Then

            ' The split goes on whichever of left or right has a larger candidate than the larger
            ' of top and bottom. If neither does, a horizontal split goes on that top or bottom
            ' side.
            If layz(0) > layz(2) Then

                If layz(3) > layz(0) Then
                    testoline.AppendLine("SPLITV;" & Str(totco - ([Throw] / 2)) & ";" & Str(totch + (Height / 2)))
                ElseIf layz(1) > layz(0) Then
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + ([Throw] / 2)) & ";" & Str(totch + (Height / 2)))
                Else
                    testoline.AppendLine("SPLITH;" & Str(totco + Width / 2) & ";" & Str(totch - ([Throw] / 2)))
                End If


            Else

                If layz(3) > layz(2) Then
                    testoline.AppendLine("SPLITV;" & Str(totco - ([Throw] / 2)) & ";" & Str(totch + (Height / 2)))
                ElseIf layz(1) > layz(2) Then
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + ([Throw] / 2)) & ";" & Str(totch + (Height / 2)))
                Else
                    testoline.AppendLine("SPLITH;" & Str(totco + Width / 2) & ";" & Str(totch + Height + ([Throw] / 2)))
                End If

            End If
            ' SPA repeats the left value, then the right value, then half the throw. For typtu 5
            ' with sspid 1 this gives "SPA;122;122;97;97;15". Str puts a leading space before
            ' non-negative numbers, so these fields are trimmed, while SPLIT coordinates keep the
            ' space.
            testoline.AppendLine(String.Format("SPA;{0};{0};{1};{1};{2}", Str(htuleft + hptdf).Trim, Str(hturight + hptdf).Trim, Str([Throw] / 2).Trim))
            Return testoline.ToString

        Else
            If layz(0) > totr8 And layz(1) > totr1 And layz(2) > totr3 And layz(3) > totr4 Then
                testoline.AppendLine(String.Format("SPAC;{0};{0};{1};{1};{2}", Str(htuleft + hptdf).Trim, Str(hturight + hptdf).Trim, Str([Throw] / 2).Trim))
            Else
                Dim ord(3) As Integer
                ' For typtu 5 or 6 with an opening wider than half the unit, splits are written
                ' bottom, top, left, right. Otherwise they are written left, right, bottom, top.
                If (typtu = 5 Or typtu = 6) And Width > tuhoc / 2 Then
                    ord(0) = 2
                    ord(1) = 0
                    ord(2) = 3
                    ord(3) = 1
                Else
                    ord(0) = 3
                    ord(1) = 1
                    ord(2) = 2
                    ord(3) = 0

                End If
                For oo = 0 To 3
                    Select Case ord(oo)
                        Case 0
                            If layz(0) > totr8 And ord(oo) = 0 Then testoline.AppendLine("SPLITH;" & Str(totco + (Width / 2)) & ";" & Str(layz(0) - ([Throw] / 2)))
                        Case 1
                            If layz(1) > totr1 And ord(oo) = 1 Then testoline.AppendLine("SPLITV;" & Str(tuhoc - layz(1) + ([Throw] / 2)) & ";" & Str(totch + (Height / 2)))
                        Case 2
                            If layz(2) > totr3 And ord(oo) = 2 Then testoline.AppendLine("SPLITH;" & Str(totco + (Width / 2)) & ";" & Str(tuhoh - layz(2) + ([Throw] / 2)))
                        Case 3
                            If layz(3) > totr1 And ord(oo) = 3 Then testoline.AppendLine("SPLITV;" & Str(layz(3) - ([Throw] / 2)) & ";" & Str(totch + (Height / 2)))
                    End Select
                Next
            End If
            testoline.AppendLine(String.Format("SETPANFIX;{0};{1}", Str(totco + (Width / 2)), Str(totch + (Height / 2))))

            Return testoline.ToString
        End If

    End Function

    Public Function OPLAYOUTE(ByVal oArg As Object) As String
        oArg.Command = "/OK /END"

        Dim Width, Height, tuhoc, tuhoh, totco, totch As Double
        Dim hptd As Double
        Dim topX As Integer
        Dim typotorc As Integer
        Dim sspid As Integer
        Dim ris As Integer
        Dim typtu As Integer
        Dim Spessore As Double, hptdf As Double
        Dim testoline As System.Text.StringBuilder = New System.Text.StringBuilder
        Width = Val(oArg.Item(1))
        Height = Val(oArg.Item(2))
        tuhoc = Val(oArg.Item(3))
        tuhoh = Val(oArg.Item(4))
        totco = Val(oArg.Item(5))
        totch = Val(oArg.Item(6))

        topX = Val(oArg.item(7)) 'Z1
        typtu = Val(oArg.item(8)) 'POSHOR
        typotorc = Val(oArg.item(9)) 'Z2
        sspid = Val(oArg.Item(10))

        ris = CInt(Val(oArg.Item(12)))

        testoline.AppendLine("LAYOUT")
        ' For sspid outside 1-4, Spessore and hptdf stay 0.
        Select Case sspid
            Case 1
                Spessore = 30
                hptdf = 62
            Case 2
                Spessore = 40
                hptdf = 70

            Case 3
                Spessore = 40
                hptdf = 40
            Case 4
                Spessore = 40
                hptdf = 70

        End Select


        ' For typtu 5 or 6 the choice follows the unit width. For typtu 3 or 4 it follows the unit
        ' height. With hptdf=70 the band for 2 or 5 is 1940 to 2840, above it gives 3 or 6, and
        ' below it stays 0. ris 91, 92 and 93 override the size choice. cLay 99 has no case, so
        ' only "LAYOUT" is returned.
        Dim cLay As Integer = 0
        If typtu = 5 Or typtu = 6 Then
            If tuhoc >= 1800 + 2 * hptdf And tuhoc <= 2700 + hptdf * 2 Then
                cLay = 2
            ElseIf tuhoc > 2700 + hptdf * 2 Then
                cLay = 3
            End If
            If ris = 91 Then
                cLay = 8
            ElseIf ris = 93 Or ris = 92 Then	'Im Spez
                cLay = 99
            End If
        ElseIf typtu = 3 Or typtu = 4 Then

            If tuhoh >= 1800 + 2 * hptdf And tuhoh <= 2700 + hptdf * 2 Then
                cLay = 5
            ElseIf tuhoh > 2700 + hptdf * 2 Then
                cLay = 6
            End If
            If ris = 91 Then cLay = 7
        Else
        End If
        Select Case cLay
            Case 0
                testoline.AppendLine(String.Format("SPA;{0};{0};{0};{0};{1}", Str(hptdf).Trim, Str(Spessore / 2).Trim))

            Case 7
                ' ix and iy are Integer, so the Double results are rounded on assignment.
                Dim ix, iy As Integer
                ix = totco + Width + 55 + 40
                iy = totch + Height / 2
                ' The vertical split sits 95 past the opening's right edge and is emitted only
                ' while it stays more than 60 inside the unit width.
                If ix < tuhoc - 60 Then
                    testoline.AppendLine("SPLITV;" & Str(ix) & ";" & Str(iy))
                End If
            Case 8
                Dim ix, iy, iz As Integer
                ix = totco + Width + 55 + 40
                iy = totch - 15 - 160
                iz = totch + Height + 15 + 160
                testoline.AppendLine("SPLITH;" & Str(ix) & ";" & Str(iy))
                testoline.AppendLine("SPLITH;" & Str(ix) & ";" & Str(iz))

            Case 1, 2
                testoline.AppendLine("SPLITV;" & Str(totco + Width / 2) & ";" & Str(totch + (Height / 2)))

                ' hptd shifts the splits above and below the opening outward by half the panel
                ' thickness. When cLay is 1 there is no shift.
                hptd = IIf(cLay = 1, 0, Spessore / 2)

                ' Splits above the opening are written only when the top margin exceeds hptdf. The
                ' same rule applies below the opening. The cuts at thirds of the width are turned
                ' into openings by CONVERTTOOP.
                If totch > hptdf Then
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 3)) & ";" & Str(totch - hptd))
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 3) * 2) & ";" & Str(totch - hptd))
                End If
                If tuhoh - (totch + Height) > hptdf Then
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 3)) & ";" & Str(totch + Height + hptd))
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 3) * 2) & ";" & Str(totch + Height + hptd))
                End If
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 3)) & ";" & Str(totch + (Height / 2)))
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 3) * 2) & ";" & Str(totch + (Height / 2)))
            ' Three-way case: vertical splits at thirds, and the margin cuts and openings at
            ' quarters of the width.
            Case 3
                testoline.AppendLine("SPLITV;" & Str(totco + (Width / 3)) & ";" & Str(totch + (Height / 2)))
                testoline.AppendLine("SPLITV;" & Str(totco + (Width / 3) * 2) & ";" & Str(totch + (Height / 2)))
                If totch > hptdf Then
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 4)) & ";" & Str(totch - (Spessore / 2)))
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 4) * 2) & ";" & Str(totch - (Spessore / 2)))
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 4) * 3) & ";" & Str(totch - (Spessore / 2)))
                End If
                If tuhoh - (totch + Height) > hptdf Then
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 4)) & ";" & Str(totch + Height + (Spessore / 2)))
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 4) * 2) & ";" & Str(totch + Height + (Spessore / 2)))
                    testoline.AppendLine("SPLITH;" & Str(totco + (Width / 4) * 3) & ";" & Str(totch + Height + (Spessore / 2)))
                End If
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 4)) & ";" & Str(totch + (Height / 2)))
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 4) * 2) & ";" & Str(totch + (Height / 2)))
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 4) * 3) & ";" & Str(totch + (Height / 2)))
            Case 4, 5   'Width
                hptd = IIf(cLay = 4, 0, Spessore / 2)
                If tuhoc - Width > 1080 Then
                    If totco > 1500 Then
                        testoline.AppendLine("SPLITV;" & Str(1080 + 55) & ";" & Str(totch + (Height / 2)))
                    End If
                End If
                If tuhoc - Width > 290 Then
                    testoline.AppendLine("SPLITV;" & Str(totco - hptd) & ";" & Str(totch + (Height / 2)))
                End If

                If tuhoc - (totco + Width) > 1500 Then
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + (1080 + 55)) & ";" & Str(totch + (Height / 2)))
                End If
                testoline.AppendLine("SPLITH;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 2)))


                If totco > hptdf Then
                    testoline.AppendLine("SPLITV;" & Str(totco - hptd) & ";" & Str(totch + (Height / 3)))
                    testoline.AppendLine("SPLITV;" & Str(totco - hptd) & ";" & Str(totch + (Height / 3) * 2))
                End If

                If tuhoc - (totco + Width) > hptdf Then
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + hptd) & ";" & Str(totch + (Height / 3)))
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + hptd) & ";" & Str(totch + (Height / 3) * 2))
                End If
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 3)))
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 3) * 2))
            Case 6
                hptd = Spessore / 2
                If tuhoc - Width > 1080 Then
                    If totco > 1500 Then
                        testoline.AppendLine("SPLITV;" & Str(1080) & ";" & Str(totch + (Height / 2)))
                    End If
                End If

                If tuhoc - (totco + Width) > 1500 Then
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + 1080) & ";" & Str(totch + (Height / 2)))
                End If
                testoline.AppendLine("SPLITH;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 3)))
                testoline.AppendLine("SPLITH;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 3) * 2))


                If totco > hptdf Then
                    testoline.AppendLine("SPLITV;" & Str(totco - hptd) & ";" & Str(totch + (Height / 4)))
                    testoline.AppendLine("SPLITV;" & Str(totco - hptd) & ";" & Str(totch + (Height / 4) * 2))
                    testoline.AppendLine("SPLITV;" & Str(totco - hptd) & ";" & Str(totch + (Height / 4) * 3))
                End If

                If tuhoc - (totco + Width) > hptdf Then
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + hptd) & ";" & Str(totch + (Height / 4)))
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + hptd) & ";" & Str(totch + (Height / 4) * 2))
                    testoline.AppendLine("SPLITV;" & Str(totco + Width + hptd) & ";" & Str(totch + (Height / 4) * 3))
                End If
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 4)))
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 4) * 2))
                testoline.AppendLine("CONVERTTOOP;" & Str(totco + (Width / 2)) & ";" & Str(totch + (Height / 4) * 3))
        End Select

        Return testoline.ToString
    End Function
    Public Function OmegaPosM(ByVal oArg As Object) As Double
        Dim nrt As Integer
        Dim TTV As Integer

        nrt = O.Execute("SEBEGINEND")
        TTV = O.Execute("SESPLITLR")

        Dim RT As String = O.GetValue("SE.RT")
        Dim lateraleRT As Double, PosBReCla As Double
        Dim largTuR As Double = O.GetValue("GD.CT.DaL3D")
        Dim largST As Double = O.GetValue("GD.CT.dal2")
        Dim largSD As Double = O.GetValue("GD.CT.dal1")
        Dim DaPosSez As Double

        DaPosSez = 0


        ' When RT is empty, lateraleRT and PosBReCla keep their default 0. In that branch the sums
        ' reduce to the CT widths alone.
        If RT <> "" Then
            lateraleRT = O.GetValue("SE.RT1.OUT.Width")
            ' Only the first comma-separated field of PosP is used. Val returns 0 when it is not
            ' numeric.
            PosBReCla = Val(Split(O.GetValue("SE.RT1.CAD.PosP"), ",", -1)(0))

            If TTV = 0 Or TTV = 2 Then
                DaPosSez = lateraleRT + PosBReCla + largTuR
            ElseIf nrt > 0 And (TTV = 1 Or TTV = 3) Then
                DaPosSez = lateraleRT + PosBReCla + largST + largTuR / 2
            ElseIf nrt = 0 And TTV = 1 Then
                DaPosSez = lateraleRT + PosBReCla + largSD + largTuR / 2

            End If
        Else
            If TTV = 0 Or TTV = 2 Then
                DaPosSez = largTuR
            ElseIf nrt > 1 And (TTV = 1 Or TTV = 3) Then
                DaPosSez = lateraleRT + PosBReCla + largST + largTuR / 2
            ElseIf nrt = 0 And TTV = 1 Then
                DaPosSez = lateraleRT + PosBReCla + largSD + largTuR / 2

            End If

        End If


        ' 0 is returned when no TTV/nrt combination matches.
        Return DaPosSez
    End Function

    Public Function PANLAYOUT(ByVal oArg As Object) As String
        oArg.Command = "/OK /END"

        Dim rs As Object = O.GetUtilRecordset
        Dim ris As Integer, base, Altez, base1 As Double
        Dim tavtr As Integer

        Dim iDsId As Integer
        Dim sDsSections As String

        Dim clase As String = String.Empty


        Dim controP As Double = 0

        Dim toRI, big1, big2, ninc As Double


        ris = Val(oArg.Item(2))
        tavtr = Val(oArg.Item(3))
        base = Val(oArg.Item(4))
        Altez = Val(oArg.Item(5))
        ' Pos and DS are read from the current record of the utility recordset. Pos selects which
        ' side rule applies below.
        base1 = rs.Fields("Pos").Value
        iDsId = rs.fields("DS").value
        sDsSections = O.GetValue("DS" & CStr(iDsId) & ".SE")

        Dim sse() As String = Split(sDsSections, ",", -1)

        Dim secla As String = String.Empty

        Dim TTV As Object
        TTV = O.GetValue("GD.CT.ID")
        TTV = 1

        toRI = 0
        big1 = 0
        big2 = 0
        ninc = 50


        Dim ntavtr As Integer
        Dim toNODC As Double
        toNODC = 0
        Dim top As Double = 1250
        Dim big As Double = 2210
        Dim spazio_occupato_immondizie As Boolean = False
        Dim toca As Double
        Dim MatID7 As Integer
        Dim sSplitClass As String


        MatID7 = O.GetValue("GD.CQ.MatID7")

        If MatID7 = 102 Or MatID7 = 104 Then
            top = 1080
        End If
        ntavtr = O.GetValue("GD.CT.id")
        ntavtr = 1
        If ntavtr = 1 Then
            ninc = 30
        End If


        Dim iSeId As Integer
        ' Every pass overwrites sSplitClass, toca, big2 and toNODC, so only the last section in the DS
        ' list decides the layout.
        For Cbx = 0 To UBound(sse)
            iSeId = sse(Cbx)
            secla = O.GetValue("SE" & CStr(iSeId) & ".OUT.ClassKz")
            big2 = O.GetValue("SE" & CStr(iSeId) & ".OUT.length")
            big1 = O.GetValue("UN1.US.sizeh")

            ' toRI is read only when UN2.SE is not "?"; otherwise it keeps its earlier value.
            If O.GetValue("UN2.SE").ToString.Trim = "?" Then
            Else
                toRI = O.GetValue("UN2.US.sizeh")

            End If
            ' toNODC moves the horizontal split by half the height difference less ninc. With
            ' heights 1800 and 2000 and ninc 30 this gives 100-30 = 70.
            If big1 <> toRI Then
                toNODC = (toRI - big1) / 2 - ninc
            End If
            Select Case secla
                Case "PTD"
                    sSplitClass = "PTD"
                    toca = 0
                Case "PTDF"
                    sSplitClass = "PTDF"
                    toca = 150
                Case "RTC"
                    sSplitClass = "RTC"
                    toca = 0
                Case "RTCF"
                    sSplitClass = "RTCF"
                    toca = 150
                Case Else
                    toca = 0
                    sSplitClass = ""
            End Select


        Next
        Dim testoline As System.Text.StringBuilder = New System.Text.StringBuilder

        testoline.AppendLine("LAYOUT")
        Select Case sSplitClass

            Case "PTD"
                Select Case base1
                    Case 1, 2
                        testoline.AppendLine("SPLITH;" & Str(1) & ";" & Str(Altez / 2 + toNODC))
                        testoline.AppendLine("SPLITV;" & Str(base / 2 + toca) & ";" & Str(1))
                        testoline.AppendLine("SPLITV;" & Str(base / 2 + toca) & ";" & Str(Altez - 1))
                    ' Positions 5 and 6 get no splits, only the "LAYOUT" line.
                    Case 5, 6

                    Case Else
                        testoline.AppendLine("SPLITH;" & Str(1) & ";" & Str(Altez / 2 + toNODC))
                        testoline.AppendLine("SPLITV;" & Str(base / 2 + toca) & ";" & Str(1))
                        testoline.AppendLine("SPLITV;" & Str(base / 2 + toca) & ";" & Str(Altez - 1))

                End Select
            Case "PTDF"

                Select Case base1

                    Case 1
                        If big2 - base < 200 Then
                            testoline.AppendLine("SPLITV;" & Str(base / 2 + toca) & ";" & Str(Altez - 1))
                        Else
                            ' When the section is at least 200 longer than the panel base, the
                            ' vertical split moves 110 toward the origin.
                            testoline.AppendLine("SPLITV;" & Str(base / 2 + toca - 110) & ";" & Str(Altez - 1))
                        End If

                    Case 2

                    Case Else

                End Select
            Case "RTC"
                Select Case base1

                    Case 1

                    Case 2

                    Case Else

                End Select

            Case "RTCF"
                Select Case base1

                    Case 1

                    Case 2

                    Case Else

                End Select

            Case Else
                ' The builder is replaced, which drops the "LAYOUT" line already written.
                ' TaglioPannNormali writes its own.
                testoline = TaglioPannNormali(base, Altez, base1, MatID7)


        End Select

        Return testoline.ToString
    End Function

    ''' <summary>
    ''' Cuts a plain panel according to side _lato and the panel type. Types 102 and 104 limit the
    ''' short side to 1080, all others to 1250.
    ''' </summary>
    Private Function TaglioPannNormali(ByVal _base As Double, ByVal _altezza As Double, ByVal _lato As Double, ByVal _tipoISO As Integer) As StringBuilder
        Dim retVal As New StringBuilder
        'In base a come è configurata la pannellatura viene effettuato un taglio sul pannello
        Dim _lunghezzaPiuCorta As Double = 0
        Dim _massimaAltezza As Double = 0

        Select Case _tipoISO
            Case 101
                _massimaAltezza = 1250
            Case 102
                _massimaAltezza = 1080
            Case 104
                _massimaAltezza = 1080
            Case Else
                _massimaAltezza = 1250
        End Select

        If _base < _altezza Then
            _lunghezzaPiuCorta = _base
        Else
            _lunghezzaPiuCorta = _altezza

        End If

        '********************************************************************
        '       Layout
        '********************************************************************

        retVal.AppendLine("LAYOUT")


        '********************************************************************
        '       Taglio anta
        '********************************************************************
        Select Case _lato
            ' Side 1 gets no cut.
            Case 1
            Case 2
                ' Side 2 gets only a vertical cut at mid-width, and only when the shorter side is
                ' over the limit.
                If _lunghezzaPiuCorta > _massimaAltezza Then
                    retVal.AppendLine("SPLITV;" & Str(_base / 2) & ";" & Str(1))
                End If

            Case Else
                ' Other sides are halved horizontally when the shorter side is over the limit.
                ' Each half is then cut vertically when the height reaches 1250, whatever the type
                ' limit. The y values 1 and height-1 pick the upper and lower halves. With base
                ' 2400, height 1300 and type 102 this gives a SPLITH at 650 and two SPLITV at
                ' 1200.
                If _lunghezzaPiuCorta > _massimaAltezza Then
                    retVal.AppendLine("SPLITH;" & Str(1) & ";" & Str(_altezza / 2))
                    If _altezza >= 1250 Then
                        retVal.AppendLine("SPLITV;" & Str(_base / 2) & ";" & Str(1))
                        retVal.AppendLine("SPLITV;" & Str(_base / 2) & ";" & Str(_altezza - 1))
                    End If
                Else
                    ' Under the limit, only panels at least 1250 high get the horizontal cut.
                    If _altezza >= 1250 Then
                        retVal.AppendLine("SPLITH;" & Str(1) & ";" & Str(_altezza / 2))
                    End If

                End If
        End Select
        Return retVal

    End Function

    ''' <summary>
    ''' Returns the width or height of the first SC entry whose PTag matches. It returns 0 when none
    ''' matches or L is neither "W" nor "H". The Double is rounded to Integer on return.
    ''' </summary>
    Public Function GetPTBy(ByVal oArg As Object) As Integer
        Dim w, h As Double
        Dim PTag As String
        Dim aScIds() As String
        Dim iScId As Integer
        Dim L As String
        Dim t As String

        PTag = oArg.Item(1)
        L = oArg.Item(2)
        aScIds = Split(O.GetValue("SE.SC"), ",", -1)
        For s = 0 To UBound(aScIds)
            iScId = aScIds(s)
            t = O.GetValue("SC" & CStr(iScId) & ".PTag")
            If t = PTag Then
                w = O.GetValue("SC" & CStr(iScId) & ".OUT.Width")
                h = O.GetValue("SC" & CStr(iScId) & ".OUT.Height")
                Exit For
            End If
        Next
        If L = "W" Then
            Return w
        ElseIf L = "H" Then
            Return h
        End If
    End Function


    ''' <summary>
    ''' Returns PosZ of the first SC entry classed "SSP", or 0 when there is none. The value is
    ''' rounded to Integer.
    ''' </summary>
    Public Function GetSSPZ(ByVal oArg As Object) As Integer
        Dim Z As Double
        Dim aScIds() As String
        Dim sClassKz As String
        Dim iScId As Integer
        aScIds = Split(O.GetValue("SE.SC"), ",", -1)
        For i = 0 To UBound(aScIds)
            iScId = aScIds(i)
            sClassKz = O.GetValue("SC" & CStr(iScId) & ".OUT.ClassKz")
            If sClassKz = "SSP" Then
                Z = O.GetValue("SC" & CStr(iScId) & ".INP.PosZ")
                Exit For
            End If
        Next i
        Return Z
    End Function
    ''' <summary>
    ''' Sets the command and always returns "0".
    ''' </summary>
    Public Function NewCasOpt(ByVal oArg As Object) As String
        oArg.Command = "/OK /END"

        Return "0"

    End Function
    Public Function ADDQTG(ByVal oArg As Object) As String

        Dim tbase As Integer
        Dim tutops As Double
        Dim tulef As Double
        Dim tuge As Double
        Dim turi As Double
        Dim tgtop As Double
        Dim tgrig As Double
        Dim tglef As Double
        Dim tpos As String
        Dim sspid As Integer
        Dim tbmods As Integer
        Dim mods As String
        Dim tsspx As Double
        Dim tsspy As Double
        Dim sspbasex As Double
        Dim sspbasey As Double
        Dim nrows As Integer
        Dim xsspz As Double
        Dim xsspe As Double
        Dim xsspr As Double
        Dim rowerr As Double
        Dim xdelta As Double
        Dim ydelta As Double
        Dim tmode As Integer
        Dim tqtg As String


        tbase = Val(oArg.Item(1))
        tutops = Val(oArg.Item(2))
        tulef = Val(oArg.Item(3))
        tuge = Val(oArg.Item(4))
        turi = Val(oArg.Item(5))
        tgtop = Val(oArg.Item(6))
        tgrig = Val(oArg.Item(7))
        tglef = Val(oArg.Item(8))
        tpos = oArg.Item(9)
        sspid = Val(oArg.Item(10))
        tbmods = Val(oArg.Item(11))
        mods = oArg.Item(12)
        tsspx = Val(oArg.Item(13))
        tsspy = Val(oArg.Item(14))
        sspbasex = Val(oArg.Item(15))
        sspbasey = Val(oArg.Item(16))
        nrows = Val(oArg.Item(17))
        xsspz = Val(oArg.Item(18))
        xsspe = Val(oArg.Item(19))
        xsspr = Val(oArg.Item(20))
        rowerr = Val(oArg.Item(21))
        xdelta = Val(oArg.Item(22))
        ydelta = Val(oArg.Item(23))
        tmode = Val(oArg.Item(24))
        tqtg = oArg.Item(25)
        Dim testoline As System.Text.StringBuilder = New System.Text.StringBuilder


        ' Only "DRE" produces split lines, at x 0, W/2 and W-1 on half height. Every other value
        ' returns an empty string.
        Select Case tqtg
            Case "DRE"
                testoline.AppendLine("SP,H,0,[H]/2,00")
                testoline.AppendLine("SP,H,[W]/2,[H]/2,00")
                testoline.AppendLine("SP,H,[W]-1,[H]/2,00")
            Case "FS2"
            Case Else
        End Select
        oArg.Command = "/OK /END"

        Return testoline.ToString
    End Function
End Class
