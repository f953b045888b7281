' Computes prices, times, weights and component counts for several build options of a unit, each
' function reading its inputs by key through O.GetValue and choosing its output from the selector
' in oArg.Item(1) (or Item(2) as well). Material figures come from i_MATID, FA_MATID, FA_I_MATPR
' and i_MATKG, and results are rounded through O.ToRound. Every function sets oArg.Command to
' "/OK" before returning, whatever the selector. The functions share no state of their own beyond
' the O object, so they can be called in any order.
Partial Friend Class CCOMMON

    '''''''''''''''''''''''''''''''''''''
    '1   SILENZIATORE
    'CO.OUT.klen            lunghezza cappa
    'CO.OUT.kheight         altezza cappa
    'CO.OUT.kdm1            larghezza cappa
    'CO.OUT.kqta1           altezza cassetto
    'SE.OUT.IntWidth        Larghezza interna
    'SE.OUT.IntHeight       Altezza interna
    'CO.INP.sdtyp           Materiale SX
    '''''''''''''''''''''''''''''''''''''
    Public Function FA_Silenziatore(ByVal oArg As Object) As Object
        Dim oRet As Object

        Dim kLen As Object
        Dim kHeight As Object
        Dim kdm1 As Object
        Dim kqta1 As Object
        ' riepiloghina keeps the original kqta1 as an integer, so later base-plate and time
        ' formulas still see it after kqta1 is zeroed for sdtyp 10.
        Dim riepiloghina As Integer
        Dim IntHeight As Object
        Dim kCorrettoreRC As Double
        kLen = O.GetValue("CO.OUT.klen")
        kHeight = O.GetValue("CO.OUT.kheight")
        kdm1 = O.GetValue("CO.OUT.kdm1")
        'camera di miscelazione
        kqta1 = O.GetValue("CO.OUT.kqta1")
        riepiloghina = 0
        IntHeight = O.GetValue("SE.OUT.IntHeight")
        ' The correction stays 1 unless the VDRENA list test returns -1; then it is stepped by
        ' inner height, e.g. IntHeight 700 falls in the 570 to 890 band and gives 1.35.
        kCorrettoreRC = 1

        If O.ListTest("SE.SC", "Out.name", "VDRENA") = -1 Then
            If IntHeight <= 570 Then
                kCorrettoreRC = 1.06
            ElseIf IntHeight <= 890 Then
                kCorrettoreRC = 1.35
            ElseIf IntHeight <= 1530 Then
                kCorrettoreRC = 1.64
            ElseIf IntHeight <= 1850 Then
                kCorrettoreRC = 1.36
            Else
                kCorrettoreRC = 1.36
            End If

        End If
        riepiloghina = CInt(kqta1)


        'SE CASSETTA LASCIO PERDERE E VADO AVANTE
        Dim sdtype As Object
        sdtype = O.GetValue("CO.INP.sdtyp")
        ' Only kqta1 is cleared here; riepiloghina was copied from it just above and is
        ' unaffected.
        If sdtype = 10 Then kqta1 = 0


        'azzero(chera cosi dzero qta1)

        Dim kPrezzoBase As Double
        Dim kPrezzoInfEst As Double
        Dim kPrezzoInfInt As Double
        Dim kPrezzoLamSup As Double
        Dim kPrezzoLamInf As Double
        Dim kPriceBase As Double
        Dim kMatid As Integer

        kPrezzoBase = 0
        kPrezzoInfEst = 0
        kPrezzoInfInt = 0
        kPrezzoLamSup = 0
        kPrezzoLamInf = 0
        kPriceBase = 0

        kMatid = 0
        kMatid = O.GetValue("CO.INP.matid")
        ' A zero matid from the input falls back to the value of i_MATID().
        If kMatid = 0 Then kMatid = i_MATID()


        Dim kMatIDLamiera As Integer

        kMatIDLamiera = 102

        'valuto se ho lamiera sup e inf separate
        Dim kIntWidth As Object
        Dim kIntHeight As Object
        Dim piastre As Object

        kIntWidth = O.GetValue("SE.OUT.IntWidth")
        kIntHeight = O.GetValue("SE.OUT.IntHeight")

        ' The plate width is the inner width less 4, e.g. IntWidth 1004 gives 1000.
        piastre = kIntWidth - 4

        Dim kQtyModule As Integer
        kQtyModule = 132
        'piastre base
        kPrezzoBase = (((piastre / 1000) * kQtyModule / 1000) - 0.028 * (kdm1 / 1000) * riepiloghina) * FA_MATID(kMatid, 20)
        kPrezzoBase *= 4

        'somme di tutti i prezzi base
        kPriceBase += FA_I_MATPR(kMatid, 20) * kPrezzoBase

        'parte interna/esterna 
        piastre = kLen + 45
        kQtyModule = CInt(kdm1 + 45 + 5)
        kPrezzoInfEst = ((piastre / 1000) * kQtyModule / 1000) * FA_MATID(kMatid, 10) * 2


        'lamiera lato SX
        piastre = kHeight + 5
        kQtyModule = CInt(kdm1 + 51.2)
        kPrezzoLamSup = ((piastre / 1000) * kQtyModule / 1000) * FA_MATID(kMatid, 10) * 2

        'lamiera lato DX
        piastre = kHeight - 10
        kQtyModule = CInt(kLen - 10)
        kPrezzoLamInf = ((piastre / 1000) * kQtyModule / 1000) * FA_MATID(kMatid, 15) * 2

        '13-06 : griglia stretchata
        piastre = kHeight - 10
        kQtyModule = CInt(kLen - 10)

        ' Unlike the three panels above, this one takes its factor from i_MATKG with fixed
        ' material 102 and kdm1 less 10.
        kPrezzoInfInt = ((piastre / 1000) * (kQtyModule / 1000)) * i_MATKG(kMatIDLamiera, kdm1 - 10)


        Dim kPzRCMolt As Double
        Dim price As Double
        Dim p1, p2, p3 As Object

        ' Each selector applies kCorrettoreRC to its own result, so the height band affects price
        ' and both times alike.
        If oArg.Item(1) = "PREZZO" Then
            kPriceBase *= kCorrettoreRC
            oRet = O.ToRound(kPriceBase, 2, 0.5)
        ElseIf oArg.Item(1) = "TIMEA" Then
            kPzRCMolt = 0
            price = 0

            Dim p4 As Object

            p1 = +0.0718745078807678
            p2 = +0.000864171355101532
            p3 = +0.0000925156264987062
            p4 = +5.28101231927908
            ' The exponential grows with riepiloghina, inner width and length; the result times
            ' the correction is converted by 60/1000 and rounded with 0 as the digits argument.
            price = Math.Exp(p1 * riepiloghina + p2 * kIntWidth + p3 * kLen + p4)
            kPzRCMolt += price
            kPzRCMolt *= kCorrettoreRC
            oRet = O.ToRound(kPzRCMolt * 60 / 1000, 0, 0.5)

        ElseIf oArg.Item(1) = "TIMEL" Then
            kPzRCMolt = 0
            p1 = +0.0000100599408632972
            p2 = +0.0286242360841627
            p3 = +119.740517751661
            ' A quadratic in inner width; e.g. kIntWidth 1000 gives about 10.06 + 28.62 + 119.74 =
            ' 158.42, which times 60/1000 is about 9.5 before rounding, with correction 1.
            price = p1 * (kIntWidth ^ 2) + p2 * kIntWidth + p3
            kPzRCMolt += price
            kPzRCMolt *= kCorrettoreRC
            oRet = O.ToRound(kPzRCMolt * 60 / 1000, 0, 0.5)
        Else
            Dim kPrezzoTot As Double
            Dim kPrezzoTot1 As Object

            kPrezzoTot = kPrezzoInfEst + kPrezzoLamSup + kPrezzoLamInf + kPrezzoInfInt
            kPrezzoTot1 = kPrezzoTot * kqta1 + kPrezzoBase
            kPrezzoTot = 0
            kPrezzoTot1 = kPrezzoBase
            kPrezzoTot1 *= kCorrettoreRC
            oRet = O.ToRound(kPrezzoTot1, 2, 0.5)

        End If
        oArg.Command = "/OK"
        FA_Silenziatore = oRet
    End Function

    ''' <summary>
    ''' Prices a plate whose area is the inner section minus the cutout section, covered on both
    ''' faces, plus a weight-based part and a fixed 100.
    ''' </summary>
    Public Function FA_Bruciatore(ByVal oArg As Object) As Object
        Dim oRet As Object

        Dim cWidth As Object
        Dim cHeight As Object
        Dim cDepth As Object
        Dim bWidth As Object
        Dim bHeight As Object
        Dim bPiece As Double = 0
        Dim bWeight As Double = 0
        Dim bFacesKg As Double = 0
        Dim mType As Object
        Dim bTotalPrice As Double

        cWidth = O.GetValue("CO.CAD.widtht")
        cHeight = O.GetValue("CO.CAD.heightt")
        cDepth = O.GetValue("CO.CAD.deptht")

        bWidth = O.GetValue("SE.OUT.IntWidth")
        bHeight = O.GetValue("SE.OUT.IntHeight")
        mType = i_MATID()


        ' Each dimension is divided by 1000 before multiplying; e.g. 1000 by 800 less 400 by 300
        ' gives 0.8 - 0.12 = 0.68.
        bPiece = (bWidth / 1000) * bHeight / 1000 - (cWidth / 1000) * cHeight / 1000
        bWeight = bPiece * i_MATKG(102, 50)
        Dim kMatid As Integer = 102

        ' Both faces are counted, so the area is doubled before FA_MATID for the selected material
        ' with code 20.
        bFacesKg = 2 * bPiece * FA_MATID(mType, 20)
        bTotalPrice += bFacesKg * FA_I_MATPR(mType, 20)

        ' The weight part uses fixed material 102 with code 999, independent of mType.
        bTotalPrice += bWeight * FA_I_MATPR(kMatid, 999)
        bTotalPrice += 100

        If (oArg.Item(1) = "PREZZO") Then
            oRet = O.ToRound(bTotalPrice, 2, 0.5)
        Else
            If oArg.Item(1) = "TIMEA" Then
            ElseIf oArg.Item(1) = "TIMEL" Then
            Else

            End If

        End If
        oArg.Command = "/OK"
        FA_Bruciatore = oRet
    End Function

    '''''''''''''''''''''''''''''''''''''
    '9   Lampade Gemido
    'SE.OUT.IntWidth        Larghezza interna
    'SE.OUT.IntHeight       Altezza interna
    '''''''''''''''''''''''''''''''''''''
    Public Function FA_LampGemicida(ByVal oArg As Object) As Object
        Dim oRet As Object

        Dim IntWidth As Object
        Dim IntHeight As Object
        Dim Lamps As Object
        Dim Lamps2 As Integer
        Dim kPrezzoAntiscorr As Double
        Dim kPesoAntiscorr As Double
        Dim kPriceBase As Double

        IntWidth = O.GetValue("SE.OUT.IntWidth")
        IntHeight = O.GetValue("SE.OUT.IntHeight")
        Lamps = O.GetValue("CO.OUT.lamps")
        ' One lamp slot per whole 520 of inner width, e.g. IntWidth 1600 gives 3; widths under 520
        ' give 0, which makes weight and price 0.
        Lamps2 = Math.Floor(IntWidth / 520)


        kPrezzoAntiscorr = 0
        kPesoAntiscorr = 0
        kPriceBase = 0

        Dim kMatid As Object
        kMatid = i_MATID()
        ' The per-lamp quantity grows with inner height plus 40, times 0.112 and FA_MATID for code
        ' 20.
        kPrezzoAntiscorr = ((IntHeight + 40) / 1000) * 0.112 * FA_MATID(kMatid, 20)

        '5696 begin
        kPesoAntiscorr = kPrezzoAntiscorr * Lamps2 * 2
        kPriceBase += FA_I_MATPR(kMatid, 20) * kPesoAntiscorr

        '5696 end

        If oArg.Item(1) = "PREZZO" Then
            oRet = O.ToRound(kPriceBase, 2, 0.5)
        ElseIf oArg.Item(1) = "PESO" Then
            oRet = O.ToRound(kPesoAntiscorr, 2, 0.5)
        Else
            ' Any selector other than PREZZO or PESO returns 0.
            oRet = 0
        End If
        oArg.Command = "/OK"
        FA_LampGemicida = oRet
    End Function

    '''''''''''''''''''''''''''''''''''''
    '14   Ammortizzatori
    'CO.OUT.SWDn.code
    '''''''''''''''''''''''''''''''''''''
    Public Function FA_Ammortizzatore(ByVal oArg As Object) As Object

        ' The empty-string start is what a kType other than N or C returns.
        Dim oRet As Object = ""
        Dim kType As Object
        Dim kPos As Object
        kType = oArg.Item(1)
        kPos = oArg.Item(2)
        ' Split of four separators yields five empty slots, at indices 0 to 4; the arrays grow
        ' when more distinct codes appear.
        Dim arr_1 As String() = Split(";;;;", ";")
        Dim arr_2 As String() = Split(";;;;", ";")
        Dim Count As Double = 0
        Dim CurrentRecord As Object


        ' Codes from CO.OUT.SWD1 to SWD11 are tallied: arr_1 holds each distinct non-empty code in
        ' first-seen order and arr_2 its count at the same index.
        For i = 1 To 11
            CurrentRecord = O.GetValue("CO.OUT.SWD" & i & ".code")
            If CurrentRecord <> "" Then
                If Count = 0 Then
                    arr_1(0) = CurrentRecord
                    arr_2(0) = 1
                    Count = 1
                Else
                    Dim tOK = False
                    Dim j As Double
                    ' The scan covers only the filled slots.
                    For j = 0 To Count - 1
                        If arr_1(j) = CurrentRecord Then
                            arr_2(j) += 1
                            tOK = True
                        End If
                    Next
                    If tOK = False Then
                        ' Count can pass the last index only after five distinct codes; each later
                        ' new code grows both arrays by one slot together, up to 11.
                        If Count > UBound(arr_1) Then
                            ReDim Preserve arr_1(Count)
                            ReDim Preserve arr_2(Count)
                        End If
                        arr_1(Count) = CurrentRecord
                        arr_2(Count) = 1
                        Count += 1
                    End If
                End If
            End If
        Next
        ' Example: codes A, B, A give arr_1 A, B and arr_2 2, 1; kPos 0 returns the stored count
        ' for A, which arr_2 keeps as the String "2", and kPos 2 returns 0 because that slot is
        ' empty.
        If kType = "N" Then
            If (arr_1(kPos) = "") Then
                oRet = 0
            Else
                oRet = arr_2(kPos)
            End If

        ElseIf kType = "C" Then
            ' An index past the array bounds raises an exception rather than returning a default.
            oRet = arr_1(kPos)
        End If

        oArg.Command = "/OK"
        FA_Ammortizzatore = oRet
    End Function
End Class
