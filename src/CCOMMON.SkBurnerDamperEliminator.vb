' Computes component figures for three air-handling parts (burner section, damper, drop
' eliminator) from dimensions read through O. Each function returns a rounded quantity sum, or,
' when the first argument item is "PRS", a price sum built from O.GetPrice lookups and rounded to
' two decimals. Every exit sets oArg.Command to "/OK", including a failed price lookup, which
' returns an empty string.
#Region "Imports"
Imports System
Imports System.Windows.Forms
Imports SELLENIX.Public_Module
Imports System.Math
Imports SELLENIX.CCmd
Imports SELLENIX.librarynumbers
Imports airCalcMacroWrapper

#End Region

Partial Friend Class CCOMMON


#Region "SK_BURNER"
    ''' <summary>
    ''' Sheet term LenghtDP and extension length ExtLength are built from width L, height u and
    ''' length v (millimetres converted to metres), with the sheet terms scaled by i_MATKG for
    ''' MATID.
    ''' </summary>
    Function SK_BURNER(oArg) As Object

        Dim L As Object
        Dim u As Object
        Dim v As Object
        Dim al As Object
        Dim ba As Object
        Dim bb As Object
        Dim bl As Object
        Dim no As Object
        Dim MATID As Object     ' Materiał konstrukcji
        Dim Matt As Integer     ' Pogrubienie materiału
        Dim VerPip
        Dim HeightExt
        Dim NumberOfPipes
        Dim ExtLength
        Dim LenghtDP
        Dim LenHP
        Dim DamperPip As Double

        L = O.GetValue("SE.OUT.IntWidth")
        u = O.GetValue("SE.OUT.IntHeight")
        v = O.GetValue("SE.OUT.IntLength")
        al = O.GetValue("CO.CAD.WidthT")
        ba = O.GetValue("CO.CAD.HeightT")
        bb = O.GetValue("CO.CAD.DepthT")
        bl = O.GetValue("CO.OUT.Weight")
        no = O.GetValue("GD.DES.FMode")


        MATID = i_MATID()
        Matt = 2
        ' Half the difference between internal height and CO.CAD.HeightT; for u = 1500 and ba =
        ' 700 this gives 400.
        VerPip = (u - ba) / 2
        HeightExt = L - al
        ' Both conditions must hold. With VerPip = 400, bb = 500 and L = 1000, NumberOfPipes =
        ' (900*4 + 960*4)/1000 = 7.44 and ExtLength = 15.624.
        If VerPip > 300 And bl > 350 Then
            NumberOfPipes = ((VerPip + bb) * 2 * 2 + (L - 40) * 4) / 1000
            ExtLength = NumberOfPipes * 2.1
            LenghtDP = ((bb + 100) / 1000 * L / 1000 + (VerPip + 100) / 1000 * L / 1000) * i_MATKG(MATID, 2)
        Else
            ' Without the extension pipes, the same sheet term is counted twice.
            ExtLength = 0
            LenghtDP = ((bb + 100) / 1000 * L / 1000 + (VerPip + 100) / 1000 * L / 1000) * i_MATKG(MATID, 2)
            LenghtDP = LenghtDP * 2
        End If
        ' Adds a sheet panel of (L - al + 200) by u, both in metres.
        LenghtDP = LenghtDP + (L - al + 200) / 1000 * u / 1000 * i_MATKG(MATID, 2)

        ' Damper pipe
        LenHP = v - bb

        ' FMode 4 sizes the damper sheet by height u instead of width L; the area is counted twice
        ' at factor 0.8 below.
        If no = 4 Then
            DamperPip = LenHP / 1000 * u / 1000
        Else
            DamperPip = LenHP / 1000 * L / 1000
        End If
        LenghtDP = LenghtDP + DamperPip * 2 * i_MATKG(MATID, 0.8)


        Dim wy As String
        Dim pm As Double
        Dim PS As Double

        If oArg.Item(1) = "PRS" Then
            pm = 0
            wy = "SH-" & i_MATCOD(MATID) & "-000"
            ' A missing price ends the call with an empty result, not a partial sum.
            If Not O.GetPrice(wy, PS) Then SK_BURNER = "" : oArg.Command = "/OK" : Exit Function
            pm = pm + PS * LenghtDP

            If ExtLength <> 0 Then
                ' Material ids 2 and 3 select the "N" variant of the extension profile, all others
                ' the "V" variant.
                If MATID = 2 Or MATID = 3 Then
                    wy = "FORO 40-40-2 N"
                Else
                    wy = "FORO 40-40-2 V"
                End If
                If Not O.GetPrice(wy, PS) Then SK_BURNER = "" : oArg.Command = "/OK" : Exit Function
                pm = pm + PS * ExtLength
            End If

            SK_BURNER = O.ToStr(O.ToRound(pm, 2, 0.5))
        Else
            ' The quantity path adds ExtLength and LenghtDP unpriced and rounds to whole units.
            SK_BURNER = O.ToStr(O.ToRound(ExtLength + LenghtDP, 0, 0.5))
        End If
        oArg.Command = "/OK"

    End Function
#End Region

#Region "SK_DAMPER"
    ''' <summary>
    ''' Argument items 2 to 5 are upper length, lower length, a multiplier and a swap flag; the
    ''' result is scaled by the multiplier b_type.
    ''' </summary>
    Function SK_DAMPER(oArg) As Object

        Dim kolKom As Double

        Dim l_up As Double
        Dim l_down As Double
        Dim b_type As Double
        Dim low_ind As Double
        Dim param6 As Object
        Dim h1 As Double
        Dim h2 As Double
        Dim b0 As Double
        Dim waga As Object
        Dim bb As Double
        Dim kg As Object

        l_up = O.ToVal(oArg.Item(2))
        l_down = O.ToVal(oArg.Item(3))
        b_type = O.ToVal(oArg.Item(4))
        low_ind = O.ToVal(oArg.Item(5))


        ' Flag value 1 exchanges the two lengths, so kolKom is counted from the other side.
        If low_ind = 1 Then
            param6 = l_up
            l_up = l_down
            l_down = param6
        End If

        ' Fix truncates, so l_down = 1000 gives 1000/120 = 8.33 and kolKom = 8.
        kolKom = Fix(l_down / 120)
        h1 = (l_up + l_down) / 1000 * 2 * 1.439 + l_up / 1000 * 0.04 * 3.9
        ' Only when both lengths exceed 1240 is an extra l_down in metres added.
        If l_up > 1240 And l_down > 1240 Then
            h1 = h1 + l_down / 1000
        End If
        h2 = l_up / 1000 * kolKom * 0.969
        ' For kolKom = 8 this gives (8 + 2) * 0.03 = 0.3.
        b0 = (kolKom + 2) * 0.03
        bb = 0.0

        If oArg.Item(1) = "PRS" Then
            waga = 0
            kg = 0
            If Not O.GetPrice("PROFIL 17855", kg) Then SK_DAMPER = "" : oArg.Command = "/OK" : Exit Function
            waga = waga + kg * h1
            If Not O.GetPrice("PROFIL 17854", kg) Then SK_DAMPER = "" : oArg.Command = "/OK" : Exit Function
            waga = waga + kg * h2
            If Not O.GetPrice("ZAHNRAD", kg) Then SK_DAMPER = "" : oArg.Command = "/OK" : Exit Function
            waga = waga + kg * (kolKom + 2)
            If Not O.GetPrice("KUNSTACHSE WEIS", kg) Then SK_DAMPER = "" : oArg.Command = "/OK" : Exit Function
            waga = waga + kg * kolKom * 2
            ' kg still holds the "KUNSTACHSE WEIS" price here, so large dampers get kolKom more of
            ' that item.
            If l_up > 1240 And l_down > 1240 Then waga = waga + kg * kolKom
            If Not O.GetPrice("ECKWINKEL JK-A", kg) Then SK_DAMPER = "" : oArg.Command = "/OK" : Exit Function
            waga = waga + kg * 8
            If Not O.GetPrice("LAMDICHTGUMMI", kg) Then SK_DAMPER = "" : oArg.Command = "/OK" : Exit Function
            waga = waga + kg * kolKom * l_up / 1000
            SK_DAMPER = O.ToStr(O.ToRound(waga * b_type, 2, 0.5))
        Else
            SK_DAMPER = O.ToStr(O.ToRound((h1 + h2 + b0 + bb) * b_type, 0, 0.5))
        End If


        oArg.Command = "/OK"
    End Function
#End Region

#Region "SK_DROPELIMINATOR"
    ''' <summary>
    ''' The quantity path sums frame, profile and sheet terms; "PRS" prices sheet for material mat
    ''' and for material 2 plus two profile items.
    ''' </summary>
    Function SK_DROPELIMINATOR(oArg) As Object

        Dim PH
        Dim L
        Dim u
        Dim FlLaa
        Dim Hgw
        Dim MaxHeightFront
        Dim idTW As Integer

        Dim boczki
        Dim ilosc

        Dim em
        Dim pp

        Dim mat
        Dim kgm2

        Dim szkielet
        Dim ilPr2
        Dim prRed

        PH = O.GetValue("SC.OUT.dreid")
        L = O.GetValue("SE.OUT.IntWidth")
        u = O.GetValue("SE.OUT.IntHeight")
        FlLaa = O.GetValue("SC.CAD.Lma")
        ' A nonzero id reads that element's height; otherwise 80 is used.
        idTW = O.ListID("SE.SC", "OUT.ClassKz", "TW")
        If idTW <> 0 Then
            Hgw = O.GetValue("SC" & idTW & ".INP.Height")
        Else : Hgw = 80
        End If
        mat = O.GetValue("SC.INP.MatID1")
        kgm2 = 1.5

        ' With L = 1000 and FlLaa = 50, (975)/50 = 19.5 truncates to 19.
        ilosc = Fix((L - 25) / FlLaa)
        pp = u - Hgw
        boczki = pp / 1000 * ilosc
        ' Przyjeto wysokosc kieszeni  - 250 mm 
        MaxHeightFront = L * 4 / 1000
        ' Above 1550 height the factor on L grows from 4 to 6 per metre.
        If u > 1550 Then
            MaxHeightFront = MaxHeightFront + L * 2 / 1000
        End If
        em = (2 * L / 1000 * 0.184 + 2 * pp / 1000 * 0.195) * i_MATKG(mat, 1.5) + 0.17 * L / 1000 * i_MATKG(mat, 1.5)
        szkielet = boczki * 0.32
        ilPr2 = MaxHeightFront * 0.44
        prRed = 0.17 * L / 1000 * i_MATKG(2, 1.5)

        Dim ss As Object
        Dim wps As Object
        Dim pwrs As Object

        If oArg.Item(1) = "PRS" Then
            pwrs = 0
            ss = "SH-" & i_MATCOD(mat) & "-000"
            If Not O.GetPrice(ss, wps) Then SK_DROPELIMINATOR = "" : oArg.Command = "/OK" : Exit Function
            pwrs = pwrs + wps * em
            ss = "SH-" & i_MATCOD(2) & "-000"
            If Not O.GetPrice(ss, wps) Then SK_DROPELIMINATOR = "" : oArg.Command = "/OK" : Exit Function
            pwrs = pwrs + wps * prRed
            If Not O.GetPrice("TROPF-ASP REHAU", wps) Then SK_DROPELIMINATOR = "" : oArg.Command = "/OK" : Exit Function
            pwrs = pwrs + wps * boczki
            If Not O.GetPrice("MONTAGEPROF REH", wps) Then SK_DROPELIMINATOR = "" : oArg.Command = "/OK" : Exit Function
            pwrs = pwrs + wps * MaxHeightFront
            SK_DROPELIMINATOR = O.ToStr(O.ToRound(pwrs, 2, 0.5))
        Else
            SK_DROPELIMINATOR = O.ToStr(O.ToRound(szkielet + ilPr2 + em + prRed, 0, 0.5))
        End If
        oArg.Command = "/OK"
    End Function
#End Region

End Class
