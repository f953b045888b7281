' Computes quantities, weights, prices and part codes for humidifier components. Each function
' reads configuration values through O.GetValue, combines them with fixed offsets and the i_MATKG
' and FA_I_MATPR lookups, and returns a value selected by oArg.Item(1), and for one function also
' oArg.Item(2). The functions share no state beyond the O value store and these lookup helpers, so
' they can be called in any order. Each one sets oArg.Command to "/OK" before returning, and most
' round numeric results to two decimals through O.ToRound.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports System.Data
Imports System.Windows.Forms
Imports System.Math

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Returns a rounded quantity from the interior width and height reduced by fixed margins,
    ''' multiplied by the i_MATKG value for material CO.INP.matid5 at depth CO.OUT.wdepth.
    ''' </summary>
    Function FA_PACCO_CARTA(ByVal oArg) As Object

        Dim dimx = O.GetValue("SE.OUT.intwidth")
        Dim dimy = O.GetValue("SE.OUT.intheight")
        Dim spessore = O.GetValue("CO.OUT.wdepth")
        Dim m_mat3 = O.GetValue("CO.INP.matid5")

        ' Height minus 142 in total, so dimy 1000 gives areamat 858.
        Dim areamat = (dimy - 52) - 90
        ' Width minus 24 in total, so dimx 1200 gives Lunghezza 1176.
        Dim Lunghezza = (dimx - 12) - 12
        ' Both sizes are divided by 1000 before multiplying, so 858 and 1176 give 0.858 × 1.176 ≈
        ' 1.009, times the i_MATKG factor.
        Dim qta = (areamat / 1000 * Lunghezza) / 1000 * i_MATKG((m_mat3), (spessore))

        FA_PACCO_CARTA = O.ToRound(qta, 2, 0.5)

        oArg.Command = "/OK"
        Return FA_PACCO_CARTA
    End Function

    ''' <summary>
    ''' Returns an adapter code string chosen by the selector in Item(1). "T" uses CO.OUT.medte, and
    ''' "R" uses the connection size and SC.INP.comode. Any selector or value that matches no case
    ''' returns an empty string.
    ''' </summary>
    Function FA_TAdapter(ByVal oArg) As Object
        Dim Estr = oArg.Item(1)

        Dim TAdapterCode As String = ""

        Dim T As Double = O.GetValue("CO.OUT.medte")
        Dim Conin As Double = O.GetValue("CO.OUT.conin")
        Dim Size As Double = O.GetValue("SC.OUT.consize")
        Dim Ree_Type As Double = O.GetValue("SC.INP.comode")


        Select Case Estr

            Case "T" '0=dritta 1= a squadra 2= esterno

                ' A T value strictly between 0 and 100 matches neither branch, so the code stays
                ' empty.
                If T <= 0 Then
                    TAdapterCode = "0378284102"
                ElseIf T >= 100 Then
                    ' The first code is used only when Conin is at most 50 and the mode is 0. Any
                    ' other combination with T of 100 or more gets the second code.
                    If Conin <= 50 And Ree_Type = 0 Then
                        TAdapterCode = "0372249002"
                    Else
                        TAdapterCode = "0372336180"
                    End If
                End If

            Case "R"
                ' In mode 0, sizes 15 to 50 map to numeric codes and sizes 65 to 150 map to flange
                ' names. Every other mode maps all listed sizes to flange names. An unlisted size,
                ' for example 45, leaves the code empty.
                If Ree_Type = 0 Then
                    Select Case Size
                        Case 15
                            TAdapterCode = "0361951015"
                        Case 20
                            TAdapterCode = "0361951020"
                        Case 25
                            TAdapterCode = "0361951025"
                        Case 32
                            TAdapterCode = "0361951032"
                        Case 40
                            TAdapterCode = "0361951040"
                        Case 50
                            TAdapterCode = "0361951050"
                        Case 65
                            TAdapterCode = "Flange-DN65-PN10-16"
                        Case 80
                            TAdapterCode = "Flange-DN80-PN10-16"
                        Case 100
                            TAdapterCode = "Flange-DN100-PN10-16"
                        Case 125
                            TAdapterCode = "Flange-DN125-PN10-16"
                        Case 150
                            TAdapterCode = "Flange-DN150-PN10-16"
                    End Select

                Else
                    Select Case Size
                        Case 15
                            TAdapterCode = "Flange-DN15-PN10-16"
                        Case 20
                            TAdapterCode = "Flange-DN20-PN10-16"
                        Case 25
                            TAdapterCode = "Flange-DN25-PN10-16"
                        Case 32
                            TAdapterCode = "Flange-DN32-PN10-16"
                        Case 40
                            TAdapterCode = "Flange-DN40-PN10-16"
                        Case 50
                            TAdapterCode = "Flange-DN50-PN10-16"
                        Case 65
                            TAdapterCode = "Flange-DN65-PN10-16"
                        Case 80
                            TAdapterCode = "Flange-DN80-PN10-16"
                        Case 100
                            TAdapterCode = "Flange-DN100-PN10-16"
                        Case 125
                            TAdapterCode = "Flange-DN125-PN10-16"
                        Case 150
                            TAdapterCode = "Flange-DN150-PN10-16"
                    End Select
                End If

            Case Else
                TAdapterCode = ""
        End Select


        FA_TAdapter = TAdapterCode

        oArg.Command = "/OK"
        Return FA_TAdapter
    End Function

    ''' <summary>
    ''' Returns True when any nonzero input material or thickness differs from its GD.CQ reference
    ''' value, and False otherwise.
    ''' </summary>
    Function FA_PANN_SPECIALE(ByVal oArg) As Object
        Dim specialmat As Boolean = False
        Dim matid2 = O.GetValue("SE.INP.matid2")
        Dim thk2 = O.GetValue("SE.INP.thk2")
        Dim matid3 = O.GetValue("SE.INP.matid3")
        Dim thk3 = O.GetValue("SE.INP.thk3")
        Dim matid6 = O.GetValue("SE.INP.matid6")

        Dim matid2_GD = O.GetValue("GD.CQ.matid2")
        Dim thk2_GD = O.GetValue("GD.CQ.thk2")
        Dim matid3_GD = O.GetValue("GD.CQ.matid3")
        Dim thk3_GD = O.GetValue("GD.CQ.thk3")
        Dim matid6_GD = O.GetValue("GD.CQ.matid6")

        Dim classkz = O.GetValue("SE.OUT.classkz")

        ' For class "WB", the sixth material is read from SE.CO1.INP.matid4 but is still compared
        ' with GD.CQ.matid6.
        If classkz = "WB" Then
            matid6 = O.GetValue("SE.CO1.INP.matid4")
        End If

        ' A zero input is treated as not set and never marks the panel as special. For example,
        ' thk2 = 30 against a reference of 25 returns True.
        If matid2 <> 0 And matid2 <> matid2_GD Then specialmat = True
        If thk2 <> 0 And thk2 <> thk2_GD Then specialmat = True

        If matid3 <> 0 And matid3 <> matid3_GD Then specialmat = True
        If thk3 <> 0 And thk3 <> thk3_GD Then specialmat = True

        If matid6 <> 0 And matid6 <> matid6_GD Then specialmat = True

        FA_PANN_SPECIALE = specialmat
        oArg.Command = "/OK"
        Return FA_PANN_SPECIALE
    End Function

    ''' <summary>
    ''' Computes the weight of two steel parts and sums their priced cost. Item(1) "PREZZO" returns
    ''' the price, "PESO" returns the combined weight, and any other selector returns an empty
    ''' string.
    ''' </summary>
    Function FA_UMI_VAPORE(ByVal oArg) As Object
        FA_UMI_VAPORE = ""
        Dim Estr = oArg.Item(1)
        Dim Peso01 As Double = 0
        Dim ConsMAT01 As Double = 0
        Dim PREZZOMAT01 As Double = 0
        Dim DimX = O.GetValue("SE.OUT.intwidth")
        Dim DimY = O.GetValue("SE.OUT.intheight")

        Dim Type = O.GetValue("CO.INP.Type")
        Dim spessore As Object
        Dim Lunghezza As Object

        Select Case Type

            ' Types 0, 1 and 2 run the same calculation: two fixed parts per unit, scaled by the
            ' CO.OUT.lzqta count.
            Case 0
                Dim NR_Fld = O.GetValue("CO.OUT.lzqta")

                'BASE RESISTENZA
                spessore = 100
                Lunghezza = 140
                ' 100/1000 × 140/1000 = 0.014, times the i_MATKG factor and the unit count, gives
                ' the base weight. The price adds FA_I_MATPR times that weight.
                Peso01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(2, 15)) * NR_Fld
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 15) * Peso01)


                'PASSARELLA LATERALE
                spessore = 187
                Lunghezza = 240
                ConsMAT01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(2, 20)) * NR_Fld
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 20) * ConsMAT01)

            Case 1
                Dim NR_Fld = O.GetValue("CO.OUT.lzqta")

                'BASE RESISTENZA
                spessore = 100
                Lunghezza = 140
                Peso01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(2, 15)) * NR_Fld
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 15) * Peso01)


                'PASSARELLA LATERALE
                spessore = 187
                Lunghezza = 240
                ConsMAT01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(2, 20)) * NR_Fld
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 20) * ConsMAT01)

            Case 2
                Dim NR_Fld = O.GetValue("CO.OUT.lzqta")

                'BASE RESISTENZA
                spessore = 100
                Lunghezza = 140
                Peso01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(2, 15)) * NR_Fld
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 15) * Peso01)


                'PASSARELLA LATERALE
                spessore = 187
                Lunghezza = 240
                ConsMAT01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(2, 20)) * NR_Fld
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 20) * ConsMAT01)

            ' Type 3 sizes the first part from the interior height and applies no count. DimY 1000
            ' gives 990/1000 × 144/1000 = 0.14256 times the factor.
            Case 3

                '----------------------------------------------------
                'SPESSORE LASTRA PER TUTTE LE LUNGHEZZE 
                'IMPOSTAREA UNA LARGHEZZA
                '----------------------------------------------------

                spessore = DimY - 10
                Lunghezza = 144

                Peso01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(1, 15))
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(1, 15) * Peso01)

                '----------------------------------------------------
                'SPESSORE PASSARELLA PER TUTTE LE LUNGHEZZE 
                'IMPOSTAREA UNA LARGHEZZA
                '----------------------------------------------------

                spessore = 200
                Lunghezza = 170

                ConsMAT01 = ((((spessore / 1000) * Lunghezza) / 1000) * i_MATKG(1, 20))
                PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(1, 20) * ConsMAT01)

        End Select

        ' Any type outside 0 to 3 leaves every total at zero, so both selectors return 0.
        If Estr = "PREZZO" Then
            FA_UMI_VAPORE = O.ToRound(PREZZOMAT01, 2, 0.5)
        ElseIf Estr = "PESO" Then
            FA_UMI_VAPORE = O.ToRound(Peso01 + ConsMAT01, 2, 0.5)
        End If

        oArg.Command = "/OK"
        Return FA_UMI_VAPORE
    End Function

    ''' <summary>
    ''' Prices or weighs a grid covering the interior length × height, counted twice. Item(1)
    ''' selects "PREZZO", "PESO", or an empty string for anything else.
    ''' </summary>
    Function FA_HUMIFOG(ByVal oArg) As Object

        FA_HUMIFOG = ""
        Dim Estr = oArg.Item(1)
        Dim Peso01 As Double = 0
        Dim ConsMAT01 As Double = 0
        Dim PREZZOMAT01 As Double = 0

        Dim DimX = O.GetValue("SE.OUT.intlength")
        Dim DimY = O.GetValue("SE.OUT.intheight")

        Dim LXgriglia = DimX
        Dim HYgriglia = DimY


        ' Heights below 1100 use the lighter material parameters, and 1100 or more use the heavier
        ' ones. For example, 2000 × 1000 gives 2.0 × 1.0 × factor × 2.
        If HYgriglia < 1100 Then
            Peso01 = (((LXgriglia / 1000) * HYgriglia) / 1000) * i_MATKG(2, 1.5) * 2
            PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 15) * Peso01)
        Else
            Peso01 = (((LXgriglia / 1000) * HYgriglia) / 1000) * i_MATKG(2, 2) * 2
            PREZZOMAT01 = PREZZOMAT01 + (FA_I_MATPR(2, 20) * Peso01)
        End If

        If Estr = "PREZZO" Then
            FA_HUMIFOG = O.ToRound(PREZZOMAT01, 2, 0.5)
        ElseIf Estr = "PESO" Then
            ' ConsMAT01 stays zero in this function, so the weight returned is the grid weight
            ' alone.
            FA_HUMIFOG = O.ToRound(Peso01 + ConsMAT01, 2, 0.5)
        End If

        oArg.Command = "/OK"
        Return FA_HUMIFOG
    End Function

    ''' <summary>
    ''' Picks one entry from a dash-separated string in Item(1), using the 1-based position in
    ''' Item(2), depending on CO.INP.Type. It returns "" when the string has fewer parts than
    ''' requested, "SPECIALE" or "ERROR" in the listed cases, and "ERROR" on any exception.
    ''' </summary>
    Function FA_GET_LANCIA(ByVal oArg) As Object
        Dim numero_stringa As Object
        Dim Spln As Object
        Dim Nlan As Object

        Spln = oArg.Item(1)
        Nlan = oArg.Item(2)
        Dim thk = 0
        Try
            ' Counts the dash-separated parts. With "A-B" and Nlan 3, the count is 2, so "" is
            ' returned.
            thk = Split(Spln, "-").Length
            If thk < Nlan Then Return ""

            Dim type = O.GetValue("CO.INP.Type")

            If type = 3 Then
                If Spln <> "" Then
                    ' Type 3 ignores Nlan and takes the second dash part, then the text after its
                    ' first underscore. "A-B_7" gives "B_7" and then "7". A part with no
                    ' underscore raises an index error, which returns "ERROR".
                    If Split(Spln, "-").Count > 1 Then

                        numero_stringa = Trim(Split(Spln, "-")(1))

                        Return Trim(Split(numero_stringa, "_")(1))
                    Else
                        Return "SPECIALE"
                    End If
                Else
                    Return "ERROR"
                End If
            ElseIf type = 0 Then
                If Spln <> "" Then
                    ' Type 0 returns the Nlan-th part, trimmed. "X - Y" with Nlan 2 gives "Y".
                    ' Nlan 0 indexes -1 and ends in "ERROR".
                    Return Trim(Split(Spln, "-")(Nlan - 1))
                Else
                    Return "ERROR"
                End If
            Else
                Return "ERROR"
            End If

        Catch ex As Exception
            Return "ERROR"
        Finally
            ' The Finally block sets the command on every return path, including the early ""
            ' return and the error returns.
            oArg.Command = "/OK"
        End Try
    End Function

End Class
