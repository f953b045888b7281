' Converts a tube-maker command into a line-maker code string. The code is a prefix chosen by the
' tube name and section, followed by numbered fields of the form N#value, each ending in "@". Each
' name and section pair has its own way of splitting the command into fields. Some fields come
' from values read through O: a mode value, a height or width, and a rotary type. Both functions
' set the argument's Command to "/OK" and return their result; with Option Strict Off, the
' argument and O are used late-bound.
Option Strict Off
Option Explicit On

Imports DrakeUI.Framework


Partial Friend Class CCOMMON

#Region "Makers Intercettions"

    ''' <summary>
    ''' Items 1 to 3 of the argument are the tube name, the maker command and the section. The
    ''' result is the prefix plus each collected field followed by "@". For example, prefix "R0@"
    ''' with fields "1#STKI" and "2#A" gives "R0@1#STKI@2#A@". Fields appear in the order they were
    ''' added, not in numeric order.
    ''' </summary>
    Public Function FA_SPLITTAREC(oArg As Object) As Object
        Dim sLineMakerCodeForTube As String = String.Empty
        Dim sTubeName As String = oArg.Item(1)
        Dim sTubeMakerCommand As String = oArg.Item(2)
        Dim DrakeSection As String = oArg.Item(3)
        Dim sTubeMakerParameters As String = String.Empty
        Dim vtParValues() As String
        Dim xLineMakerParametersList As New ArrayList
        Dim sParameterPV As String
        Dim dValue As Double
        Dim sFields As String
        Dim ROTTYP As String = String.Empty
        Dim sLineDerivazione1 As String = String.Empty
        Dim vtParTemp() As String
        ' The mode value stays an Object. It picks whether the height or the width is read, and it
        ' is later written unchanged as field 16 of the RE form.
        Dim sTubeMakerHanger As Object = O.GetValue("GD.DES.FMODE")
        Dim nHeight As Integer


        nHeight = 0
        If sTubeMakerHanger = 4 Then
            nHeight = O.GetValue("SE.OUT.height")
        Else
            nHeight = O.GetValue("SE.OUT.width")
        End If

        ' The height or width is reduced by 114 on every call, so 500 becomes 386. Only the RE
        ' form of 23-PIASTRE writes it, as field 26.
        nHeight = nHeight - 114

        sLineMakerCodeForTube = ""
        sTubeName = sTubeName.ToUpper()
        ' The appended space lets the " XX " checks below match a code that is the last word.
        ' Splitting on spaces without Trim therefore also ends with one empty token. Branches that
        ' Trim before splitting drop both the space and that token.
        sTubeMakerCommand = sTubeMakerCommand.ToUpper() & " "


        ' The key joins the upper-cased name and the section, as in "23-PIASTRE". The section is
        ' not upper-cased, so it must match the case labels exactly. A key with no matching case
        ' adds no fields and returns an empty string, still with "/OK".
        sTubeMakerParameters = sTubeName & "-" & DrakeSection
        Select Case sTubeMakerParameters
            Case "23-PIASTRE"

                ' Commands starting with STKI or ERP use the short R0 form; every other 23-PIASTRE
                ' command uses the RE form.
                If sTubeMakerCommand.StartsWith("STKI") Or
                   sTubeMakerCommand.StartsWith("ERP") Then

                    sLineMakerCodeForTube = "R0@"
                    vtParValues = Split(sTubeMakerCommand, " ")

                    ' The count includes the trailing empty token. So "STKI A B" already splits
                    ' into four tokens and gives an empty field 4. Fewer tokens leave the result
                    ' as just "R0@".
                    If vtParValues.Count >= 4 Then
                        xLineMakerParametersList.Add("1#" & vtParValues(0))
                        xLineMakerParametersList.Add("2#" & vtParValues(1))
                        xLineMakerParametersList.Add("3#" & vtParValues(2))
                        xLineMakerParametersList.Add("4#" & vtParValues(3))
                    End If

                Else
                    sLineMakerCodeForTube = "RE@"
                    vtParValues = Split(sTubeMakerCommand, " ")

                    ' Nine tokens are needed, the trailing empty one included; otherwise the
                    ' result is just "RE@". Field 1 is always PIAST, and fields 2 to 5 copy tokens
                    ' 0 to 3.
                    If vtParValues.Count >= 9 Then
                        xLineMakerParametersList.Add("1#" & "PIAST")
                        xLineMakerParametersList.Add("2#" & vtParValues(0))
                        xLineMakerParametersList.Add("3#" & vtParValues(1))
                        xLineMakerParametersList.Add("4#" & vtParValues(2))
                        xLineMakerParametersList.Add("5#" & vtParValues(3))


                        ' Token 4 is divided by 10, so 250 gives 25 and 255 gives 25.5. When it is
                        ' not numeric, field 6 is left out entirely rather than filled with a
                        ' placeholder.
                        sParameterPV = vtParValues(4)
                        If IsNumeric(sParameterPV) Then
                            dValue = CDbl(sParameterPV)
                            dValue = dValue / 10
                            sParameterPV = CStr(dValue)
                            xLineMakerParametersList.Add("6#" & sParameterPV)
                        End If

                        xLineMakerParametersList.Add("7#" & vtParValues(5))


                        ' Field 8 is always T. Field 9 takes the first of SC, SM, SV or DC found
                        ' as a space-delimited word, checked in that order. Only a trailing space
                        ' was added, so a code that is the first word is not found. No match gives
                        ' XXERRXX.
                        xLineMakerParametersList.Add("8#" & "T")

                        'VCAZACCO
                        If sTubeMakerCommand.Contains(" SC ") Then
                            xLineMakerParametersList.Add("9#" & "SC")
                        ElseIf sTubeMakerCommand.Contains(" SM ") Then
                            xLineMakerParametersList.Add("9#" & "SM")
                        ElseIf sTubeMakerCommand.Contains(" SV ") Then
                            xLineMakerParametersList.Add("9#" & "SV")
                        ElseIf sTubeMakerCommand.Contains(" DC ") Then
                            xLineMakerParametersList.Add("9#" & "DC")
                        Else
                            xLineMakerParametersList.Add("9#" & "XXERRXX")

                        End If

                        Dim vtCurrentParValues As String
                        Dim bFound = True

                        Dim vtFound = False

                        ' Only the first token of seven or more characters is used, and the scan
                        ' includes token 0. For "AB12350", field 10 is "12", field 28 is "A",
                        ' field 29 is "B", and the rest, "350", feeds field 11.
                        For Each vtCurrentParValues In vtParValues
                            If vtCurrentParValues.Length >= 7 Then
                                vtFound = True

                                'VCALZAVA
                                xLineMakerParametersList.Add("10#" & Mid(vtCurrentParValues, 3, 2))

                                xLineMakerParametersList.Add("28#" & Mid(vtCurrentParValues, 1, 1))
                                xLineMakerParametersList.Add("29#" & Mid(vtCurrentParValues, 2, 1))


                                ' The number is divided by 10 and converted with CInt, which
                                ' rounds halves to even. So 345 gives 34 and 355 gives 36. A
                                ' non-numeric rest leaves field 11 out.
                                sParameterPV = Mid(vtCurrentParValues, 5)
                                If IsNumeric(sParameterPV) Then
                                    dValue = CInt(sParameterPV)
                                    dValue = dValue / 10
                                    sParameterPV = CStr(CInt(dValue))
                                    xLineMakerParametersList.Add("11#" & CStr(sParameterPV))
                                End If
                                Exit For
                            End If
                        Next

                        ' When no token is long enough, fields 10 and 11 become NO and fields 28
                        ' and 29 become 0, so these four keys are always present on this path.
                        If Not vtFound Then
                            xLineMakerParametersList.Add("10#" & "NO")
                            xLineMakerParametersList.Add("11#" & "NO")
                            xLineMakerParametersList.Add("28#" & "0")
                            xLineMakerParametersList.Add("29#" & "0")
                        End If

                        ' Field 12 is token 6, which may be the same token used by the scan above.
                        ' Fields 13 to 15 are fixed values.
                        xLineMakerParametersList.Add("12#" & vtParValues(6))

                        'non definito per ora su schema 
                        xLineMakerParametersList.Add("13#" & "NO")
                        xLineMakerParametersList.Add("14#" & "NO")
                        xLineMakerParametersList.Add("15#" & "<>")

                        ' Field 16 is the mode value read at the start. Fields 17 to 25 each hold
                        ' their code when it appears as a space-delimited word, and NO otherwise.
                        xLineMakerParametersList.Add("16#" & sTubeMakerHanger)

                        'VCARICOPR
                        If sTubeMakerCommand.Contains(" AZ ") Then
                            xLineMakerParametersList.Add("17#" & "AZ")
                        Else
                            xLineMakerParametersList.Add("17#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" AR ") Then
                            xLineMakerParametersList.Add("18#" & "AR")
                        Else
                            xLineMakerParametersList.Add("18#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" CD ") Then
                            xLineMakerParametersList.Add("19#" & "CD")
                        Else
                            xLineMakerParametersList.Add("19#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" CS ") Then
                            xLineMakerParametersList.Add("20#" & "CS")
                        Else
                            xLineMakerParametersList.Add("20#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" NS ") Then
                            xLineMakerParametersList.Add("21#" & "NS")
                        Else
                            xLineMakerParametersList.Add("21#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" RF ") Then
                            xLineMakerParametersList.Add("22#" & "RF")
                        Else
                            xLineMakerParametersList.Add("22#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" TV ") Then
                            xLineMakerParametersList.Add("23#" & "TV")
                        Else
                            xLineMakerParametersList.Add("23#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" XS ") Then
                            xLineMakerParametersList.Add("24#" & "XS")
                        Else
                            xLineMakerParametersList.Add("24#" & "NO")
                        End If
                        If sTubeMakerCommand.Contains(" AE ") Then
                            xLineMakerParametersList.Add("25#" & "AE")
                        Else
                            xLineMakerParametersList.Add("25#" & "NO")
                        End If
                        ' Field 26 is the height or width minus 114 computed at the top of the
                        ' method.
                        xLineMakerParametersList.Add("26#" & CStr(nHeight))

                        'BTYP
                        If sTubeMakerCommand.Contains(" X2 ") Then
                            ' Field 27 takes the first code found, in the order X2 to X5, P2 to
                            ' P4, S2 to S4, then Z2 to Z4; none found gives "-".
                            xLineMakerParametersList.Add("27#" & "X2")
                        ElseIf sTubeMakerCommand.Contains(" X3 ") Then
                            xLineMakerParametersList.Add("27#" & "X3")
                        ElseIf sTubeMakerCommand.Contains(" X4 ") Then
                            xLineMakerParametersList.Add("27#" & "X4")
                        ElseIf sTubeMakerCommand.Contains(" X5 ") Then
                            xLineMakerParametersList.Add("27#" & "X5")
                        ElseIf sTubeMakerCommand.Contains(" P2 ") Then
                            xLineMakerParametersList.Add("27#" & "P2")
                        ElseIf sTubeMakerCommand.Contains(" P3 ") Then
                            xLineMakerParametersList.Add("27#" & "P3")
                        ElseIf sTubeMakerCommand.Contains(" P4 ") Then
                            xLineMakerParametersList.Add("27#" & "P4")
                        ElseIf sTubeMakerCommand.Contains(" S2 ") Then
                            xLineMakerParametersList.Add("27#" & "S2")
                        ElseIf sTubeMakerCommand.Contains(" S3 ") Then
                            xLineMakerParametersList.Add("27#" & "S3")
                        ElseIf sTubeMakerCommand.Contains(" S4 ") Then
                            xLineMakerParametersList.Add("27#" & "S4")
                        ElseIf sTubeMakerCommand.Contains(" Z2 ") Then
                            xLineMakerParametersList.Add("27#" & "Z2")
                        ElseIf sTubeMakerCommand.Contains(" Z3 ") Then
                            xLineMakerParametersList.Add("27#" & "Z3")
                        ElseIf sTubeMakerCommand.Contains(" Z4 ") Then
                            xLineMakerParametersList.Add("27#" & "Z4")
                        Else
                            xLineMakerParametersList.Add("27#" & "-")
                        End If

                    End If
                End If



            ' The 225 plates form splits a dash-separated command into fourteen positional fields.
            ' Where an optional segment is missing, the code inserts "@" as a placeholder so the
            ' later segments keep their positions. Each placeholder is written out as "-".
            Case "225-PIASTRE"
                ' passaggio piastre 225
                Dim listNumClipOk As New ArrayList
                'vettore

                listNumClipOk.Clear()
                listNumClipOk.Add("GE")
                listNumClipOk.Add("GC")
                listNumClipOk.Add("GP")
                listNumClipOk.Add("HC")

                Dim listTipoClipPorta As New ArrayList
                listTipoClipPorta.Clear()
                listTipoClipPorta.Add("A")
                listTipoClipPorta.Add("P")
                listTipoClipPorta.Add("T")
                listTipoClipPorta.Add("V")


                sLineMakerCodeForTube = "R8@"
                ' Trim removes the space added earlier. The fourteen "-@" pairs guarantee that
                ' indexes up to 13 exist even for a short command; unused padding becomes "-"
                ' fields.
                sTubeMakerCommand = sTubeMakerCommand.Trim & "-@-@-@-@-@-@-@-@-@-@-@-@-@-@"
                vtParValues = Split(sTubeMakerCommand.Trim, "-")

                ' When token 1 is not I, K or N, an empty slot is opened after "PCF-". For
                ' example, "PCF-3-..." becomes "PCF-@-3-...", so token 1 is "@" and token 2 is
                ' "3". Without "PCF-" in the command, Replace changes nothing.
                If vtParValues(1) <> "I" And vtParValues(1) <> "K" And vtParValues(1) <> "N" Then

                    sTubeMakerCommand = sTubeMakerCommand.Replace("PCF-", "PCF-@-")
                    vtParValues = Split(sTubeMakerCommand.Trim, "-")

                End If

                ' Token 2 must be 3 or 2.9; otherwise a placeholder is inserted after "PCF-" and
                ' token 1. Replace acts on every occurrence of that text.
                If vtParValues(2) <> "3" And vtParValues(2) <> "2.9" Then

                    sTubeMakerCommand = sTubeMakerCommand.Replace("PCF-" & vtParValues(1) & "-", "PCF-" & vtParValues(1) & "-@-")
                    vtParValues = Split(sTubeMakerCommand.Trim, "-")

                End If

                'controllo la presenza del tipo di numero e di attacco della clips
                If Not listNumClipOk.Contains(vtParValues(5).Trim) Then

                    ' When token 5 is not one of GE, GC, GP or HC, a slot is inserted after token
                    ' 4 so the later tokens move one place right.
                    sTubeMakerCommand = sTubeMakerCommand.Replace("-" & vtParValues(4) & "-", "-" & vtParValues(4) & "-@-")
                    vtParValues = Split(sTubeMakerCommand.Trim, "-")

                End If

                'controllo la presenza del tipo di attacco della clips
                If Not listTipoClipPorta.Contains(vtParValues(6).Trim) Then

                    ' The same shift applies when token 6 is not one of the clip types A, P, T or
                    ' V; the slot is inserted after tokens 4 and 5.
                    sTubeMakerCommand = sTubeMakerCommand.Replace("-" & vtParValues(4) & "-" & vtParValues(5) & "-", "-" & vtParValues(4) & "-" & vtParValues(5) & "-@-")
                    vtParValues = Split(sTubeMakerCommand.Trim, "-")

                End If

                ' Without the "-R-MET-" sequence, a placeholder is inserted before "-MET", so the
                ' MET segment always sits one position after an R slot.
                If Not sTubeMakerCommand.Contains("-R-MET-") Then

                    sTubeMakerCommand = sTubeMakerCommand.Replace("-MET", "-@-MET")
                    vtParValues = Split(sTubeMakerCommand.Trim, "-")

                End If

                ' Tokens 0 to 13 become fields 1 to 14, with each "@" placeholder turned back into
                ' "-".
                xLineMakerParametersList.Add("1#" & vtParValues(0).Replace("@", "-"))
                xLineMakerParametersList.Add("2#" & vtParValues(1).Replace("@", "-"))
                xLineMakerParametersList.Add("3#" & vtParValues(2).Replace("@", "-"))
                xLineMakerParametersList.Add("4#" & vtParValues(3).Replace("@", "-"))
                xLineMakerParametersList.Add("5#" & vtParValues(4).Replace("@", "-"))
                xLineMakerParametersList.Add("6#" & vtParValues(5).Replace("@", "-"))
                xLineMakerParametersList.Add("7#" & vtParValues(6).Replace("@", "-"))
                xLineMakerParametersList.Add("8#" & vtParValues(7).Replace("@", "-"))
                xLineMakerParametersList.Add("9#" & vtParValues(8).Replace("@", "-"))
                xLineMakerParametersList.Add("10#" & vtParValues(9).Replace("@", "-"))
                xLineMakerParametersList.Add("11#" & vtParValues(10).Replace("@", "-"))
                xLineMakerParametersList.Add("12#" & vtParValues(11).Replace("@", "-"))
                xLineMakerParametersList.Add("13#" & vtParValues(12).Replace("@", "-"))
                xLineMakerParametersList.Add("14#" & vtParValues(13).Replace("@", "-"))


            Case "23-ROTATIVO"

                ' RI commands are split on spaces and need at least nine tokens. Token 0 and token
                ' 5 need two characters, and token 8 needs three. A command starting with neither
                ' RI nor RRS keeps an empty prefix and returns an empty string.
                If sTubeMakerCommand.StartsWith("RI") Then

                    sLineMakerCodeForTube = "R2@"
                    vtParValues = Split(sTubeMakerCommand.Trim, " ")

                    xLineMakerParametersList.Add("1#" & vtParValues(0).Substring(0, 1))
                    xLineMakerParametersList.Add("2#" & vtParValues(0).Substring(1, 1))
                    xLineMakerParametersList.Add("3#" & vtParValues(1))
                    ' Zero-padding to four characters turns "75" into "0075".
                    xLineMakerParametersList.Add("4#" & vtParValues(2).PadLeft(4, "0"c))
                    xLineMakerParametersList.Add("5#" & vtParValues(3))
                    xLineMakerParametersList.Add("6#" & vtParValues(4))
                    xLineMakerParametersList.Add("7#" & vtParValues(5).Substring(0, 1))
                    xLineMakerParametersList.Add("8#" & vtParValues(5).Substring(1, 1))
                    xLineMakerParametersList.Add("9#" & vtParValues(6))
                    ' Token 7 holds a dash-separated pair, and each side is padded to four
                    ' characters, so "50-120" gives fields 10 and 11 as "0050" and "0120".
                    xLineMakerParametersList.Add("10#" & StringEx.Split(vtParValues(7), "-", False)(0).PadLeft(4, "0"c))
                    xLineMakerParametersList.Add("11#" & StringEx.Split(vtParValues(7), "-", False)(1).PadLeft(4, "0"c))
                    xLineMakerParametersList.Add("12#" & vtParValues(8).Substring(0, 1))
                    xLineMakerParametersList.Add("13#" & vtParValues(8).Substring(1, 1))
                    xLineMakerParametersList.Add("14#" & vtParValues(8).Substring(2, 1))

                    ' Token 9 is optional; when it is absent, field 15 is NO.
                    If vtParValues.Count > 9 Then
                        xLineMakerParametersList.Add("15#" & vtParValues(9))
                    Else
                        xLineMakerParametersList.Add("15#" & "NO")
                    End If

                ElseIf sTubeMakerCommand.StartsWith("RRS") Then

                    ' RRS commands are split on dashes and need at least thirteen tokens. Token 2
                    ' gives one character and then two.
                    sLineMakerCodeForTube = "R9@"
                    vtParValues = Split(sTubeMakerCommand.Trim, "-")

                    xLineMakerParametersList.Add("1#" & vtParValues(0))
                    xLineMakerParametersList.Add("2#" & vtParValues(1))
                    xLineMakerParametersList.Add("3#" & vtParValues(2).Substring(0, 1))
                    xLineMakerParametersList.Add("4#" & vtParValues(2).Substring(1, 2))
                    ' Token 3 must hold three values separated by "/", which become fields 5 to 7.
                    xLineMakerParametersList.Add("5#" & StringEx.Split(vtParValues(3), "/", False)(0))
                    xLineMakerParametersList.Add("6#" & StringEx.Split(vtParValues(3), "/", False)(1))
                    xLineMakerParametersList.Add("7#" & StringEx.Split(vtParValues(3), "/", False)(2))
                    xLineMakerParametersList.Add("8#" & vtParValues(4))
                    xLineMakerParametersList.Add("9#" & vtParValues(5))
                    xLineMakerParametersList.Add("10#" & vtParValues(6))
                    xLineMakerParametersList.Add("11#" & vtParValues(7))
                    xLineMakerParametersList.Add("12#" & vtParValues(8))
                    xLineMakerParametersList.Add("13#" & vtParValues(9))
                    xLineMakerParametersList.Add("14#" & vtParValues(10))
                    xLineMakerParametersList.Add("15#" & vtParValues(11))
                    xLineMakerParametersList.Add("16#" & vtParValues(12))

                End If


            Case "39-ROTATIVO"
                ' The rotary type is read only in this branch and is used only for field 15.
                ROTTYP = O.GetValue("CO.OUT.rgtyp")

                sLineMakerCodeForTube = "R4@"
                vtParValues = Split(sTubeMakerCommand.Trim, "-")

                ' Field 1 is always ROTAT. The six dash-separated tokens are reordered: tokens 0,
                ' 3, 5, 2, 1 and 4 become fields 2 to 7, and fields 8 to 14 are fixed values.
                xLineMakerParametersList.Add("1#" & "ROTAT")
                xLineMakerParametersList.Add("2#" & vtParValues(0))
                xLineMakerParametersList.Add("3#" & vtParValues(3))
                xLineMakerParametersList.Add("4#" & vtParValues(5))
                xLineMakerParametersList.Add("5#" & vtParValues(2))
                xLineMakerParametersList.Add("6#" & vtParValues(1))
                xLineMakerParametersList.Add("7#" & vtParValues(4))
                xLineMakerParametersList.Add("8#" & "0")
                xLineMakerParametersList.Add("9#" & "NO")
                xLineMakerParametersList.Add("10#" & "<>")
                xLineMakerParametersList.Add("11#" & "<>")
                xLineMakerParametersList.Add("12#" & "<>")
                xLineMakerParametersList.Add("13#" & "0")
                xLineMakerParametersList.Add("14#" & "NONE")
                ROTTYP = ROTTYP.Trim()
                ' An empty type gives NESSU. Otherwise a case-insensitive substring check maps
                ' MINIMAX, MICROMAX and EMX, in that order; anything else gives XXXXX. Fields 16
                ' to 28 are always NO.
                If ROTTYP.Length = 0 Then
                    xLineMakerParametersList.Add("15#" & "NESSU")
                ElseIf ROTTYP.ToUpper().Contains("MINIMAX") Then
                    xLineMakerParametersList.Add("15#" & "MINI1")
                ElseIf ROTTYP.ToUpper().Contains("MICROMAX") Then
                    xLineMakerParametersList.Add("15#" & "MICRO")
                ElseIf ROTTYP.ToUpper().Contains("EMX") Then
                    xLineMakerParametersList.Add("15#" & "EMXR")
                Else
                    xLineMakerParametersList.Add("15#" & "XXXXX")
                End If
                xLineMakerParametersList.Add("16#" & "NO")
                xLineMakerParametersList.Add("17#" & "NO")
                xLineMakerParametersList.Add("18#" & "NO")
                xLineMakerParametersList.Add("19#" & "NO")
                xLineMakerParametersList.Add("20#" & "NO")
                xLineMakerParametersList.Add("21#" & "NO")
                xLineMakerParametersList.Add("22#" & "NO")
                xLineMakerParametersList.Add("23#" & "NO")
                xLineMakerParametersList.Add("24#" & "NO")
                xLineMakerParametersList.Add("25#" & "NO")
                xLineMakerParametersList.Add("26#" & "NO")
                xLineMakerParametersList.Add("27#" & "NO")
                xLineMakerParametersList.Add("28#" & "NO")

            Case "111-PIASTRE"
                Dim vParValues As String()

                sLineMakerCodeForTube = "R5@"

                ' Fixed character positions are read, skipping positions 6 and 9. The command must
                ' therefore be at least 14 characters long.
                xLineMakerParametersList.Add("1#" & sTubeMakerCommand.Substring(0, 1))
                xLineMakerParametersList.Add("2#" & sTubeMakerCommand.Substring(1, 1))
                xLineMakerParametersList.Add("3#" & sTubeMakerCommand.Substring(2, 1))
                xLineMakerParametersList.Add("4#" & sTubeMakerCommand.Substring(3, 3))
                xLineMakerParametersList.Add("5#" & sTubeMakerCommand.Substring(7, 2))
                xLineMakerParametersList.Add("6#" & sTubeMakerCommand.Substring(10, 4))

                ' "/" and "," are treated alike as separators. The part before the first separator
                ' is skipped by starting at index 1, since its positions were read above.
                sTubeMakerCommand = sTubeMakerCommand.Replace("/", ",")

                vParValues = StringEx.Split(sTubeMakerCommand, ",", False)
                If vParValues.Count > 1 Then
                    For index As Integer = 1 To vParValues.Count - 1 Step 1
                        sLineDerivazione1 = vParValues(index).Trim

                        ' Each trimmed part must equal a code exactly to fill its field. A code
                        ' repeated in the command adds its field twice.
                        Select Case sLineDerivazione1
                            Case "2P", "7P", "4P"
                                xLineMakerParametersList.Add("9#" & vParValues(index).Trim)
                            Case "L"
                                xLineMakerParametersList.Add("10#" & vParValues(index).Trim)
                            Case "H"
                                xLineMakerParametersList.Add("11#" & vParValues(index).Trim)
                            Case "Q1"
                                xLineMakerParametersList.Add("13#" & vParValues(index).Trim)
                            Case "G2"
                                xLineMakerParametersList.Add("14#" & vParValues(index).Trim)
                            Case "B4"
                                xLineMakerParametersList.Add("15#" & vParValues(index).Trim)
                            Case "S001"
                                xLineMakerParametersList.Add("16#" & vParValues(index).Trim)

                        End Select
                        ' A part containing one of these groups gives fields 7 and 8 from its
                        ' first three and next three characters, so it needs at least six
                        ' characters.
                        If sLineDerivazione1.Contains("BS-") Or
                           sLineDerivazione1.Contains("BSK") Or
                           sLineDerivazione1.Contains("XS-") Or
                           sLineDerivazione1.Contains("XSK") Or
                           sLineDerivazione1.Contains("BM-") Or
                           sLineDerivazione1.Contains("BMK") Or
                           sLineDerivazione1.Contains("USK") Or
                           sLineDerivazione1.Contains("YSK") Or
                           sLineDerivazione1.Contains("UMK") Or
                           sLineDerivazione1.Contains("ZSK") Then
                            xLineMakerParametersList.Add("7#" & sLineDerivazione1.Substring(0, 3))
                            xLineMakerParametersList.Add("8#" & sLineDerivazione1.Substring(3, 3))
                        End If
                    Next
                End If

                Dim bFound As Boolean = False
                ' Every key from 1 to 17 missing from the list is added with "-". Keys 12 and 17
                ' are never set above, so they always come out as "-". The "#" in the prefix test
                ' keeps "1#" from matching "10#" or "11#".
                For index As Integer = 1 To 17 Step 1
                    bFound = False
                    For index2 = 0 To xLineMakerParametersList.Count - 1 Step 1
                        If xLineMakerParametersList.Item(index2).ToString.StartsWith(index.ToString & "#") Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If Not bFound Then
                        xLineMakerParametersList.Add(index.ToString & "#" & "-")
                    End If
                Next


            Case "111-ROTATIVO"
                ' passaggio rotativi 11

                sLineMakerCodeForTube = "R7@"
                vtParValues = Split(sTubeMakerCommand.Trim, "-")

                ' Tokens 0 to 2 are cut by character position, so token 0 needs three characters
                ' and tokens 1 and 2 need two.
                xLineMakerParametersList.Add("1#" & vtParValues(0).Substring(0, 2))
                xLineMakerParametersList.Add("2#" & vtParValues(0).Substring(2, 1))
                xLineMakerParametersList.Add("3#" & vtParValues(1).Substring(0, 1))
                xLineMakerParametersList.Add("4#" & vtParValues(1).Substring(1, 1))
                xLineMakerParametersList.Add("5#" & vtParValues(2).Substring(0, 1))
                xLineMakerParametersList.Add("6#" & vtParValues(2).Substring(1, 1))
                xLineMakerParametersList.Add("7#" & vtParValues(3))

                ' Token 4 is mapped: CS becomes SM, SD and DS both become PR, and any other value
                ' passes through unchanged.
                Select Case vtParValues(4)
                    Case "CS"
                        xLineMakerParametersList.Add("8#" & "SM")

                    Case "SD"
                        xLineMakerParametersList.Add("8#" & "PR")

                    Case "DS"
                        xLineMakerParametersList.Add("8#" & "PR")

                    Case Else
                        xLineMakerParametersList.Add("8#" & vtParValues(4))

                End Select
                xLineMakerParametersList.Add("9#" & vtParValues(5))
                xLineMakerParametersList.Add("10#" & vtParValues(6))
                ' Token 7 is split on commas. Its first part is field 11; the remaining parts,
                ' when present, give fields 12 and 13.
                vtParTemp = Split(vtParValues(7).Trim, ",")
                xLineMakerParametersList.Add("11#" & vtParTemp(0))

                ' With a single part, width and height are derived as token 3 plus 100, so 850
                ' gives W950 and H950. The field keys used depend on whether this sum is below
                ' 1000. Token 3 must be an integer, because CInt is applied to it.
                If vtParTemp.Count = 1 Then
                    Dim iLenParTems As Integer = CInt(vtParValues(3))
                    iLenParTems = iLenParTems + 100
                    If iLenParTems < 1000 Then
                        xLineMakerParametersList.Add("120#" & "W" & iLenParTems.ToString)
                        xLineMakerParametersList.Add("130#" & "H" & iLenParTems.ToString)
                    Else
                        xLineMakerParametersList.Add("12#" & "W" & iLenParTems.ToString)
                        xLineMakerParametersList.Add("13#" & "H" & iLenParTems.ToString)
                    End If
                Else
                    ' With more than one part, the value needs at least three comma-separated
                    ' parts, since indexes 1 and 2 are read.
                    xLineMakerParametersList.Add("12#" & vtParTemp(1))
                    xLineMakerParametersList.Add("13#" & vtParTemp(2))
                End If

        End Select

        ' Each field gets its own trailing "@", so a non-empty result always ends with "@".
        For Each sFields In xLineMakerParametersList
            sLineMakerCodeForTube = sLineMakerCodeForTube & sFields & "@"
        Next

        Dim sResultTube As Object = sLineMakerCodeForTube

        ' The status is set only after the string is built. A parsing failure above leaves the
        ' Command unchanged.
        oArg.Command = "/OK"

        Return sResultTube

    End Function


    ''' <summary>
    ''' Returns the result of i_MATID unchanged and marks the argument's Command as "/OK".
    ''' </summary>
    Public Function FA_MatGuide(oArg As Object) As Object

        Dim sResult As Object

        sResult = i_MATID()

        oArg.Command = "/OK"

        Return sResult

    End Function

#End Region

End Class
