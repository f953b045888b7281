' Two cost routines each build a set of flat panels from dimensions. Each panel's area in square
' metres is multiplied by FA_MATID(material, column) to give a quantity. FA_I_MATPR(material,
' column) times that quantity is added to a running price, and the quantities are summed as the
' weight. Item 1 of the argument chooses which total is rounded and returned: "PREZZO" for price
' or "PESO" for weight. Both routines set oArg.Command to "/OK" before returning.
Partial Friend Class CCOMMON

    ''' <summary>
    ''' Sizes come from item 2 (used for the lower flanges, web and support) and from the stored
    ''' width and depth outputs; every panel here uses material code matid with column 10.
    ''' </summary>
    Public Function FA_Bocca_Lupo(oArg)

        Dim FA_Margine = ""
        Dim Tipo = oArg.Item(1)
        Dim Dimensione1 = oArg.Item(2)

        Dim Larghezza_E1 = O.GetValue("SC.OUT.width")
        Dim Profondita_E1 = O.GetValue("SC.OUT.depth")
        Dim cod_mat = O.GetValue("SC.INP.matid")

        Dim altezza
        Dim larghezza
        Dim prezzodef As Double
        Dim pesodef As Double

        Dim spessore_Ala_inferiore As Double
        Dim spessore_Ala_superiore As Double
        Dim spessore_Anima As Double
        Dim spessore_Schiena As Double
        Dim spessore_Supporto As Double
        Dim spessore_Piano_superiore As Double  'PIANO SUPERIORE


        altezza = Dimensione1
        larghezza = Profondita_E1

        ' Millimetres are divided by 1000 before multiplying. With Dimensione1 = 500 and depth
        ' 400, the area is 0.2 m², doubled to 0.4 for the two flanges, then scaled by FA_MATID.
        spessore_Ala_inferiore = ((altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat, 10)) * 2)

        prezzodef = prezzodef + (FA_I_MATPR(cod_mat, 10) * spessore_Ala_inferiore)


        ' The upper flange is a single panel, 60 larger in width and 80 larger in depth.
        altezza = Larghezza_E1 + 60
        larghezza = Profondita_E1 + 80

        spessore_Ala_superiore = (altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat, 10))

        prezzodef = prezzodef + (FA_I_MATPR(cod_mat, 10) * spessore_Ala_superiore)


        altezza = 60
        larghezza = Profondita_E1

        spessore_Piano_superiore = ((altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat, 10)) * 2)

        prezzodef = prezzodef + (FA_I_MATPR(cod_mat, 10) * spessore_Piano_superiore)


        altezza = 60
        larghezza = Dimensione1

        spessore_Anima = ((altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat, 10)) * 2)

        prezzodef = prezzodef + (FA_I_MATPR(cod_mat, 10) * spessore_Anima)


        altezza = 150
        larghezza = Larghezza_E1 + 60

        spessore_Schiena = ((altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat, 10)) * 2)

        prezzodef = prezzodef + (FA_I_MATPR(cod_mat, 10) * spessore_Schiena)


        ' Support panels are 10 smaller than the opening in both directions. The quantity holds
        ' one panel, and the pair is counted by the factor 2 here and in the weight sum.
        altezza = Dimensione1 - 10
        larghezza = Larghezza_E1 - 10

        spessore_Supporto = (altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat, 10))

        prezzodef = prezzodef + (FA_I_MATPR(cod_mat, 10) * spessore_Supporto * 2)

        '************************************************************************************


        '=== PESO E PREZZO ===========================================================


        pesodef = spessore_Ala_inferiore + spessore_Ala_superiore + spessore_Anima + spessore_Schiena + (spessore_Supporto * 2) + spessore_Piano_superiore

        ' The 1.8 surcharge for material 6 is applied only to the price, after all parts are
        ' summed; the weight is unaffected.
        If cod_mat = 6 Then prezzodef *= 1.8

        ' Any other Tipo leaves the result as an empty string, while "/OK" is still reported.
        Select Case Tipo
            Case "PREZZO"

                FA_Margine = O.ToRound(prezzodef, 0, 0.5)

            Case "PESO"

                FA_Margine = O.ToRound(pesodef, 0, 0.5)

        End Select

        oArg.Command = "/OK"
        Return FA_Margine

    End Function


    Public Function FA_Carter(oArg)

        Dim FA_Margine = ""
        Dim Tipo = oArg.Item(1)

        Dim cod_mat_Schiena
        Dim cod_mat_Shelf
        Dim altezza

        Dim larghezza
        Dim prezzodef As Double
        Dim pesodef As Double
        Dim spessore_Schiena_Nicchione As Double
        Dim spessore_Shelf As Double
        Dim Elaborazione
        Dim Postazione_actid
        Dim Larghezza_E1
        Dim Profondita_E1


        ' Both codes start from i_MATID; the Select below then always reassigns cod_mat_Shelf, and
        ' codes other than 1, 2 and 6 fall back to 143.
        cod_mat_Schiena = i_MATID
        cod_mat_Shelf = i_MATID

        Elaborazione = O.ExecuteString("{MI:GETACTID;RT}")
        Postazione_actid = O.ExecuteString("{MI:GETACTID;AC}")

        ' The RT activity id obtained above forms the key prefix, so id 3 reads "RT3.OUT.width"
        ' and "RT3.OUT.height".
        Larghezza_E1 = O.GetValue("RT" & Elaborazione & ".OUT.width")
        Profondita_E1 = O.GetValue("RT" & Elaborazione & ".OUT.height")


        Select Case cod_mat_Schiena
            Case 1
                cod_mat_Shelf = 143
            Case 2
                cod_mat_Shelf = 145
            Case 6
                cod_mat_Shelf = 163
            Case Else
                cod_mat_Shelf = 143
        End Select


        '=== COMPONENTI =========================================================================

        '=== SCHIENA CON NICCHIONE ====================================================================

        altezza = Profondita_E1 + 90

        larghezza = Larghezza_E1 + 90


        ' The back panel uses the mapped cod_mat_Shelf with column 8 and is 90 larger each way, so
        ' 600 by 800 gives 0.69 × 0.89 = 0.6141 m² before the factor.
        spessore_Schiena_Nicchione = altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat_Shelf, 8)

        prezzodef = prezzodef + (FA_I_MATPR(cod_mat_Shelf, 8) * spessore_Schiena_Nicchione)

        '===========================================================================================


        '=== INNER SHELF ====================================================================

        altezza = 150
        larghezza = 70


        ' The inner shelf is a fixed 150 by 70 panel (0.0105 m²), priced on the unmapped i_MATID
        ' code with column 20.
        spessore_Shelf = altezza / 1000 * larghezza / 1000 * FA_MATID(cod_mat_Schiena, 20)


        prezzodef = prezzodef + (FA_I_MATPR(cod_mat_Schiena, 20) * spessore_Shelf)

        '===========================================================================================

        '=== PESO E PREZZO ========================================================================='

        pesodef = spessore_Schiena_Nicchione + spessore_Shelf

        Select Case Tipo
            Case "PREZZO"
                FA_Margine = O.ToRound(prezzodef, 0, 0.5)
            Case "PESO"
                FA_Margine = O.ToRound(pesodef, 0, 0.5)
        End Select
        oArg.Command = "/OK"
        Return FA_Margine

    End Function
End Class
