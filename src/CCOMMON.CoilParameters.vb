' Computes one coil parameter, chosen by the name in the argument's first item: a model type for
' "FUNZ", tube thickness for "SPESSTUBI" or fin thickness for "SPESSALE". The value read from
' "SE.CO1.OUT.FAB.fabid" decides how the source is decoded. For 99 or 20 it parses a delimited
' coil name, for 40 it reads the tenth dot field and separate thickness values, and for 53 it maps
' single characters at fixed positions through lookup tables. Thickness results pass through
' FA_SVirgoleCHAR_I, the text is returned and oArg.Command is set to "/OK".
Imports System.Data.OleDb
Imports ADODB
Imports SELLENIX.CFunzioniSupplementari
Imports Magic.ModernUI.Compatibility
Imports SELLENIX.StatusBarManager
Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    'DESCRIZIONE: Funzione che permette il calcolo del parametro passato con l'argomento
    'INPUT: codice del parametro e i dati
    Public Function FA_ParametriBA(ByVal oArg As Object)
        ' The parameter name is the argument's first item; a name other than FUNZ, SPESSTUBI or
        ' SPESSALE leaves the result empty.
        Dim sNomeParam As String
        sNomeParam = oArg.Item(1)
        Dim sTipoModello As String = ""
        Dim sCodifica As String = ""
        Dim sCapienza As String = ""
        Dim sClasse As String = ""
        Dim sSpessori As String = ""
        ' Any phase other than 99, 20, 40 or 53 skips every branch and returns an empty string.
        Dim lFase As Object = O.GetValue("SE.CO1.OUT.FAB.fabid")
        If lFase = 99 Or lFase = 20 Then
            ' Class ERC reads the KVT2 name, ERH the KVT1 name and any other class the plain coil
            ' name.
            sClasse = O.GetValue("SE.OUT.classkz")
            If sClasse = "ERC" Then
                sCapienza = O.GetValue("SE.CO1.OUT.KVT2.wtname")
            ElseIf sClasse = "ERH" Then
                sCapienza = O.GetValue("SE.CO1.OUT.KVT1.wtname")
            Else
                sCapienza = O.GetValue("SE.CO1.OUT.wtname")
            End If
            'ESTRAGGO Tipo Modello
            If sNomeParam = "FUNZ" Then ' PREVENTIVO
                ' Takes the second space-separated token, so the name needs at least two tokens;
                ' e.g. a token "12AC" ends with "AC" and gives H2O.
                sCodifica = StringEx.Split(sCapienza.ToString, " ", False)(1)
                ' No text can end with two of these suffixes, so at most one test matches; with no
                ' match the model type stays empty.
                If sCodifica.EndsWith("AC") Then sTipoModello = "H2O"
                If sCodifica.EndsWith("AS") Then sTipoModello = "H2OSR"
                If sCodifica.EndsWith("COND") Then sTipoModello = "CONDE"
                If sCodifica.EndsWith("VAP") Then sTipoModello = "VAPOR"
                If sCodifica.EndsWith("AR") Then sTipoModello = "H2O"
                If sCodifica.EndsWith("ED") Then sTipoModello = "FREON"
                If sCodifica.EndsWith("OIL") Then sTipoModello = "OLIO"
                If sTipoModello = "VAPOR" Then
                    ' Steam coils are split by the ListID result: 0 gives VAPOV, anything else
                    ' gives VAPOO.
                    If O.ListID("SE.CO1.AC", "OUT.textext", "LCOLL") = 0 Then
                        sTipoModello = "VAPOV"
                    Else
                        sTipoModello = "VAPOO"
                    End If
                End If
            End If

            If sNomeParam = "SPESSTUBI" Then ' DISTINTA TAGLIO VETRO NR34
                ' The four-character "(x2)" marker is removed first so that the split below lands
                ' on the thickness pair.
                If sCapienza.Contains("(x2)") Then sCapienza = sCapienza.Remove(sCapienza.IndexOf("(x2)"), 4)
                ' The text after "(" holds two values separated by "-": the part after the dash is
                ' the tube thickness, the part before it is the fin thickness.
                Dim sTemp As String = StringEx.Split(sCapienza.ToString, "(", False)(1)
                Dim sTemp2 As String = StringEx.Split(sTemp, "-", False)(1)
                sTipoModello = FA_SVirgoleCHAR_I(sTemp2.Trim)
            End If
            If sNomeParam = "SPESSALE" Then ' DISTINTA TAGLIO VETRO NR34
                If sCapienza.Contains("(x2)") Then sCapienza = sCapienza.Remove(sCapienza.IndexOf("(x2)"), 4)
                Dim sTemp As String = StringEx.Split(sCapienza.ToString, "(", False)(1)
                Dim sTemp2 As String = StringEx.Split(sTemp, "-", False)(0)
                sTipoModello = FA_SVirgoleCHAR_I(sTemp2.Trim)
            End If
        ElseIf lFase = 40 Then
            sCapienza = O.GetValue("SE.CO1.OUT.wtname")
            'ESTRAGGO Tipo Modello
            sCodifica = StringEx.Split(sCapienza, ".", False)(9)
            sClasse = O.GetValue("SE.OUT.classkz")
            If sNomeParam = "FUNZ" Then ' PREVENTIVO
                Select Case sCodifica
                    Case "W"
                        sTipoModello = "H2O"
                    Case "C"
                        sTipoModello = "CONDE"
                    Case "E"
                        sTipoModello = "FREON"
                    ' Codes other than W, C or E fall back to H2O.
                    Case Else
                        sTipoModello = "H2O"
                End Select
            End If
            'Gestione spessore
            If sNomeParam = "SPESSTUBI" Then
                sSpessori = O.GetValue("SE.CO1.OUT.WTP.tubethk")
                sTipoModello = FA_SVirgoleCHAR_I(sSpessori)
            End If
            If sNomeParam = "SPESSALE" Then
                sSpessori = O.GetValue("SE.CO1.OUT.WTP.finthk")
                'CORREZIONE DELLO SPESSORE ALETTE
                If sSpessori = "0,1" Or sSpessori = "0,2" Then
                    sSpessori = sSpessori & "0"
                End If
                sTipoModello = FA_SVirgoleCHAR_I(sSpessori)
            End If
        ElseIf lFase = 53 Then
            sClasse = O.GetValue("SE.OUT.classkz")
            If sClasse = "ERC" Then
                sCapienza = O.GetValue("SE.CO1.OUT.KVT2.wtname")
            ElseIf sClasse = "ERH" Then
                sCapienza = O.GetValue("SE.CO1.OUT.KVT1.wtname")
            Else
                sCapienza = O.GetValue("SE.CO1.OUT.wtname")
            End If

            'ESTRAGGO Tipo Modello
            If sNomeParam = "FUNZ" Then ' PREVENTIVO
                ' The second character of the name is a digit code from 1 to 6; the name needs at
                ' least two characters.
                sCodifica = sCapienza.Substring(1, 1)
                Select Case sCodifica
                    Case "1"
                        sTipoModello = "H2O"
                    Case "2"
                        sTipoModello = "H2OSR"
                    Case "3"
                        sTipoModello = "VAPOR"
                    Case "4"
                        sTipoModello = "FREON"
                    Case "5"
                        sTipoModello = "CONDE"
                    Case "6"
                        sTipoModello = "H2O"
                    Case Else
                        sTipoModello = "H2O"
                End Select
                If sTipoModello = "VAPOR" Then
                    If O.ListID("SE.CO1.AC", "OUT.textext", "LCOLL") = 0 Then
                        sTipoModello = "VAPOV"
                    Else
                        sTipoModello = "VAPOO"
                    End If
                End If
            End If
            'Gestione spessore
            If sNomeParam = "SPESSTUBI" Then
                Dim prof1 As String = sCapienza.Substring(2, 1)
                Select Case prof1
                    ' The third character selects the tube thickness, e.g. "G" gives 1.2; unlisted
                    ' letters give 0.35. Assigning the number to a String converts it with the
                    ' current culture's decimal separator.
                    Case "A", "E"
                        sSpessori = 0.35
                    Case "B", "J", "M"
                        sSpessori = 0.7
                    Case "C", "H", "K", "L"
                        sSpessori = 1
                    Case "D", "I"
                        sSpessori = 0.38
                    Case "F"
                        sSpessori = 0.75
                    Case "G"
                        sSpessori = 1.2
                    Case "Q"
                        sSpessori = 0.6
                    Case Else
                        sSpessori = 0.35
                End Select
                sTipoModello = FA_SVirgoleCHAR_I(sSpessori)
            End If


            If sNomeParam = "SPESSALE" Then
                ' The fourth character selects the fin thickness, e.g. "G" gives 0.23; unlisted
                ' letters give 0.12. The name needs at least four characters.
                Dim prof2 As String = sCapienza.Substring(3, 1)
                Select Case prof2
                    Case "A", "C", "E", "H", "K", "N"
                        sSpessori = 0.12
                    Case "B", "F", "L", "O"
                        sSpessori = 0.18
                    Case "D", "M", "P", "Q"
                        sSpessori = 0.11
                    Case "G"
                        sSpessori = 0.23
                    Case "I", "J"
                        sSpessori = 0.15
                    Case Else
                        sSpessori = 0.12
                End Select
                sTipoModello = FA_SVirgoleCHAR_I(sSpessori)
            End If

        End If
        ' An empty string is returned whenever no branch set a value.
        FA_ParametriBA = sTipoModello
        ' "/OK" is set only when the function reaches its end; a name too short for the splits or
        ' substrings above stops it before this line.
        oArg.Command = "/OK"
    End Function
End Class
