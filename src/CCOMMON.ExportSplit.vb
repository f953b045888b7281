' Builds a semicolon-separated text listing of the pieces of one DS unit, reading the dimensions
' from the O value store rather than from its arguments. DSEXPORTSPLIT picks one of two layouts.
' When the unit's SSP entry has a nonzero PosZ, it splits the unit into lower, upper and wheel or
' plate pieces according to the SE1 class. Otherwise it writes one enlarged line for the whole
' unit, followed by one line per product, compartment or AHA item found in its SE and OP lists.
' Each line starts with CRLF and carries a label, width, height, length, weight, a literal 0, the
' length default and a numbered tag. The width, height, Length and weight variables are reused
' from line to line, so each line prints whatever its branch last set them to, and FA_LeadTime
' returns 0.
Imports DrakeUI.Framework

Partial Friend Class CCOMMON
    #Region "PRITAVIK-CD-SOL-Talpe-Talvetix"

    ''' <summary>
    ''' Returns the built lines, or an empty string when any step throws. The command on oArg is set
    ''' before anything else, so it holds even when the rest fails.
    ''' </summary>
    Public Function DSEXPORTSPLIT(ByVal oArg As Object) As String
        Dim sRet As String

        oArg.Command = "/OK /END"

        ' Val parses the leading number of each item's text and yields 0 when there is none; the
        ' Double is then rounded into the Integer.
        Dim Id As Integer = Val(oArg.Item(1))
        Dim Width_Def As Integer = Val(oArg.Item(2))
        Dim Height_Def As Integer = Val(oArg.Item(3))
        Dim Length_Def As Integer = Val(oArg.Item(4))

        Dim width As Double
        Dim height As Double
        Dim Length As Double
        Dim weight As Double

        ' These DS.OUT readings are the unit's starting dimensions. The split branch keeps height
        ' for ALTS1 and Diff, and it reads width and length from the store again later because the
        ' variables get overwritten.
        height = O.GetValue("DS.OUT.Height")
        width = O.GetValue("DS.OUT.Width")
        Length = O.GetValue("DS.OUT.Length")

        weight = O.GetValue("DS.OUT.Weight")
        Dim se_Id = O.GetValue("DS.OUT.SeIDs").ToString.Replace(";", "-")

        Dim SeKzClass As String = CStr(O.GetValue("DS.SE1.OUT.ClassKz"))

        ' ListID gives the id of the SC entry under SE1 whose classkz is SSP. Zero is taken as no
        ' such entry, which sends the code to the whole-unit branch.
        Dim KzClass_Pritavik = O.ListID("DS.SE1.SC", "OUT.ClassKz", "SSP")

        Dim CountrysCT As Integer = O.GetValue("GD.CT.ID")
        Dim Frame_Base As Integer = O.GetValue("DS.OUT.bframe")
        CountrysCT = 1

        Dim W_Pritavik As Double = 0
        Dim PosY_Sol_Def As Double = 0
        Dim BooleanSol As Boolean = False
        Dim BooleanFurgo As Boolean = False
        Dim Furgo_Lim As Double = 0
        Dim Pallet As Boolean = False
        Dim Tetto1 As Integer = 0
        Dim Tetto2 As Integer = 0
        Dim FrameTypePlus As Integer = 0

        ' Log Acceleratore TALVETIX
        Dim sLog As New Text.StringBuilder

        Try

            ' Each ListTest result is compared with -1, which this code treats as a match of the
            ' text in the GD.AC list.
            Dim PosPack1 = O.ListTest("GD.AC", "OUT.textext", "PACK1")
            Dim PosPack2 = O.ListTest("GD.AC", "OUT.textext", "PACK2")
            Dim PosPack3 = O.ListTest("GD.AC", "OUT.textext", "PACK3")
            Dim PosPack4 = O.ListTest("GD.AC", "OUT.textext", "PACK4")
            Dim PosPack5 = O.ListTest("GD.AC", "OUT.textext", "PACK5")
            Dim PosPack6 = O.ListTest("GD.AC", "OUT.textext", "PACK6")
            Dim PosCamion = O.ListTest("GD.AC", "OUT.textext", "CAMION")
            Dim PosContainer = O.ListTest("GD.AC", "OUT.textext", "CONTAINER")

            ' The height limit follows the transport type: 2700 for CAMION and 2570 for CONTAINER.
            ' When both match, the container value wins because it is assigned last; when neither
            ' matches, the limit stays 0.
            If PosCamion = -1 Then Furgo_Lim = 2700
            If PosContainer = -1 Then Furgo_Lim = 2570
            ' A match on PACK3, PACK4 or PACK6 marks a pallet, which in the whole-unit branch adds
            ' 100 to both width and length.
            If PosPack3 = -1 Or PosPack4 = -1 Or PosPack6 = -1 Then Pallet = True

            ' ROOF and ROOFS matches later add 50 and 90 to the upper height or to the whole-unit
            ' height. Both can apply together, adding 140.
            Tetto1 = O.ListTest("GD.AC", "OUT.cgrp", "ROOF")
            Tetto2 = O.ListTest("GD.AC", "OUT.cgrp", "ROOFS")

            ' IFRAME BASE ********************************************************************************************************************************************
            If Frame_Base > 0 Then FrameTypePlus = FA_I_BFRAMETYPE("A", Frame_Base)

            ' Compressore **********************************************************************************************************************************************
            If KzClass_Pritavik <> 0 Then
                ' The SC id is spliced into the key, so id 4 reads SC4.INP.PosZ. Only a nonzero
                ' position enables the split.
                PosY_Sol_Def = O.GetValue("SC" & KzClass_Pritavik & ".INP.PosZ")
                If PosY_Sol_Def <> 0 Then
                    BooleanSol = True
                End If
            End If

            Dim sLog2 As String

            ' Split branch. Only the classes RTC, RTCF, PTD and PTDF write lines here; with any
            ' other SE1 class the log stays empty and the function returns an empty string.
            If BooleanSol = True Then
                Dim DS_RUOTA_SPLIT As Integer = 0 ' Numero di DS Spittati con Ruota
                Dim CONTA_RUOTA As Integer = 0
                Dim DS_RUOTA As Integer = 0 ' Condizione Ruota
                Dim PosSol As Double = 0 ' Posizioni Default in y DS
                Dim ALTS1 As Double = 0
                Dim PosSOp As Double = 0
                Dim PosSsot As Double = 0
                Dim Diff As Double = 0
                Dim NumeroDS1 As Integer = 0
                Dim NumeroDS2 As Integer = 0
                Dim CONTA_PTU As Integer = 0
                Dim CONTA_PTU_NUM As Integer = 1


                ' RTC and RTCF write either one combined lower-and-wheel line or separate wheel
                ' and lower lines, then always an upper line. The lines are numbered Rot E1, E2
                ' and so on.
                If SeKzClass = "RTC" Or SeKzClass = "RTCF" Then
                    NumeroDS1 = O.GetValue("DS.SE1.CO1.OUT.height")
                    DS_RUOTA = O.GetValue("DS.SE1.CO1.OUT.rotsplit")
                    W_Pritavik = O.GetValue("DS.SE1.CO1.OUT.Weight")

                    ' PosSol is the split height: PosZ plus a fixed 57 plus the frame allowance,
                    ' and ALTS1 is what remains above it. The unit weight minus the component
                    ' weight is shared equally between the lower and upper parts. Example: height
                    ' 1500, PosZ 800 and no frame give PosSol 857 and ALTS1 643, and weight 300
                    ' with a component of 100 gives 100 to each part.
                    PosSol = PosY_Sol_Def + 57 + FrameTypePlus
                    ALTS1 = height - PosSol
                    PosSsot = (weight - W_Pritavik) / 2
                    PosSOp = (weight - W_Pritavik) / 2
                    If Tetto1 = -1 Then ALTS1 = ALTS1 + 50
                    If Tetto2 = -1 Then ALTS1 = ALTS1 + 90

                    ' Diff is the full height, plus half the height the component leaves over,
                    ' plus the frame allowance. With height 1500 and a component height of 700 it
                    ' is 400 + 0 + 1500 = 1900. That is below the truck limit of 2700, so one
                    ' Sotto+Ruota line of height 1900 and weight 100 + 100 = 200 is written, with
                    ' Sopra following as E2.
                    Diff = (height - NumeroDS1) / 2 + FrameTypePlus + height

                    ' With no CAMION or CONTAINER match the limit is 0, so any positive Diff takes
                    ' the Else path and writes three lines.
                    If Diff < Furgo_Lim Then
                        DS_RUOTA_SPLIT = DS_RUOTA_SPLIT + 1
                        width = width           ' Diventa Larghezza
                        height = Diff       ' Diventa Profondità
                        Length = Length          ' Diventa altezza
                        weight = PosSsot + W_Pritavik

                        sLog.Append(vbCrLf)
                        sLog.Append("Sotto+Ruota")
                        sLog.Append(";" & Str(width))
                        sLog.Append(";" & Str(height))
                        sLog.Append(";" & Str(Length))
                        sLog.Append(";" & Str(weight))
                        sLog.Append(";" & "0")
                        sLog.Append(";" & Str(Length_Def))
                        sLog.Append(";Rot E" & DS_RUOTA_SPLIT)

                    Else
                        DS_RUOTA_SPLIT = DS_RUOTA_SPLIT + 1
                        width = NumeroDS1
                        Length = 400
                        ' The Integer rotsplit is compared with the string "2" after value
                        ' conversion. A value of 2 halves the wheel height and weight, and any
                        ' other value keeps them whole; the wheel line uses the component height
                        ' as its width and a fixed length of 400.
                        If DS_RUOTA = "2" Then
                            height = NumeroDS1 / 2
                            weight = W_Pritavik / 2
                        Else
                            height = NumeroDS1
                            weight = W_Pritavik

                        End If

                        sLog.Append(vbCrLf)
                        sLog.Append("Ruota")
                        sLog.Append(";" & Str(width))
                        sLog.Append(";" & Str(height))
                        sLog.Append(";" & Str(Length))
                        sLog.Append(";" & Str(weight))
                        sLog.Append(";" & "0")
                        sLog.Append(";" & Str(Length_Def))
                        sLog.Append(";Rot E" & DS_RUOTA_SPLIT)

                        DS_RUOTA_SPLIT = DS_RUOTA_SPLIT + 1
                        ' Width and length are read from the store again because the wheel line
                        ' overwrote them, and the Sopra line below relies on these restored
                        ' values.
                        width = O.GetValue("DS.OUT.Width")
                        height = PosSol
                        Length = O.GetValue("DS.OUT.Length")
                        weight = PosSsot

                        sLog.Append(vbCrLf)
                        sLog.Append("Sotto")
                        sLog.Append(";" & Str(width))
                        sLog.Append(";" & Str(height))
                        sLog.Append(";" & Str(Length))
                        sLog.Append(";" & Str(weight))
                        sLog.Append(";" & "0")
                        sLog.Append(";" & Str(Length_Def))
                        sLog.Append(";Rot E" & DS_RUOTA_SPLIT)

                    End If

                    ' Upper line for both RTC paths. Its width and length are the unit's own:
                    ' unchanged on the combined path and restored on the three-line path. Its
                    ' height is ALTS1 with the roof additions.
                    DS_RUOTA_SPLIT = DS_RUOTA_SPLIT + 1
                    width = width
                    height = ALTS1
                    Length = Length
                    weight = PosSOp

                    sLog.Append(vbCrLf)
                    sLog.Append("Sopra")
                    sLog.Append(";" & Str(width))
                    sLog.Append(";" & Str(height))
                    sLog.Append(";" & Str(Length))
                    sLog.Append(";" & Str(weight))
                    sLog.Append(";" & "0")
                    sLog.Append(";" & Str(Length_Def))
                    sLog.Append(";Rot E" & DS_RUOTA_SPLIT)

                End If

                ' PTU 1 ************************************************************************************************************************************************
                If SeKzClass = "PTD" Or SeKzClass = "PTDF" Then
                    ' PTD and PTDF use ptuk as the plate height and length and ptul as the plate
                    ' width. PosSol, ALTS1 and the weight shares are computed the same way as for
                    ' RTC.
                    NumeroDS1 = O.GetValue("DS.SE1.CO1.OUT.ptuk")
                    W_Pritavik = O.GetValue("DS.SE1.CO1.OUT.Weight")
                    NumeroDS2 = O.GetValue("DS.SE1.CO1.OUT.ptul")
                    PosSol = PosY_Sol_Def + 57 + FrameTypePlus
                    ALTS1 = height - PosSol
                    PosSsot = (weight - W_Pritavik) / 2
                    PosSOp = (weight - W_Pritavik) / 2
                    If Tetto1 = -1 Then ALTS1 = ALTS1 + 50
                    If Tetto2 = -1 Then ALTS1 = ALTS1 + 90

                    ' A plate taller than 1420 on a unit wider than 2400 is written as two sets,
                    ' and both conditions must hold. Example: width 2500 and ptuk 1500 give two
                    ' sets, each with lower and upper width 1250 and half the weights, tagged Rec
                    ' E1 to E6.
                    If NumeroDS1 > 1420 And width > 2400 Then CONTA_PTU_NUM = 2

                    ' Each pass writes Sotto, Sopra and Piastra in that order. Sopra takes Length
                    ' from the Sotto line just before it, and the next pass's Sotto resets Length
                    ' after Piastra changed it to ptuk.
                    For CONTA_PTU = 1 To CONTA_PTU_NUM
                        DS_RUOTA_SPLIT = DS_RUOTA_SPLIT + 1
                        width = O.GetValue("DS.OUT.Width") / CONTA_PTU_NUM
                        height = PosSol
                        Length = O.GetValue("DS.OUT.Length")
                        weight = PosSsot / CONTA_PTU_NUM

                        sLog.Append(vbCrLf)
                        sLog.Append("Sotto" & CONTA_PTU)
                        sLog.Append(";" & Str(width))
                        sLog.Append(";" & Str(height))
                        sLog.Append(";" & Str(Length))
                        sLog.Append(";" & Str(weight))
                        sLog.Append(";" & "0")
                        sLog.Append(";" & Str(Length_Def))
                        sLog.Append(";Rec E" & DS_RUOTA_SPLIT)

                        DS_RUOTA_SPLIT = DS_RUOTA_SPLIT + 1
                        width = O.GetValue("DS.OUT.Width") / CONTA_PTU_NUM
                        height = ALTS1
                        Length = Length
                        weight = PosSOp / CONTA_PTU_NUM

                        sLog.Append(vbCrLf)
                        sLog.Append("Sopra" & CONTA_PTU)
                        sLog.Append(";" & Str(width))
                        sLog.Append(";" & Str(height))
                        sLog.Append(";" & Str(Length))
                        sLog.Append(";" & Str(weight))
                        sLog.Append(";" & "0")
                        sLog.Append(";" & Str(Length_Def))
                        sLog.Append(";Rec E" & DS_RUOTA_SPLIT)

                        DS_RUOTA_SPLIT = DS_RUOTA_SPLIT + 1
                        width = NumeroDS2 / CONTA_PTU_NUM
                        height = NumeroDS1
                        Length = NumeroDS1
                        weight = W_Pritavik / CONTA_PTU_NUM

                        sLog.Append(vbCrLf)
                        sLog.Append("Piastra" & CONTA_PTU)
                        sLog.Append(";" & Str(width))
                        sLog.Append(";" & Str(height))
                        sLog.Append(";" & Str(Length))
                        sLog.Append(";" & Str(weight))
                        sLog.Append(";" & "0")
                        sLog.Append(";" & Str(Length_Def))
                        sLog.Append(";Rec E" & DS_RUOTA_SPLIT)
                    Next

                End If


            Else
                ' BooleanSol = False *********************************************************************************************

                Dim CONTA_PROD As Integer = 0

                ' Whole-unit branch. The frame allowance is added only when positive, the roofs
                ' add 50 and 90, a pallet adds 100 to width and length, and 120 is always added to
                ' the height. Example: height 2000 with ROOF and no frame gives 2050, then 2170.
                If FrameTypePlus > 0 Then height = height + FrameTypePlus
                If Tetto1 = -1 Then height = height + 50
                If Tetto2 = -1 Then height = height + 90
                If Pallet = True Then
                    width = width + 100
                    Length = Length + 100
                End If

                height = height + 120

                ' The unit line has an empty label and ends with DS followed by the Id from the
                ' first argument.
                sLog.Append(vbCrLf)
                sLog.Append("")
                sLog.Append(";" & Str(width))
                sLog.Append(";" & Str(height))
                sLog.Append(";" & Str(Length))
                sLog.Append(";" & Str(weight))
                sLog.Append(";" & "0")
                sLog.Append(";" & Str(Length_Def))
                sLog.Append(";DS " & Id)


                ' Produzione **********************************************************************************************

                Dim ElencoSE As String = CStr(O.GetValue("DS.SE"))

                Dim ListaSE() As String = Nothing ' Array dinamico

                Dim VANOT As String = String.Empty
                Dim KzClassSe As String = String.Empty
                Dim ProdCT As String = String.Empty
                Dim PosizionaSE As String = String.Empty

                Dim OpArray() As String = Nothing
                Dim OpSc As Integer = 0
                Dim CONTA_OpArray As Integer = 0

                Dim PosizioneDs As Integer = 0


                If ElencoSE.Length > 0 Then

                    ' The SE list is comma-separated, and each entry is assigned to the Integer
                    ' conta_se, so a non-numeric entry fails conversion and ends in the Catch with
                    ' an empty result. CONTA_PROD numbers every QE, PROD, VT and Lupo line across
                    ' all SEs in one sequence.
                    ListaSE = StringEx.Split(ElencoSE, ",", False)

                    Dim MSR_SE As Integer = 0
                    Dim PosMSR_SE As Integer = 0

                    Dim conta_se As Integer = 0

                    For Each conta_se In ListaSE

                        ProdCT = CStr(O.GetValue("SE" & conta_se & ".OUT.classkz"))
                        KzClassSe = CStr(O.GetValue("SE" & conta_se & ".CAD.xvtstore")) ' VANO CAD
                        PosizionaSE = CStr(O.GetValue("SE" & conta_se & ".OP"))

                        ' When MSR is active and the macro returns 0, a QE line of question-mark
                        ' placeholders is written in this SE's pass. The key and the macro text
                        ' are the same in every pass.
                        MSR_SE = O.GetValue("GD.MSR.active")

                        If MSR_SE = 1 Then
                            PosMSR_SE = O.ExecuteString("{M:FA_MSR_CercaO;Id8opz-0;0}")

                            If PosMSR_SE = 0 Then
                                CONTA_PROD = CONTA_PROD + 1

                                sLog.Append(vbCrLf)
                                sLog.Append("QE")
                                sLog.Append(";" & "?")
                                sLog.Append(";" & "?")
                                sLog.Append(";" & "?")
                                sLog.Append(";" & "?")
                                sLog.Append(";" & "0")
                                sLog.Append(";" & Str(Length_Def))
                                sLog.Append(";QE E" & CONTA_PROD)

                            End If
                        End If

                        ' Only DB products whose CO1 input type is "0" and whose code is non-empty
                        ' reach a PROD line. The code keeps the text before its first hyphen,
                        ' trimmed, so "UE025-X" becomes "UE025".
                        If ProdCT = "DB" Then

                            VANOT = CStr(O.GetValue("SE" & conta_se & ".CO1.INP.Type"))

                            If VANOT = "0" Then

                                VANOT = CStr(O.GetValue("SE" & conta_se & ".CO1.OUT.code"))
                                If VANOT.Length > 0 Then
                                    VANOT = StringEx.Split(VANOT, "-", False)(0).Trim
                                    Dim VALORE_FAB As Integer = 0

                                    VALORE_FAB = O.GetValue("SE" & conta_se & ".CO1.OUT.FAB.fabid")

                                    ' The fab id picks the lookup: 102 matches the first five
                                    ' characters of the code and 76 matches the whole code. Each
                                    ' match sets a fixed width, height, length and weight.
                                    Select Case VALORE_FAB
                                        Case 102

                                            ' A code shorter than five characters matches none of
                                            ' these.
                                            Select Case Left(VANOT, 5)

                                                Case "UE001", "UE003", "UE005", "UE008", "UE009", "UE010", "UE015", "UE018" ' Prodotto 1
                                                    width = 275
                                                    height = 712
                                                    Length = 365
                                                    weight = 22
                                                Case "UE025", "UE035", "UE045" ' Prodotto 2
                                                    width = 375
                                                    height = 815
                                                    Length = 545
                                                    weight = 39
                                                Case "UE065" ' Prodotto 3
                                                    width = 465
                                                    height = 890
                                                    Length = 635
                                                    weight = 51
                                                Case "UE090" ' Prodotto 4
                                                    width = 465
                                                    height = 890
                                                    Length = 1150
                                                    weight = 77
                                                Case "UE130" ' Prodotto 5
                                                    width = 465
                                                    height = 890
                                                    Length = 1150
                                                    weight = 81

                                            End Select

                                        Case 76

                                            Select Case VANOT
                                                Case "400ES3MN", "400ES6MN", "400ES6N" ' Prodotto 1
                                                    width = 240
                                                    height = 525
                                                    Length = 430
                                                    weight = 22
                                                Case "400ES12N" ' Prodotto 2
                                                    width = 240
                                                    height = 625
                                                    Length = 430
                                                    weight = 30
                                                Case "400ES24N" ' Prodotto 3
                                                    width = 290
                                                    height = 710
                                                    Length = 430
                                                    weight = 37
                                                Case "400ES488N" ' Prodotto 4
                                                    width = 275
                                                    height = 710
                                                    Length = 630
                                                    weight = 40
                                                Case "400ES100N" ' Prodotto 5
                                                    width = 670
                                                    height = 730
                                                    Length = 525
                                                    weight = 50

                                            End Select


                                    End Select

                                    ' The PROD line is written even when no table entry matched,
                                    ' including for any other fab id. In that case it repeats the
                                    ' dimensions left by the previous line.
                                    CONTA_PROD = CONTA_PROD + 1

                                    sLog.Append(vbCrLf)
                                    sLog.Append("PROD")
                                    sLog.Append(";" & Str(width))
                                    sLog.Append(";" & Str(height))
                                    sLog.Append(";" & Str(Length))
                                    sLog.Append(";" & Str(weight))
                                    sLog.Append(";" & "0")
                                    sLog.Append(";" & Str(Length_Def))
                                    sLog.Append(";Prod E" & CONTA_PROD)

                                End If
                            End If

                        End If

                        ' Blank and "?" compartment texts are skipped before splitting. The VT
                        ' line's weight field is the fixed value 99, not a stored weight.
                        If KzClassSe.Length > 0 AndAlso KzClassSe.Trim <> "?" AndAlso StringEx.Split(KzClassSe, "x", False).Length > 2 Then
                            CONTA_PROD = CONTA_PROD + 1
                            ' xvtstore is read as "LxWxH": the first field is length, the second
                            ' width and the third height. For example, "600x400x300" gives width
                            ' 400, height 300 and length 600. With fewer than three fields no VT
                            ' line is written.
                            width = StringEx.Split(KzClassSe, "x", False)(1)
                            height = StringEx.Split(KzClassSe, "x", False)(2)
                            Length = StringEx.Split(KzClassSe, "x", False)(0)

                            sLog.Append(vbCrLf)
                            sLog.Append("VT")
                            sLog.Append(";" & Str(width))
                            sLog.Append(";" & Str(height))
                            sLog.Append(";" & Str(Length))
                            sLog.Append(";" & Str(99))
                            sLog.Append(";" & "0")
                            sLog.Append(";" & Str(Length_Def))
                            sLog.Append(";VanoT E" & CONTA_PROD)

                        End If

                        ' The SE's OP text is a comma-separated list of OP ids, with "?" meaning
                        ' none. For each id, the SC child whose classkz is AHA gives a Lupo line,
                        ' and the id is skipped when ListID returns 0.
                        If PosizionaSE.Length > 0 AndAlso PosizionaSE.Trim <> "?" Then
                            OpArray = StringEx.Split(PosizionaSE, ",", False)

                            For CONTA_OpArray = 0 To OpArray.Count - 1
                                OpSc = O.ListID("OP" & OpArray(CONTA_OpArray) & ".SC", "OUT.classkz", "AHA")
                                If OpSc > 0 Then

                                    CONTA_PROD = CONTA_PROD + 1

                                    ' The axes are remapped: the SC depth becomes the width and
                                    ' the SC width becomes the length. For example, depth 300,
                                    ' height 500 and width 800 print as 300, 500, 800 in width,
                                    ' height, length order. Weight is again written as 99.
                                    width = O.GetValue("SC" & OpSc & ".OUT.depth")
                                    height = O.GetValue("SC" & OpSc & ".OUT.height")
                                    Length = O.GetValue("SC" & OpSc & ".OUT.width")

                                    sLog.Append(vbCrLf)
                                    sLog.Append("Lupo")
                                    sLog.Append(";" & Str(width))
                                    sLog.Append(";" & Str(height))
                                    sLog.Append(";" & Str(Length))
                                    sLog.Append(";" & Str(99))
                                    sLog.Append(";" & "0")
                                    sLog.Append(";" & Str(Length_Def))
                                    sLog.Append(";Lupo E" & CONTA_PROD)


                                End If
                            Next
                        End If
                    Next
                End If

            End If


            sLog2 = sLog.ToString
            ' Str writes non-negative numbers with a leading space and always uses a period for
            ' decimals, so a field reads "; 275". The text starts with a CRLF because each line is
            ' prefixed, not terminated.
            sRet = sLog.ToString

        Catch ex As Exception

            ' Any exception from a lookup, conversion or split discards all the lines built so
            ' far.
            sRet = ""

        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' Ignores its argument and always returns 0 as an Object.
    ''' </summary>
    Public Function FA_LeadTime(ByVal oArg As Object)
        Return 0
    End Function
#End Region

End Class
