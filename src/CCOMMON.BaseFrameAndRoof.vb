' Derives base-frame type, material and height, hood sizing, modular measures, extra-section
' counts and roof weight or price, reading every input through path strings passed to O.GetValue,
' O.ListID and O.ExecuteString. The functions that take oArg read their inputs from oArg.Item(1),
' Item(2) and onward, return the result and set oArg.Command, normally to "/OK". FA_BFRAMETYPE
' delegates to FA_I_BFRAMETYPE and reports "/ERRORE" when the result is empty. Both roof functions
' get a per-unit value and a price for one material from FA_MATID and FA_I_MATPR, each called with
' 10. No state is kept between calls.
Imports airCalcMacroWrapper
Imports DrakeUI.Framework


Partial Friend Class CCOMMON

#Region "Variabili MODIFICA QUI"

#End Region

    ''' <summary>
    ''' Picks the BFRAMEB accessory when dPiano is 2, otherwise BFRAMEC, and returns its material id
    ''' ("M"), texture code ("T") or height ("A"), each as a string. If no accessory is found,
    ''' nothing is read, so "M" and "A" give "0" and "T" gives "".
    ''' </summary>
    Function FA_I_BFRAMETYPE(sRitorno As String, Optional dPiano As Integer = 0) As Object
        Dim p As String = ""
        Dim v As Integer = 0
        Dim by As Integer = 0
        Dim cf As Integer = 0
        Dim ct As Double = 0
        Dim cq As String = String.Empty
        Dim cr As Integer = 0
        Dim cs As Integer = 0
        Dim cw As Integer = 0
        Dim cx As Double = 0
        Dim fa As Integer = 0
        Dim fb As Integer = 0
        Dim fc As Integer = 0
        ' fd is cleared when the current section holds an SSP component, and fe is set when
        ' BFRAMEB is listed in the cgrp column; the height bump below needs fd True and fe False.
        Dim fd As Boolean = True
        Dim fe As Boolean = False
        Dim ff As Integer = 0
        Try


            If dPiano = 2 Then
                by = O.ListID("GD.AC", "OUT.zgrp", "BFRAMEB")
            Else
                by = O.ListID("GD.AC", "OUT.zgrp", "BFRAMEC")
            End If

            If by > 0 Then

                p = O.GetValue("AC" & by & ".OUT.textext")
                v = O.GetValue("AC" & by & ".OUT.matid")
                cx = O.GetValue("AC" & by & ".SC1.INP.height")


                ' A plane-2 frame with no material of its own borrows the material of the BFRAMEC
                ' accessory.
                If v = 0 And dPiano = 2 Then
                    cf = O.ListID("GD.AC", "OUT.zgrp", "BFRAMEC")
                    v = O.GetValue("AC" & cf & ".OUT.matid")
                End If
                ct = O.GetValue("DS.OUT.height")
                cq = O.GetValue("DS.OUT.seids")


                cw = O.GetValue("GD.DES.fmode")

                ' The height and texture adjustment runs only when fmode is 3 and seids contains
                ' one of the listed codes.
                If cw = 3 Then
                    If cq.Contains("PTD") Or cq.Contains("PTDF") Or cq.Contains("RTC") Or cq.Contains("RTCF") Then
                        cr = O.ExecuteString("{MI:DSCOUNT}")
                        cs = O.ExecuteString("{MI:DSBOTTOMCOUNT}")
                        ' The adjustment applies only when fewer sections count as bottom than in
                        ' total.
                        If cs < cr Then
                            ff = O.GetValue("DS.SE")
                            fb = O.ExecuteString("{MI:LISTTEST;SE" & ff & ".SC;OUT.classkz;SSP}")


                            If fb = 1 Then
                                fd = False
                            End If
                            fa = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;BFRAMEB}")
                            If fa = 1 Then
                                fe = True
                            End If

                            ' For example, height 120 with texture "Z120" becomes 164 and "Z164".
                            ' A code not listed keeps its text but still gains the 44.
                            If fd = True And fe = False Then
                                cx = cx + 44
                                Select Case p
                                    Case "Z120"
                                        p = "Z164"
                                    Case "Z164"
                                        p = "Z208"
                                    Case "Z300"
                                        p = "Z344"
                                End Select
                            End If
                        End If
                    Else


                    End If
                End If


            End If
        Catch ex As Exception
            ' Any exception replaces whatever was read with the fixed fallback material 1, texture
            ' "Z120" and height 120.
            v = 1
            p = "Z120"
            cx = 120
        End Try

        ' An sRitorno other than M, T or A leaves the result at "".
        FA_I_BFRAMETYPE = ""
        Select Case sRitorno
            Case "M"
                FA_I_BFRAMETYPE = O.ToStr(v)
            Case "T"
                FA_I_BFRAMETYPE = p
            Case "A"
                FA_I_BFRAMETYPE = O.ToStr(cx)
        End Select



    End Function

    '--------------------------------------------------------------------
    Function FA_MatZoccolo(oArg As Object)

        Dim BBFRAMETYPE As String
        Dim MAB As String

        ' ZNP takes the material from Item(2), or "RAL9003" when Item(2) is Nothing or empty. Any
        ' other frame type is returned as the material itself.
        BBFRAMETYPE = oArg.Item(1)
        MAB = oArg.Item(2)
        If BBFRAMETYPE = "ZNP" Then
            If MAB IsNot Nothing AndAlso MAB.Length > 0 Then
                FA_MatZoccolo = MAB
            Else
                FA_MatZoccolo = "RAL9003"
            End If
        Else
            FA_MatZoccolo = BBFRAMETYPE
        End If

    End Function

    'FA_BFRAMETYPE
    '-------------------------------------------------------------------------------
    Function FA_BFRAMETYPE(oArg As Object) As Object

        Dim BFRAMETYPE As String

        Dim val As Integer
        Dim rit As Object
        BFRAMETYPE = oArg.Item(1)
        val = 1
        ' Any non-Nothing Item(2) selects plane 2 (the BFRAMEB lookup), whatever its value.
        If oArg.item(2) IsNot Nothing Then val = 2
        rit = FA_I_BFRAMETYPE(BFRAMETYPE, val)
        ' An empty result, such as "T" when no frame accessory exists or an unknown code, is
        ' reported as "/ERRORE".
        If rit = "" Then
            oArg.Command = ("/ERRORE")
        Else
            oArg.Command = ("/OK")
        End If
        Return rit

    End Function

    'FA_HOODLENGHT
    '-------------------------------------------------------------------------------
    Function FA_HOODLENGHT(oArg As Object)

        Dim PD As Double
        Dim DL As Double
        Dim ST As String
        Dim inn As Double = 0
        Dim nPiani As Integer = 0
        Dim PinPiano As Integer = 0
        Dim RESTO As Integer = 0

        PD = oArg.item(1)
        DL = oArg.item(2)
        ST = oArg.item(3)
        ' PD plus 30 is split into DL-sized pieces. For example, PD 610 and DL 320 give 640/320,
        ' so 2 pieces with remainder 0. PD 700 gives 730/320, truncated to 2, with RESTO 90.
        nPiani = Math.Truncate((PD + 30) / DL)

        RESTO = PD + 30 - (DL * nPiani)
        ' nPiani is forced to 1 only after RESTO is computed, so RESTO still reflects zero pieces.
        If nPiani = 0 Then nPiani = 1
        PinPiano = nPiani - 1

        ' With DL 320 and a remainder, the length is capped at 320 (the PD 700 case). Otherwise it
        ' is PD over the pieces, e.g. Fix(610/2) = 305. Any other DL leaves inn at 0.
        Select Case DL
            Case 320
                If RESTO > 0 Then
                    inn = 320
                Else
                    inn = Fix(PD / nPiani)
                End If
            Case 640
                inn = Fix(PD / nPiani)
            Case 930
                inn = Fix(PD / nPiani)
        End Select
        ' "N" returns the piece count minus one, "M" the piece length, and anything else 0.
        ' Command is "/OK" in every case.
        Select Case ST
            Case "N"
                FA_HOODLENGHT = PinPiano
            Case "M"
                FA_HOODLENGHT = inn
            Case Else
                FA_HOODLENGHT = 0
        End Select

        oArg.Command = ("/OK")

    End Function

    '-------------------------------------------------------------------------------
    Function FA_Trasportabile(oArg As Object)

        Dim rs As Object = 0

        ' Returns 0 and "/OK" regardless of oArg's contents.
        oArg.Command = ("/OK")
        Return rs

    End Function

    '-------------------------------------------------------------------------------
    Function FA_SezioniExtra(oArg As Object)

        Dim mSE As Object
        Dim mslt As Object
        Dim mSE1 As String()

        Dim isse As Integer
        Dim issl As Integer

        Dim cmTXT As String = String.Empty
        Dim cmN1 As String = String.Empty
        Dim cmCONTA As Integer = 0
        Dim cmSezNumeriche As Integer
        ' UN1.SE is a comma list of section ids, and each SE<id>.SC is a comma list of component
        ' ids. The result counts components whose trimmed, upper-cased classkz is "SSP".
        mSE = O.GetValue("UN1.SE")
        mslt = mSE.Split(",")

        cmSezNumeriche = (mslt.length - 1)

        For isse = 0 To cmSezNumeriche

            cmTXT = O.GetValue("SE" & mslt(isse) & ".SC")
            If cmTXT.Trim.Length > 0 Then

                mSE1 = cmTXT.Split(",")

                For issl = 0 To mSE1.Length - 1

                    cmTXT = O.GetValue("SC" & mSE1(issl) & ".OUT.classkz")
                    If cmTXT.Trim.ToUpper = "SSP" Then
                        cmCONTA = cmCONTA + 1
                    End If
                Next
            End If
        Next
        FA_SezioniExtra = cmCONTA

        ' oArg may be Nothing, so the function can also be called just for its count.
        If oArg IsNot Nothing Then

            oArg.Command = ("/OK")
        End If

    End Function

    '-------------------------------------------------------------------------------
    Function FA_MisuraModulare(oArg As Object)

        Dim PD As Object
        PD = oArg.item(1)

        FA_MisuraModulare = 0

        ' Returns PD minus whichever offset (94, 62 or 30) leaves a multiple of 160, else 0. For
        ' example, PD 350 gives 320 through the 30 offset. The offsets differ by 32 or 64, so at
        ' most one test can match.
        If ((PD - 94) Mod 160) = 0 Then FA_MisuraModulare = PD - 94
        If ((PD - 62) Mod 160) = 0 Then FA_MisuraModulare = PD - 62
        If ((PD - 30) Mod 160) = 0 Then FA_MisuraModulare = PD - 30

        oArg.Command = ("/OK")

    End Function

    'FA_ROOFDATA
    '--------------------------------------------------------------------
    Function FA_ROOFDATA(oArg As Object)
        Dim dCscID As Integer
        Dim dPrice As Double
        Dim dweight As Double
        Dim ZBFRAMETYPE As String
        Dim MatID As Integer
        Dim stmp As Double

        Dim lngth As Integer
        Dim wdth As Integer
        Dim ist As Integer

        FA_ROOFDATA = ""
        ZBFRAMETYPE = oArg.Item(1)
        dCscID = 0
        MatID = 0

        dPrice = 0
        stmp = 0


        ' The weight quantity defaults to RoofQ. When BFRAMEB is listed in cgrp it becomes
        ' length/1000 + width/1000, e.g. 2000 and 800 give 2.8.
        dweight = O.GetValue("DS.OUT.RoofQ")
        dCscID = O.ListID("GD.AC", "OUT.code", "ROOF")

        'inserimento gestione tettuccio elettrico linea B

        ist = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;BFRAMEB}")
        If ist = 1 Then
            lngth = O.GetValue("DS.OUT.length")
            wdth = O.GetValue("DS.OUT.width")
            dweight = (lngth / 1000) + (wdth / 1000)
        End If

        If dCscID > 0 Then
            MatID = O.GetValue("AC" & dCscID & ".OUT.matid")
            ' Without a ROOF accessory, stmp and dPrice stay 0, so "PESO" and "PREZZO" both return
            ' 0.
            stmp = FA_MATID(MatID, 10)
            dPrice = FA_I_MATPR(MatID, 10)
        End If

        Select Case ZBFRAMETYPE
            Case "PESO"

                FA_ROOFDATA = O.ToRound((dweight * stmp), 2, 0.5)
            Case "PREZZO"

                ' Price is quantity times stmp times unit price, raised by a factor of 1.1 and
                ' rounded to 2 decimals.
                FA_ROOFDATA = O.ToRound((dweight * stmp * dPrice * 1.1), 2, 0.5)
            Case "MATE"
                FA_ROOFDATA = O.ToStr(MatID)
        End Select
        oArg.Command = ("/OK")

    End Function

    'FA_ROOFDATAV
    '--------------------------------------------------------------------
    Function FA_ROOFDATAV(oArg As Object)
        Dim dCscID As Integer
        Dim dPrice As Double
        Dim dweight As Double
        Dim ZBFRAMETYPE As String
        Dim MatID As Integer
        Dim stmp As Double

        Dim lngth As Double
        Dim wdth As Double

        FA_ROOFDATAV = ""
        ZBFRAMETYPE = oArg.Item(1)
        dCscID = 0
        MatID = 0

        dPrice = 0
        stmp = 0


        dweight = O.GetValue("DS.OUT.RoofQ")
        dCscID = O.ListID("GD.AC", "OUT.code", "ROOFS")

        lngth = O.GetValue("DS.OUT.length")
        wdth = O.GetValue("DS.OUT.width")

        If dCscID > 0 Then
            MatID = O.GetValue("AC" & dCscID & ".OUT.matid")
            stmp = FA_MATID(MatID, 10)
            dPrice = FA_I_MATPR(MatID, 10)
        End If

        ' The ROOFS material's per-unit value is raised by 20% before it is applied to every
        ' piece.
        stmp = stmp * 1.2

        Dim length As Double = 0.0
        Dim width As Double = 0.0
        Dim prz As Double = 0.0
        Dim ps As Double = 0.0
        Dim pe As Double = 0.0
        Dim OS As Double = 0.0

        ' Six pieces follow, each area in square metres (mm/1000 times mm/1000) times stmp. Each
        ' adds to the weight ps and, multiplied by dPrice, to the price prz. For example, length
        ' 2000 gives 2.0 × 0.102 for this first piece.
        length = lngth
        width = 102
        OS = length / 1000 * width / 1000 * stmp
        pe = dPrice * OS
        prz += pe
        ps += OS

        length = lngth
        width = 89
        OS = length / 1000 * width / 1000 * stmp
        pe = dPrice * OS
        prz += pe
        ps += OS

        length = lngth
        width = 97
        OS = length / 1000 * width / 1000 * stmp
        pe = dPrice * OS
        prz += pe
        ps += OS

        length = wdth + 49
        width = 56
        OS = length / 1000 * width / 1000 * stmp
        pe = dPrice * OS
        prz += pe
        ps += OS

        length = wdth - 14
        width = 100
        OS = length / 1000 * width / 1000 * stmp
        pe = dPrice * OS
        prz += pe
        ps += OS

        length = lngth + 128
        width = wdth + 143
        OS = length / 1000 * width / 1000 * stmp
        pe = dPrice * OS
        prz += pe
        ps += OS

        ' Adds a fixed 10 per 610 mm of length to the price only, not the weight, e.g. 20 for
        ' length 1220.
        Dim len2 As Double = lngth / 610
        pe = 10.0
        prz += pe * len2

        ' "PESO" returns the summed weight, "PREZZO" the summed price, "MATE" the material id, and
        ' any other code "".
        Select Case ZBFRAMETYPE
            Case "PESO"

                FA_ROOFDATAV = O.ToRound((ps), 2, 0.5)
            Case "PREZZO"

                FA_ROOFDATAV = O.ToRound((prz), 2, 0.5)
            Case "MATE"
                FA_ROOFDATAV = O.ToStr(MatID)
        End Select
        oArg.Command = ("/OK")

    End Function

End Class
