' Helper functions for a configuration engine reached through O, which supplies keyed values,
' table lookups, prices and labour times. Most take oArg, whose Item is read from index 1, and
' return a string or number. Several of them set oArg.Command to "/OK" on every exit. A
' psychrometric group converts between temperature, humidity ratio, relative humidity and
' enthalpy, using EURTLAKNAS for saturation pressure. Casing labour time adds area-based and
' profile-based times, and it returns an empty string as soon as any time lookup fails.
Imports System.Math
Imports OOAclMkrNS

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Returns the 1-based position of the first threshold in oArg that the face area reaches. For
    ''' example, area 0.96 with thresholds (2, 1, 0.5) gives 3. An area below every threshold, or an
    ''' empty list, gives Count + 1.
    ''' </summary>
    Function TimeIndex(ByVal oArg)
        Dim n = oArg.Count

        ' Each dimension is divided by 1000 before the product, so 1200 and 800 give 0.96.
        d = O.GetValue("SE.OUT.IntHeight") / 1000 * O.GetValue("SE.OUT.IntWidth") / 1000


        For t = 1 To n
            If d >= oArg.Item(t) Then Return t
        Next

        Return n + 1

    End Function

    ''' <summary>
    ''' Maps the kW in item 1 to class "1" to "7" using inclusive upper bounds. So 11 gives "2",
    ''' 11.1 gives "3", and anything above 47 gives "7".
    ''' </summary>
    Function WIRESIZE(ByVal oArg)
        Dim iVperCable


        dKw = O.ToVal(oArg.Item(1))

        If dKw <= 7.5 Then
            iVperCable = "1"
        ElseIf dKw <= 11 Then
            iVperCable = "2"
        ElseIf dKw <= 15 Then
            iVperCable = "3"
        ElseIf dKw <= 22 Then
            iVperCable = "4"
        ElseIf dKw <= 30 Then
            iVperCable = "5"
        ElseIf dKw <= 47 Then
            iVperCable = "6"
        Else
            iVperCable = "7"
        End If

        WIRESIZE = iVperCable
        oArg.Command = "/OK"

    End Function

    ''' <summary>
    ''' Reads a semicolon-separated record keyed by series ID and unit ID, then returns field 0, 1
    ''' or 2 for W, H or D, in any letter case.
    ''' </summary>
    Private Function i_DGKData(ByVal sKey)

        Dim iInput = O.GetValue("UN1.US.UnitID")

        Dim iInputRec = O.Lookup("Uc5Val", "tblUnitC05", "U00ID=" & O.GetValue("GD.SER.ID") & " AND U01ID=" & O.GetValue("UN1.US.UnitID"))

        If iInputRec <> "" Then
            asValTbl = Split(iInputRec, ";")
        Else
            ' With no record, the three empty fields keep the indexing below from running past the
            ' array.
            asValTbl = Split(";;", ";")
        End If


        ' Any other key returns 0.
        Dim iClass = 0

        Select Case UCase(sKey)
            Case "W" : iClass = O.ToVal(asValTbl(0))
            Case "H" : iClass = O.ToVal(asValTbl(1))
            Case "D" : iClass = O.ToVal(asValTbl(2))
        End Select

        i_DGKData = iClass
    End Function


    Private Function xStr(ByVal dData) As Object
        xStr = Trim(O.ToStr(dData))
    End Function

    ''' <summary>
    ''' Converts item 1 to a number and back to trimmed text, which normalises its format.
    ''' </summary>
    Function toTesto(ByVal oArg)

        Dim aux

        aux = O.ToVal(oArg.Item(1))

        toTesto = xStr(aux)
    End Function

    Private Function xVal(ByVal sData) As Object
        xVal = O.ToVal(sData)
    End Function

    ''' <summary>
    ''' Adds the prices of the SWD1 to SWD6 slots whose SwID is nonzero.
    ''' </summary>
    Function ASOPREIS(ByVal oArg)

        Dim Key, Code, Price
        Dim dPrice As Object = 0

        For q = 1 To 6
            Key = O.GetValue("CO.OUT.SWD" & q & ".SwID")
            If Key <> 0 Then
                Code = O.GetValue("CO.OUT.SWD" & q & ".Code")

                ' A single missing price returns an empty string rather than a partial sum.
                If Not O.GetPrice(Code, Price) Then
                    ASOPREIS = ""
                    oArg.Command = "/OK"
                    Exit Function
                End If

                dPrice = dPrice + Price
            End If
        Next

        ASOPREIS = O.ToStr(dPrice)

        oArg.Command = "/OK"

    End Function


    ''' <summary>
    ''' Total = dQ·PAN + dQ·ISO + 12·PRO + omega length·OMEGA, then rounded. With dQ 10, times 0.5,
    ''' 0.2, 0.1 and 0.3, and omega length 4, this gives 5 + 2 + 1.2 + 1.2 = 9.4.
    ''' </summary>
    Function CASINGLABTIME(ByVal oArg)

        Dim idx = O.GetValue("GD.CT.ID")

        ' The GD.CT.ID value read above is overwritten, so the PRO and OMEGA keys below end in 1.
        idx = 1

        'Trovo l'equivalente metro quadro: dQ
        dQ = O.GetValue("DS.OUT.Apan11") + O.GetValue("DS.OUT.Apan21")
        dQ = dQ + O.GetValue("DS.OUT.Apan12") + O.GetValue("DS.OUT.Apan22")

        '------------------------------------------------------------------
        'NUOVO CALCOLO PER LO SPORCO
        '------------------------------------------------------------------
        'Valore della lunghezza profilo

        dLProfile = O.ToVal(PROFILELEN(oArg))

        dLomega = O.ToVal(OPROFILELEN(oArg))

        Dim iArea
        d = 0
        For iArea = 1 To 4
            d = d + O.ToVal(OPROFILEQTA(iArea))
        Next iArea

        ' The PAN key suffix is the sum of the four area quantities. For example, 2 + 2 + 1 + 1
        ' gives "PAN-LAB-01-6".
        Dim iType = d

        dH = O.GetValue("DS.SE1.OUT.Intheight")
        'Trovo il tempo di pulizia per profilo: dTime
        sKey = "PAN-LAB-01-" & iType


        If Not O.GetTime(sKey, dTime) Then
            CASINGLABTIME = ""
            oArg.Command = "/OK"
            Exit Function
        Else
            dTot = dQ * dTime

            sKey = "ISO-LAB-STD"
            If Not O.GetTime(sKey, dTime) Then
                CASINGLABTIME = ""
                oArg.Command = "/OK"
                Exit Function
            Else

                dTot = dTot + dQ * dTime


                sKey = "PRO-LAB-" & idx
                If Not O.GetTime(sKey, dTime) Then
                    CASINGLABTIME = ""
                    oArg.Command = "/OK"
                    Exit Function
                Else

                    dTot = dTot + dTime * 12 'GIA' NEL CICLO ABBIAMO FATTO 12 PROFILI PER ORA

                    sKey = "OMEGA-LAB-" & idx
                    If Not O.GetTime(sKey, dTime) Then
                        CASINGLABTIME = ""
                        oArg.Command = "/OK"
                        Exit Function
                    Else
                        'aggiungere al tempo di pulitura della struttura di sostegno quello di pulizia degli omega
                        dTot = dTot + dLomega * dTime
                        'arrotondo point 9

                        dTot = O.ToRound(dTot, 0, 0.9)

                        CASINGLABTIME = O.ToStr(dTot)
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns 1 only when a TW-class section exists and its Pint is 0. If no TW section exists, it
    ''' returns 0.
    ''' </summary>
    Function CheckTW(ByVal oArg)
        Dim i = O.ListID("SE.SC", "OUT.ClassKz", "TW")
        If i = 0 Then
            CheckTW = 0
            Exit Function
        End If

        If O.GetValue("SC" & i & ".INP.Pint") = 0 Then
            CheckTW = 1
        Else
            CheckTW = 0
        End If
    End Function

    ''' <summary>
    ''' A ",F" suffix is stripped before lookup and the value is formatted with thousands
    ''' separators, so "W,F" with 1250 gives "1,250".
    ''' </summary>
    Function DGKData(ByVal oArg)
        Dim aux

        sKey = oArg.Item(1)
        If Right(sKey, 2) = ",F" Then
            aux = Format(i_DGKData(Left(sKey, Len(sKey) - 2)), "#,##0")
        Else
            aux = O.ToStr(i_DGKData(sKey))
        End If

        DGKData = aux

        oArg.Command = "/OK"
    End Function

    Function DGKPRS(ByVal oArg)
        Dim aux

        aux = O.LoadCodGenScriptLines(oArg.Item(1), oArg.Item(2))

        DGKPRS = aux
    End Function

    ''' <summary>
    ''' Item 1 selects the DS section and item 2 selects a field, in any letter case.
    ''' </summary>
    Function DS(ByVal oArg)

        Dim aux
        Dim i = O.ToVal(oArg.Item(1))
        sKey = oArg.Item(2)
        Dim lfd = O.GetValue("DS" & i & ".OUT.Lfd")
        ' A "?" position returns a single space. An unrecognised letter leaves aux unassigned.
        If lfd = "?" Then
            aux = " "
        Else
            Select Case sKey
                Case "n", "N"

                    aux = O.ToFormat(O.GetValue("DS" & i & ".OUT.Lfd"), "#0")

                Case "w", "W"
                    aux = O.ToFormat(O.GetValue("DS" & i & ".OUT.Width"), "#,##0")

                Case "h", "H"
                    aux = O.ToFormat(O.GetValue("DS" & i & ".OUT.Height"), "#,##0")

                Case "l", "L"
                    aux = O.ToFormat(O.GetValue("DS" & i & ".OUT.Length"), "#,##0")

                Case "g", "G"
                    aux = O.ToFormat(O.GetValue("DS" & i & ".OUT.Weight"), "#,##0")

            End Select
        End If


        DS = aux

    End Function

    ''' <summary>
    ''' h = 1.006·t + x·(2501 + 1.86·t), rounded to 2 decimals. For t = 20 and x = 0.01 this gives
    ''' 45.502, which rounds to 45.5.
    ''' </summary>
    Function EURENTALPIJA(ByVal t, ByVal x)
        '-EUR(3.10.2016)((------------------------------------------------------------------------------------
        EURENTALPIJA = Round(1.006 * t + x * (2501 + 1.86 * t), 2)
    End Function
    ''' <summary>
    ''' x = 0.62198·φ·ps / (p − φ·ps), where f is a percentage, ps and p share one unit, and the
    ''' result is rounded to 5 decimals. For f = 50, ps = 2000 and p = 100000 this gives 0.00628.
    ''' </summary>
    Function EURVLAZABS(ByVal TC, ByVal f, ByVal p)
        '-EUR(3.10.2016)((------------------------------------------------------------------------------------
        Dim T = TC + 273.15
        Dim ps = EURTLAKNAS(TC)
        EURVLAZABS = Round(0.62198 * f / 100 * ps / (p - ((f / 100) * ps)), 5)
    End Function
    ''' <summary>
    ''' First recovers vapour pressure e = x·p / (0.62198 + x). The ratio e/ps is rounded to 2
    ''' decimals before multiplying by 100, so the result is a whole percent. Feeding x = 0.00628
    ''' back in with the same p and ps gives 50.
    ''' </summary>
    Function EURVLAZREL(ByVal TC, ByVal x, ByVal p)
        '-EUR(3.10.2016)((------------------------------------------------------------------------------------
        Dim T = TC + 273.15
        Dim e = x * p / (0.62198 + x)
        Dim ps = EURTLAKNAS(TC)
        EURVLAZREL = Round(e / ps, 2) * 100
    End Function
    ''' <summary>
    ''' Every CT value, including unmatched ones, ends as "P50", because the empty-string check also
    ''' catches an unassigned result.
    ''' </summary>
    Function GETPRO(ByVal oArg) As Object
        Dim ct = O.GetValue("GD.CT.ID")
        Select Case ct
            Case 1 : GETPRO = "P50"
            Case 2 : GETPRO = ""
            Case 3 : GETPRO = ""
            Case 4 : GETPRO = ""

        End Select
        If GETPRO = "" Then
            GETPRO = "P50"
        End If
        System.Diagnostics.Debug.Print("Produttività: " & GETPRO)

    End Function

    ''' <summary>
    ''' SE.SC is a comma list of section numbers. Returns the height of the first JS section whose
    ''' Ptag contains "/RTB=2", compared without case, and 0 if there is none.
    ''' </summary>
    Function GetRTBYDamperH(ByVal oArg)

        Dim s = O.GetValue("SE.SC"), i, x As Integer, y = 0
        If s <> "" Then
            asX = Split(s, ",")
            For i = 0 To UBound(asX)
                If O.GetValue("SC" & asX(i) & ".OUT.ClassKz") = "JS" Then
                    s = O.GetValue("SC" & asX(i) & ".Ptag")
                    x = InStr(1, s, "/RTB=2", vbTextCompare)
                    If x Then
                        y = O.GetValue("SC" & asX(i) & ".OUT.Height")
                        Exit For
                    End If
                End If
            Next
        End If
        GetRTBYDamperH = O.ToVal(y)
    End Function

    ''' <summary>
    ''' Each item becomes 1 when it is 4, 5 or 6, and 0 otherwise. The swap puts a flagged value
    ''' first, so the result is "HH", "HE" or "EE". For example, both (5, 2) and (2, 5) give "HE".
    ''' </summary>
    Function HPECK(ByVal oArg)
        Dim idx1, idx2
        idx1 = O.ToVal(oArg.Item(1))
        idx2 = O.ToVal(oArg.Item(2))

        If idx1 = 4.0# Or idx1 = 5.0# Or idx1 = 6.0# Then
            idx1 = 1.0#
        Else
            idx1 = 0.0#
        End If

        If idx2 = 4.0# Or idx2 = 5.0# Or idx2 = 6.0# Then
            idx2 = 1.0#
        Else
            idx2 = 0.0#
        End If

        If idx2 > idx1 Then
            Dim tmp

            tmp = idx1
            idx1 = idx2
            idx2 = tmp
        End If


        If idx1 = 1.0# Then
            HPECK = "H"
        Else
            HPECK = "E"
        End If

        If idx2 = 1.0# Then
            HPECK = HPECK & "H"
        Else
            HPECK = HPECK & "E"
        End If
    End Function
    ''' <summary>
    ''' Forcing ct to 1 makes the result 0.
    ''' </summary>
    Function i_BorderHeight()
        Dim ct = O.GetValue("GD.CT.ID")
        ct = 1
        Select Case ct
            Case 1 : d = 0
            Case 2 : d = 0
        End Select
        i_BorderHeight = d
    End Function

    ''' <summary>
    ''' A zero material ID falls back to MATID before looking up the MatPrd code.
    ''' </summary>
    Function i_MATCOD(ByVal iMat)
        If iMat = 0 Then iMat = MATID(New Object)

        i_MATCOD = O.Lookup("MatPrd", "tblMat", "MatID=" & iMat)

    End Function

    ''' <summary>
    ''' A "?" or zero section material falls back to the GD.CQ material.
    ''' </summary>
    Function i_MATID()
        iMat = O.GetValue("SE.INP.MatID6")
        If iMat.ToString.Trim = "?" Then iMat = 0
        If iMat = 0 Then iMat = O.GetValue("GD.CQ.MatID6")
        i_MATID = iMat
    End Function

End Class
