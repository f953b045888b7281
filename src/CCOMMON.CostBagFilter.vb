' Computes a bag-filter item's price, weight or processing time from values read through Me.O, and
' returns the one figure that oArg.Item(1) selects. The interior width and height are reduced by
' the layout's comma-separated sizes, leaving two residual strips. The surfaces of those strips
' and the four stage pocket areas drive the weights of the frame, the support strip, the coated
' inner area and, on tall units, the mesh. Each weight is priced through FA_I_MATPR and added to a
' running total, while the time modes feed the interior area into fitted curves chosen by filter
' type and mtpid. Every lookup and weight is computed before the mode is checked, and oArg.Command
' is set to "/OK" afterwards.
Option Strict Off
Option Explicit On

Imports System.Math
Imports airCalcMacroWrapper
Imports ADODB


Partial Friend Class CCOMMON

    ''' <summary>
    ''' oArg.Item(1) picks PREZZO, TIMEA, TIMEL, PESO or PESOC; any other value returns the empty
    ''' string set just below.
    ''' </summary>
    Public Function FA_Filtri_Tasche(ByVal oArg As Object) As Object

        Dim sFATASCHE As Object : sFATASCHE = ""

        Dim sizefa(), sizefb() As String
        ' Splitting three separators yields four empty strings, giving indices 0 to 3 for the four
        ' stages filled in below.
        sizefa = Split(";;;", ";")
        sizefb = Split(";;;", ";")

        Dim fqta(3) As Integer

        Dim layout() As String
        ' The layout needs at least two ;-separated parts: part 1 holds the sizes subtracted from
        ' the height, and part 0 holds those subtracted from the width.
        layout = Split(Me.O.GetValue("CO.CAD.layout"), ";")
        Dim sizex() As String
        Dim sizey() As String
        sizex = Split(layout(1), ",")
        sizey = Split(layout(0), ",")

        Dim mtpid : mtpid = Me.O.GetValue("CO.OUT.mtpid")
        Dim filtertype : filtertype = Me.O.GetValue("CO.OUT.fhnd")

        Dim PesoFiltro As Double : PesoFiltro = 0
        Dim Prezzo As Double : Prezzo = 0
        Dim PesoInfCat As Double : PesoInfCat = 0
        Dim PesoCestello As Double : PesoCestello = 0
        Dim PesoSupCat As Double : PesoSupCat = 0
        Dim PesoTot As Double : PesoTot = 0
        Dim PesoRetina As Double : PesoRetina = 0
        Dim KgML As Double : KgML = 0
        Dim SupCestello As Double : SupCestello = 0
        Dim SupSupCat As Double : SupSupCat = 0
        Dim AreaFiltro As Double : AreaFiltro = 0
        Dim PesoMq As Double : PesoMq = 0

        Dim unmatcate As String : unmatcate = ""
        Dim matretine As String : matretine = ""
        Dim ispareti As Boolean : ispareti = False
        Dim PrezzoTotale As Double : PrezzoTotale = 0
        Dim TimeFai As Boolean : TimeFai = False

        Dim ncolx As Integer : ncolx = 1
        Dim ncoly As Integer : ncoly = 1

        Dim fintw : fintw = Me.O.GetValue("SE.OUT.IntWidth")
        Dim finth : finth = Me.O.GetValue("SE.OUT.IntHeight")
        Dim filterid : filterid = i_MATID()

        '------------------
        fqta(0) = Me.O.GetValue("CO.OUT.STP1.fqta")
        fqta(1) = Me.O.GetValue("CO.OUT.STP2.fqta")
        fqta(2) = Me.O.GetValue("CO.OUT.STP3.fqta")
        fqta(3) = Me.O.GetValue("CO.OUT.STP4.fqta")
        sizefa(0) = Me.O.GetValue("CO.OUT.STP1.sizefa")
        sizefa(1) = Me.O.GetValue("CO.OUT.STP2.sizefa")
        sizefa(2) = Me.O.GetValue("CO.OUT.STP3.sizefa")
        sizefa(3) = Me.O.GetValue("CO.OUT.STP4.sizefa")
        sizefb(0) = Me.O.GetValue("CO.OUT.STP1.sizefb")
        sizefb(1) = Me.O.GetValue("CO.OUT.STP2.sizefb")
        sizefb(2) = Me.O.GetValue("CO.OUT.STP3.sizefb")
        sizefb(3) = Me.O.GetValue("CO.OUT.STP4.sizefb")

        ' Counts of comma-separated entries; ncoly later sets how many mesh panels are weighed.
        ncolx = UBound(sizex) + 1
        ncoly = UBound(sizey) + 1

        ' Filter types 1 and 3, and mtpid "34", pick which fitted time curve the TIMEA and TIMEL
        ' branches use.
        If filtertype = 1 Or filtertype = 3 Then ispareti = True
        If mtpid = "34" Then TimeFai = True

        '-------------------
        ' Area Totale filtro
        Dim fintwt : fintwt = finth
        Dim finthwt : finthwt = fintw

        ' fintwt ends as the height minus every layout(1) entry, and finthwt as the width minus
        ' every layout(0) entry; for example, a height of 2000 with entries 640,640,640 leaves 80
        ' mm.
        For H As Integer = 0 To UBound(sizex)
            fintwt = fintwt - sizex(H)
        Next H

        For H As Integer = 0 To UBound(sizey)
            finthwt = finthwt - sizey(H)
        Next H

        Dim AreaCestello As Double
        AreaCestello = 0.0#
        ' Pocket area in m² from millimetre sizes, and stages with a zero or negative quantity add
        ' nothing; 592 x 592 mm with quantity 4 adds about 1.402.
        For Hg As Integer = 0 To 3
            If fqta(Hg) > 0 Then AreaCestello = AreaCestello + (sizefa(Hg) / 1000) * (sizefb(Hg) / 1000) * fqta(Hg)
        Next Hg

        ' numero di pieghettature (MeastableLength) 
        Dim pieghettatura As Integer : pieghettatura = 0
        ' The fold count grows with the residual strip: none up to 10 mm, one above 10, two above
        ' 50.
        If fintwt > 10 Then pieghettatura = 1
        If fintwt > 50 Then pieghettatura = 2

        ' The 1600 mm width threshold selects code 20 or 15, both for the per-m² weight here and
        ' for the frame and support prices below.
        If fintw > 1600 Then
            PesoMq = FA_MATID(filterid, 20)
        Else
            PesoMq = FA_MATID(filterid, 15)
        End If

        '20 - Struttura Cestello (Lamiera zincata)
        SupCestello = ((fintwt / 1000) + (0.082 * pieghettatura)) * (fintw / 1000)
        ' The frame surface adds 0.082 m per fold to the strip height, while AreaFiltro keeps only
        ' the flat strip; an 80 mm strip with two folds and width 1200 gives (0.08+0.164)*1.2 =
        ' 0.2928 m² against 0.096 m².
        AreaFiltro = AreaFiltro + ((fintwt / 1000) * (fintw / 1000))
        PesoCestello = SupCestello * PesoMq

        If fintw > 1600 Then
            PrezzoTotale = PrezzoTotale + FA_I_MATPR(filterid, 20) * PesoCestello

        Else
            PrezzoTotale = PrezzoTotale + FA_I_MATPR(filterid, 15) * PesoCestello

        End If

        '--------------------------------------------------
        ' numero di pieghettature (MeastableWidth) 
        Dim pieghettaturaH As Double : pieghettaturaH = 0
        ' Width-strip folds use thresholds of 10 and 110 mm, and the support surface adds 0.072 m
        ' per fold.
        If finthwt > 10 Then pieghettaturaH = 1
        If finthwt > 110 Then pieghettaturaH = 2

        '-------------------------------------------------
        ' Supporto-Catalitico
        SupSupCat = ((finthwt / 1000) + (0.072 * pieghettaturaH)) * ((finth - fintwt) / 1000)
        ' finth - fintwt equals the sum of the layout(1) entries, so the support strip spans those
        ' rows at the residual width.
        AreaFiltro = AreaFiltro + ((finthwt / 1000) * ((finth - fintwt) / 1000))
        PesoSupCat = SupSupCat * PesoMq

        If fintw > 1600 Then
            PrezzoTotale = PrezzoTotale + FA_I_MATPR(filterid, 20) * PesoSupCat
        Else
            PrezzoTotale = PrezzoTotale + FA_I_MATPR(filterid, 15) * PesoSupCat
        End If

        '-------------------------------------------------------------------------
        ' Calcolo area totale del filtro meno il supporto e cestello
        Dim geometriaEFF As Object : geometriaEFF = ((fintw / 1000) * finth / 1000) - AreaCestello - AreaFiltro + 0.0324
        '20 - Catalizzatore Pt x ml (10 g/mq)
        If geometriaEFF > 0.15 Then
            ' Net coated area is the gross interior area less the pockets and both strips, plus a
            ' fixed 0.0324. Only values above 0.15 m² receive catalyst weight and price; smaller
            ' ones leave PesoInfCat at zero.
            PesoInfCat = geometriaEFF * FA_MATID(filterid, 10)

            PrezzoTotale = PrezzoTotale + FA_I_MATPR(filterid, 10) * PesoInfCat
        End If

        '21 - Griglie anteriori e posteriore Colossalis 25% SuS
        If finth > 1500 Then
            ' Only units taller than 1500 mm get mesh, and geoaux trims 4 mm from the height.
            Dim geoaux : geoaux = finth - 4
            Dim ColossalisKgmq As Integer : ColossalisKgmq = 164
            ' Fix truncates the panel count: 5 width entries give 2 panels, while 2 entries give 0
            ' and therefore no mesh weight or cost.
            PesoRetina = ((((geoaux / 1000) * ColossalisKgmq) / 1000) * FA_MATID(filterid, 20) * Fix((ncoly - 1) / 2))
            PrezzoTotale = PrezzoTotale + FA_I_MATPR(filterid, 20) * PesoRetina
        End If

        Dim Q_alluminio As Double

        '--------------------------
        If oArg.Item(1) = "PREZZO" Then
            ' PrezzoTotale has accumulated material price times component weight across every
            ' section above.
            sFATASCHE = Me.O.ToRound(PrezzoTotale, 2, 0.5)

        ElseIf oArg.Item(1) = "TIMEA" Then
            ' Each curve takes the gross interior area in m² (height times width divided by 10^6),
            ' and its result Q becomes 60*Q/1000 before rounding.
            If ispareti Then

                If Not TimeFai Then
                    ' A rational fit: the area divided by a quadratic in the area.
                    Dim coefA As Double = -0.0000375996465521025#
                    Dim coefB As Double = 0.00190876294037816#
                    Dim coefC As Double = 0.000923343453454553#
                    Dim areaMq As Object = (finth / 1000 * fintw) / 1000
                    Q_alluminio = areaMq / (coefA + (coefB * areaMq) - (coefC * areaMq ^ 2))

                Else
                    ' A ninth-degree polynomial in the gross area, used when mtpid is 34.
                    Dim coefA As Double = 0.00426711355069714#
                    Dim coefB As Double = -0.165696325266644#
                    Dim coefC As Double = 2.63074914450531#
                    Dim coefD As Double = -21.90363239359#
                    Dim coefE As Double = 101.167179914348#
                    Dim coefF As Double = -245.331229638063#
                    Dim coefG As Double = 229.214415755002#
                    Dim coefH As Double = 86.6148244163953#
                    Dim coefI As Double = -17.740081740937#
                    Dim coefL As Double = 159.410340050631#
                    Dim areaMq As Object = (finth / 1000 * fintw) / 1000
                    Q_alluminio = coefA * areaMq ^ 9 + coefB * areaMq ^ 8 + coefC * areaMq ^ 7 + coefD * areaMq ^ 6 + coefE * areaMq ^ 5 + coefF * areaMq ^ 4 + coefG * areaMq ^ 3 + coefH * areaMq ^ 2 + coefI * areaMq + coefL

                End If

            Else

                ' A seventh-degree polynomial, used for filter types other than 1 and 3.
                Dim coefA As Double = -0.0293574234060132#
                Dim coefB As Double = 1.28052575572281#
                Dim coefC As Double = -21.997579469293#
                Dim coefD As Double = 188.105214255578#
                Dim coefE As Double = -826.246429092259#
                Dim coefF As Double = 1685.85837752661#
                Dim coefG As Double = -640.157295701747#
                Dim coefH As Double = 346.0954322422#
                Dim areaMq As Object = (finth / 1000 * fintw) / 1000

                Q_alluminio = coefA * areaMq ^ 7 + coefB * areaMq ^ 6 + coefC * areaMq ^ 5 + coefD * areaMq ^ 4 + coefE * areaMq ^ 3 + coefF * areaMq ^ 2 + coefG * areaMq + coefH

            End If

            ' ToRound gets 0 as its second argument here, where the price and weight results pass
            ' 2.
            sFATASCHE = Me.O.ToRound((60 * Q_alluminio) / 1000, 0, 0.5)

        ElseIf oArg.Item(1) = "TIMEL" Then

            If ispareti Then

                If Not TimeFai Then
                    Dim coefA As Double = -1020642.9616117#
                    Dim coefB As Double = 1347297.11750357#
                    Dim coefC As Double = -616718.754969879#
                    Dim coefD As Double = 121070.501829935#
                    Dim coefE As Double = -9632.37857451118#
                    Dim coefF As Double = 439.808468056053#

                    ' Unlike the other curves, this fifth-degree fit uses the gross area less the
                    ' pocket area, and Abs keeps it non-negative when the pockets exceed the
                    ' interior.
                    Dim areaNetta As Object = Abs((finth / 1000 * fintw) / 1000 - AreaCestello)

                    ' prima era in mm...occorre in metri
                    Q_alluminio = coefA * areaNetta ^ 5 + coefB * areaNetta ^ 4 + coefC * areaNetta ^ 3 + coefD * areaNetta ^ 2 + coefE * areaNetta + coefF
                Else
                    ' An eighth-degree polynomial in the gross area, used when mtpid is 34.
                    Dim coefA As Double = -0.000936614349746937#
                    Dim coefB As Double = 0.0734828242457791#
                    Dim coefC As Double = -1.83226824486807#
                    Dim coefD As Double = 21.5097170342013#
                    Dim coefE As Double = -133.730283208839#
                    Dim coefF As Double = 450.085754973567#
                    Dim coefG As Double = -777.619804414852#
                    Dim coefH As Double = 657.701873860823#
                    Dim coefI As Double = 22.248934919505#
                    Dim areaMq As Object = (finth / 1000 * fintw) / 1000


                    Q_alluminio = coefA * areaMq ^ 8 + coefB * areaMq ^ 7 + coefC * areaMq ^ 6 + coefD * areaMq ^ 5 + coefE * areaMq ^ 4 + coefF * areaMq ^ 3 + coefG * areaMq ^ 2 + coefH * areaMq + coefI

                End If

            Else

                Dim s1 As Double = 87.5568570210338#
                Dim s2 As Double = -0.0264911286704582#
                Dim areaMq As Object = (finth / 1000 * fintw) / 1000

                ' A power law whose exponent scales with the area: at 1 m² it gives 87.56, and at
                ' 2 m² it gives 87.56*2^(-0.053), about 84.4, which becomes 60*84.4/1000 = 5.06
                ' and rounds to 5.
                Q_alluminio = s1 * areaMq ^ (s2 * areaMq)
            End If
            sFATASCHE = Me.O.ToRound((60 * Q_alluminio) / 1000, 0, 0.5)

        ElseIf oArg.Item(1) = "PESO" Then
            ' PESO and PESOC return the same sum of the component weights computed above.
            Dim PesoTotale As Double = PesoCestello + PesoSupCat + PesoInfCat + PesoTot + PesoRetina
            sFATASCHE = Me.O.ToRound(PesoTotale, 2, 0.5)
        ElseIf oArg.Item(1) = "PESOC" Then
            Dim PesoTotale As Double = PesoCestello + PesoSupCat + PesoInfCat + PesoTot + PesoRetina
            sFATASCHE = Me.O.ToRound(PesoTotale, 2, 0.5)
        End If

        ' Set for every mode, including unrecognized ones that return the empty string.
        oArg.Command = "/OK"

        Return sFATASCHE

    End Function

End Class
