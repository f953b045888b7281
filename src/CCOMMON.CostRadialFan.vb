' Estimates the weight or the material cost of a radial fan box from configuration values read
' through O. FA_Vent_Radiale sizes each sheet part as length by width in millimetres and converts
' that area to square metres. The parts are the major and minor edges, either side plates with
' tube strips or one frame plate, an optional H3 conveyor and an optional panel flange. Each
' part's area is multiplied by the FA_MATID factor for the material and a size value to give its
' weight, and FA_I_MATPR times that weight is added to a running cost. The number of named SWD
' entries on the CSWD component sets how many brackets the edges get, and oArg(1) picks which
' rounded total is returned.
Partial Friend Class CCOMMON

    '* EZCAD ********************************************************************************
    '* FORMULA CALCOLO PESO E PREZZO SCATOLE RADIALI *
    '*******************************************************************************************
    Public Function FA_Vent_Radiale(oArg) As Object
        ' Stays empty when oArg(1) is neither "PREZZO" nor "PESO", although both totals are still
        ' worked out.
        FA_Vent_Radiale = ""

        Dim COSTO As Object = oArg(1)

        Dim unitPeso As Double = 0
        Dim costoTOT As Double = 0

        ' Each part weight starts at 0, so a part that its branch skips adds nothing to unitPeso.
        Dim pesoBordiM As Double = 0
        Dim pesoBordiH As Double = 0

        Dim pesoStaffeCpo As Double = 0
        Dim pesoStaffe As Double = 0

        Dim pesoTubo As Double = 0
        Dim pesoConvH3 As Double = 0

        Dim pesoFLangePan As Double = 0
        'matricola
        Dim MATID As Object = i_MATID()
        'lunghezza
        Dim LUNG As Object = O.GetValue("SE.OUT.intlength")
        'larghezza
        Dim LUNGW As Object = O.GetValue("SE.OUT.IntWidth")
        'altezza
        Dim ALT As Object = O.GetValue("SE.OUT.IntHeight")
        'calcolo numero serrande
        Dim totSerrande As Double = 0
        'serrande
        Dim nc As Integer = O.ListID("SE.CO", "OUT.ClassKz", "CSWD")
        ' When no component of class CSWD is found, the count stays 0 and two brackets are used.
        If nc <> 0 Then
            ' Each of the eleven slots adds one only when its name is non-empty, so the count runs
            ' from 0 to 11.
            If O.GetValue("SE.CO" & nc & ".OUT.SWD1.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD2.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD3.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD4.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD5.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD6.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD7.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD8.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD9.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD10.Name") <> "" Then totSerrande = totSerrande + 1
            If O.GetValue("SE.CO" & nc & ".OUT.SWD11.Name") <> "" Then totSerrande = totSerrande + 1
        End If
        'calcolo peso o prezzo
        Dim bfrmWID As Object = O.GetValue("CO.CAD.bfrmwid")
        'BORDI
        Dim nstaffe As Object
        'numero staffe
        If totSerrande < 6 Then
            ' Up to five named entries give 2 brackets; six or more give 3.
            nstaffe = 2
        Else
            nstaffe = 3
        End If
        Dim LmBORDI As Object
        Dim LHBORDI As Object
        Dim nLm As Object
        Dim nLh As Object
        'bordi lunghezza minore o uguale di 2540
        If LUNG <= 2540 Then
            ' Up to 2540 mm the major edges follow the length and the minor ones the width, so
            ' LUNG 2000 and LUNGW 800 give 1996 and 708 mm, and the bracket count goes to the
            ' major edges.
            LmBORDI = LUNG - 4
            LHBORDI = LUNGW - 92
            nLm = nstaffe
            nLh = 2
        Else
            'bordi lunghezza maggiore di 2540
            LmBORDI = bfrmWID + 60
            ' Above 2540 the roles swap: the major edges take bfrmWID + 60, the length goes to the
            ' minor edges, and the bracket count moves to them.
            LHBORDI = LUNG - 92
            nLm = 2
            nLh = nstaffe
        End If
        'corpo
        Dim spessCpo As Object = O.GetValue("CO.OUT.sized")
        Dim spessTPcorpo As Object
        ' The bound is inclusive, so 400 still gives 25.
        If spessCpo <= 400 Then
            spessTPcorpo = 25
        Else
            spessTPcorpo = 30
        End If
        'bordi maggiori con spessore piu grande nelle scatole grandi
        Dim spessBordiM As Object
        ' Three inclusive bands; spessCpo 450 gives 25 here and 30 for spessTPcorpo.
        If spessCpo <= 355 Then
            spessBordiM = 20
        ElseIf spessCpo <= 500 Then
            spessBordiM = 25
        Else
            spessBordiM = 30
        End If
        '**COSTO/PESO BORDI MAGGIORI**
        Dim lunghezzaPz As Object = LmBORDI
        Dim larghezzaPz As Integer = 124
        ' A 1996 mm edge that is 124 mm wide covers 0.247504 m², which is then scaled by the
        ' FA_MATID factor.
        pesoBordiM = lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, spessBordiM)
        'peso BORDI m solo 2 o 3 per LATO
        pesoBordiM = pesoBordiM * nLm
        costoTOT = costoTOT + FA_I_MATPR(MATID, spessBordiM) * pesoBordiM
        '**COSTO/PESO BORDI MINORI**
        lunghezzaPz = LHBORDI
        larghezzaPz = 85
        pesoBordiH = lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, spessTPcorpo)
        'peso BORDI h solo 2 o 3 per LATO
        pesoBordiH = pesoBordiH * nLh
        costoTOT = costoTOT + FA_I_MATPR(MATID, spessTPcorpo) * pesoBordiH
        '*STAFFE*
        Dim frmTyp As Object = O.GetValue("CO.CAD.hmottyp")
        Dim frmInfo As Object = O.GetValue("CO.CAD.hmotinfo")
        ' frmInfo must hold two values joined by a lowercase x, such as 600x400, or index 1 raises
        ' an error; both parts stay strings until they are divided.
        Dim frmLH As String = Split(frmInfo, "x")(0)
        Dim frmLW As String = Split(frmInfo, "x")(1)
        ' Type 0 uses two 174 mm wide plates, one for each side of frmInfo, plus three tube
        ' strips; any other type uses a single plate 60 mm larger in each direction.
        If frmTyp = 0 Then
            lunghezzaPz = frmLH
            larghezzaPz = 174
            pesoStaffe = lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, 30)
            costoTOT = costoTOT + FA_I_MATPR(MATID, 30) * pesoStaffe
            lunghezzaPz = frmLW
            larghezzaPz = 174
            costoTOT = costoTOT + FA_I_MATPR(MATID, 30) * (lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, 30))
            pesoStaffe = pesoStaffe + lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, 30)
            'tubo
            lunghezzaPz = CDbl(frmLH) + 52
            larghezzaPz = 131
            pesoTubo = lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, 10)
            ' Three identical strips, each frmLH + 52 mm long and 131 mm wide.
            pesoTubo = pesoTubo * 3
            costoTOT = costoTOT + FA_I_MATPR(MATID, 10) * pesoTubo
        Else
            lunghezzaPz = CDbl(frmLH) + 60
            ' CInt rounds the width to whole millimetres because larghezzaPz is Integer, with
            ' halves going to the even neighbour.
            larghezzaPz = CInt(CDbl(frmLW) + 60)
            pesoStaffeCpo = lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, 25)
            costoTOT = costoTOT + FA_I_MATPR(MATID, 25) * pesoStaffeCpo
        End If
        'calcolo convogliatore H3
        Dim convH3 As Object = O.GetValue("CO.CAD.conv3")          'altezza convogliatore H3
        Dim CONVsize As Object = O.GetValue("CO.OUT.sizea")          'dimensione convogliatore H3
        ' Skipped when the H3 height is zero or negative, so pesoConvH3 stays 0.
        If convH3 > 0 Then
            ' The developed length is twice CONVsize + 5, plus 19 mm, so CONVsize 400 gives 829
            ' mm.
            lunghezzaPz = (CONVsize + 5) * 2 + 19
            larghezzaPz = CInt(convH3)
            pesoConvH3 = lunghezzaPz / 1000 * larghezzaPz / 1000 * FA_MATID(MATID, 14)
            costoTOT = costoTOT + FA_I_MATPR(MATID, 14) * pesoConvH3
        End If
        'FLANGIA PLANPAN
        Dim fPlanPan As Object = O.ExecuteString("{MI: VRSHEETPAN}")
        ' Only a result equal to 1 adds the flange.
        If fPlanPan = 1 Then
            'FLANGE
            lunghezzaPz = LUNGW
            larghezzaPz = CInt(ALT)
            ' The square CONVsize opening is subtracted, so 800 by 700 with CONVsize 400 leaves
            ' 0.56 - 0.16 = 0.40 m².
            pesoFLangePan = (lunghezzaPz / 1000 * larghezzaPz / 1000 - CONVsize / 1000 * CONVsize / 1000) * FA_MATID(MATID, 14)
            costoTOT = costoTOT + FA_I_MATPR(MATID, 14) * pesoFLangePan
        End If
        '****************************************************
        unitPeso = pesoBordiM + pesoBordiH + pesoStaffe + pesoTubo + pesoStaffeCpo + pesoConvH3 + pesoFLangePan
        ' costo property
        Dim pesoUnit As Double = 0
        If oArg(1) = "PREZZO" Then
            ' The cost total is rounded to two decimals through O.ToRound before it is returned.
            Dim costoUnit As Double = O.ToRound(costoTOT, 2, 0.5)
            FA_Vent_Radiale = costoUnit
        ElseIf oArg(1) = "PESO" Then
            pesoUnit = O.ToRound(unitPeso, 2, 0.5)
            FA_Vent_Radiale = pesoUnit
        End If
        ' Set on every normal exit, whichever mode was asked for.
        oArg.Command = "/OK"
    End Function

End Class
