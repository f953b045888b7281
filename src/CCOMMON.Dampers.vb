' Converts requested tank lengths and damper heights or sizes into stepped catalogue values,
' reading extra configuration through O with GetValue and ExecuteString. The public functions that
' take oArg read their inputs from oArg.Item(n), return the computed value and set oArg.Command to
' "/OK", or to "/ERRORE" when the result prints as blank. Most of them first pass numeric text
' through Sistema_Virgole so that the decimal separator matches the current culture. The later
' numeric comparisons and arithmetic then run on that text through late-bound conversion.
' FA_Serranda_S_H chains a table lookup into a recursive correction driven by air velocity.
Imports System.Math
Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    ''' <summary>
    ''' The branch is chosen by CPL and the class read from O. When CPL is 1, type VTS uses its own
    ''' table and every other type derives the length from intlength. Otherwise a non-positive input
    ''' gives 0, and any other input goes through one of two tables chosen by class.
    ''' </summary>
    Public Function FA_Vasca_Lunghezza(ByVal oArg As Object) As Object
        Dim Lunghezza = oArg.Item(1)
        Lunghezza = Me.Sistema_Virgole(Lunghezza)
        Dim LuceNetta = O.GetValue("SE.OUT.IntWidth")
        Dim Med As String

        Dim CPL As Double
        ' The field value is converted with O.ToVal, and only the exact value 1 selects the first
        ' branch.
        CPL = O.ToVal(O.ExecuteString("{MI:ACFIELD;SE.SC;OUT.ClassKz;TW;INP.pint;NF}"))
        If CPL = 1 Then
            Dim Tipo As String
            Tipo = O.ExecuteString("{MI:ACFIELD;SE.SC;OUT.ClassKz;TW;OUT.name}")
            If Tipo = "VTS" Then
                ' Each band rounds up to its upper bound, so 300 gives 405. Beyond 1205 the input
                ' is rounded to tens and 5 is subtracted, so 1300 gives 1295. Math.Round rounds
                ' halves to even, so 1245 gives 124, which yields 1235.
                If Lunghezza < 245 Then
                    FA_Vasca_Lunghezza = 245
                ElseIf Lunghezza < 405 Then
                    FA_Vasca_Lunghezza = 405
                ElseIf Lunghezza < 565 Then
                    FA_Vasca_Lunghezza = 565
                ElseIf Lunghezza < 725 Then
                    FA_Vasca_Lunghezza = 725
                ElseIf Lunghezza < 885 Then
                    FA_Vasca_Lunghezza = 885
                ElseIf Lunghezza < 1045 Then
                    FA_Vasca_Lunghezza = 1045
                ElseIf Lunghezza < 1205 Then
                    FA_Vasca_Lunghezza = 1205
                Else
                    FA_Vasca_Lunghezza = (Round(Lunghezza / 10) * 10) - 5
                End If
            Else
                ' This result ignores the requested length unless the class is ERH or WTH.
                FA_Vasca_Lunghezza = O.GetValue("SE.out.intlength") - 70
                Med = O.GetValue("SE.OUT.classkz")
                If Med = "ERH" Or Med = "WTH" Then
                    ' Result plus 70 is always a multiple of 160. For 500: (570/160)=3.5625 rounds
                    ' up to 4, and 640−70 gives 570.
                    FA_Vasca_Lunghezza = ((Ceiling((Lunghezza + 70) / 160) * 160) - 70)
                End If
            End If
        ElseIf Lunghezza <= 0 Then
            FA_Vasca_Lunghezza = 0
        Else

            Med = O.GetValue("SE.OUT.classkz")
            ' These six classes share the BAT table. Every other class uses the ALTRO table, which
            ' agrees up to 710 and then steps to 770 and 930.
            If Med = "ERH" Or Med = "ERC" Or Med = "WTH" Or Med = "WTK" Or Med = "HK" Or Med = "KH" Then
                Med = "BAT"
            Else
                Med = "ALTRO"
            End If
            If Med = "BAT" Then
                If Lunghezza < 244 Then
                    FA_Vasca_Lunghezza = 244
                ElseIf Lunghezza < 390 Then
                    FA_Vasca_Lunghezza = 390
                ElseIf Lunghezza < 550 Then
                    FA_Vasca_Lunghezza = 550
                ElseIf Lunghezza < 710 Then
                    FA_Vasca_Lunghezza = 710
                ElseIf Lunghezza < 870 Then
                    FA_Vasca_Lunghezza = 870
                ElseIf Lunghezza < 1030 Then
                    FA_Vasca_Lunghezza = 1030
                ElseIf Lunghezza < 1190 Then
                    FA_Vasca_Lunghezza = 1190
                Else
                    ' Above 1190 the value is rounded to the nearest ten with halves to even, so
                    ' 1255 gives 1260 and 1245 gives 1240.
                    FA_Vasca_Lunghezza = Round(Lunghezza / 10) * 10
                End If
            Else
                If Lunghezza < 244 Then
                    FA_Vasca_Lunghezza = 244
                ElseIf Lunghezza < 390 Then
                    FA_Vasca_Lunghezza = 390
                ElseIf Lunghezza < 550 Then
                    FA_Vasca_Lunghezza = 550
                ElseIf Lunghezza < 710 Then
                    FA_Vasca_Lunghezza = 710
                ElseIf Lunghezza < 770 Then
                    FA_Vasca_Lunghezza = 770
                ElseIf Lunghezza < 930 Then
                    FA_Vasca_Lunghezza = 930
                Else
                    FA_Vasca_Lunghezza = Round(Lunghezza / 10) * 10
                End If
            End If

        End If
        ' "/OK" is set on every path, including the 0 result.
        oArg.Command = "/OK"
    End Function


    ''' <summary>
    ''' Each band returns a value 10 below its upper bound. That value can sit below the input, so
    ''' 355 gives 350 and 505 gives 500.
    ''' </summary>
    Public Function FA_I_Serranda_H(ByVal Lunghezza)
        Lunghezza = Me.Sistema_Virgole(Lunghezza)
        If Lunghezza <= 0 Then
            FA_I_Serranda_H = 0
        ElseIf Lunghezza < 310 Then
            FA_I_Serranda_H = 300
        ElseIf Lunghezza < 360 Then
            FA_I_Serranda_H = 350
        ElseIf Lunghezza < 460 Then
            FA_I_Serranda_H = 450
        ElseIf Lunghezza < 510 Then
            FA_I_Serranda_H = 500
        ElseIf Lunghezza < 620 Then
            FA_I_Serranda_H = 610
        ElseIf Lunghezza < 780 Then
            FA_I_Serranda_H = 770
        ElseIf Lunghezza < 940 Then
            FA_I_Serranda_H = 930
        ElseIf Lunghezza < 1100 Then
            FA_I_Serranda_H = 1090
        ElseIf Lunghezza < 1260 Then
            FA_I_Serranda_H = 1250
        ElseIf Lunghezza < 1580 Then
            FA_I_Serranda_H = 1570
        ElseIf Lunghezza < 1900 Then
            FA_I_Serranda_H = 1890
        ElseIf Lunghezza < 2220 Then
            FA_I_Serranda_H = 2210
        Else
            ' Adding 0.99999 before truncating rounds up to the next hundred. For example, 2250
            ' gives 23.49999, which becomes 23 and then 2300, while 2300 stays 2300.
            FA_I_Serranda_H = Fix((Lunghezza / 100) + 0.99999) * 100
        End If
    End Function


    ''' <summary>
    ''' Returns the larger of the two arguments as a Double. CDbl throws if either argument is not
    ''' numeric after separator normalisation.
    ''' </summary>
    Public Function FA_CHKMINLEN(ByVal oArg As Object) As Object
        Dim Arg1 = oArg.Item(1)
        Dim Arg2 = oArg.Item(2)
        Arg1 = CDbl(Sistema_Virgole(Arg1))
        Arg2 = CDbl(Sistema_Virgole(Arg2))
        FA_CHKMINLEN = Arg1
        If Arg1 < Arg2 Then FA_CHKMINLEN = (Arg2)
        oArg.Command = "/OK"
    End Function


    ''' <summary>
    ''' Item(1) picks the starting height from FA_I_Serranda_S_H. A non-empty Item(2) is treated as
    ''' a flow per hour and divided by 3600 into m3/s. Item(3) is the internal section height that
    ''' the correction must fit under.
    ''' </summary>
    Public Function FA_Serranda_S_H(ByVal oArg As Object) As Object
        Dim Tipo = oArg.Item(1)
        Dim Lunghezza = oArg.Item(2)
        Dim vPortata = oArg.item(3)
        FA_Serranda_S_H = FA_I_Serranda_S_H(Tipo)
        If Lunghezza <> Nothing Then
            Dim dBase As Double = FA_Serranda_S_H
            Dim dAltezza As Double = dBase
            Dim portata As Double = CDbl(Lunghezza) / 3600 'm3/s
            Dim dAltezzaInternaSezione As Double = vPortata
            ' Base and starting height are both the table value, so only the height grows during
            ' correction.
            FA_Serranda_S_H = FA_Serranda_S_H_Correct(portata, dBase, dAltezza, dAltezzaInternaSezione)
        End If
        If FA_Serranda_S_H.ToString.Trim = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
    End Function
    ''' <summary>
    ''' Velocity is flow divided by the area base×height, converted from millimetres to metres. For
    ''' example, 2 m3/s over 450×450 gives about 9.88. When it is below 10 and the height stays
    ''' under internal height minus 160, that height is kept. Otherwise the height is grown and the
    ''' check repeats. Recursion ends because the height strictly increases until it passes the
    ''' limit, which returns 0.1.
    ''' </summary>
    Public Function FA_Serranda_S_H_Correct(ByVal _dPortata As Double, ByVal _dBase As Double, ByVal _dAltezza As Double, ByVal _dAltezzaInternaSezione As Double)

        Dim velocita = _dPortata / ((_dBase / 1000) * _dAltezza / 1000)
        If velocita < 10 And _dAltezza < _dAltezzaInternaSezione - 160 Then
            FA_Serranda_S_H_Correct = _dAltezza

        Else
            ' Heights under 370 jump to 450, and larger heights grow in steps of 160. With an
            ' internal height of 600 and a height of 450, the next step is 610, which is over 440,
            ' so the result is 0.1.
            If _dAltezza < 370 Then
                _dAltezza = 450
            Else
                _dAltezza = _dAltezza + 160
            End If
            If _dAltezza > _dAltezzaInternaSezione - 160 Then
                FA_Serranda_S_H_Correct = 0.1
            Else
                FA_Serranda_S_H_Correct = FA_Serranda_S_H_Correct(_dPortata, _dBase, _dAltezza, _dAltezzaInternaSezione)

            End If

        End If

    End Function

    ''' <summary>
    ''' Unlike FA_I_Serranda_H, each band here returns a value above its upper bound, so 400 gives
    ''' 450 and 1000 gives 1090. Above 1420 the value rounds up to the next hundred.
    ''' </summary>
    Public Function FA_I_Serranda_S_H(ByVal Lunghezza)
        Lunghezza = Me.Sistema_Virgole(Lunghezza)
        If Lunghezza <= 0 Then
            FA_I_Serranda_S_H = 0
        ElseIf Lunghezza < 330 Then
            FA_I_Serranda_S_H = 300
        ElseIf Lunghezza < 410 Then
            FA_I_Serranda_S_H = 450
        ElseIf Lunghezza < 570 Then
            FA_I_Serranda_S_H = 610
        ElseIf Lunghezza < 720 Then
            FA_I_Serranda_S_H = 770
        ElseIf Lunghezza < 900 Then
            FA_I_Serranda_S_H = 930
        ElseIf Lunghezza < 1010 Then
            FA_I_Serranda_S_H = 1090
        ElseIf Lunghezza < 1180 Then
            FA_I_Serranda_S_H = 1250
        ElseIf Lunghezza < 1420 Then
            FA_I_Serranda_S_H = 1410
        Else
            FA_I_Serranda_S_H = Fix((Lunghezza / 100) + 0.99999) * 100
        End If
    End Function

    ''' <summary>
    ''' Same bands as FA_I_Serranda_S_H, but three bands return 600, 750 and 950 instead of 610, 770
    ''' and 930.
    ''' </summary>
    Public Function FA_I_Serranda_SS(ByVal Lunghezza)
        Lunghezza = Me.Sistema_Virgole(Lunghezza)
        If Lunghezza <= 0 Then
            FA_I_Serranda_SS = 0
        ElseIf Lunghezza < 330 Then
            FA_I_Serranda_SS = 300
        ElseIf Lunghezza < 410 Then
            FA_I_Serranda_SS = 450
        ElseIf Lunghezza < 570 Then
            FA_I_Serranda_SS = 600
        ElseIf Lunghezza < 720 Then
            FA_I_Serranda_SS = 750
        ElseIf Lunghezza < 900 Then
            FA_I_Serranda_SS = 950
        ElseIf Lunghezza < 1010 Then
            FA_I_Serranda_SS = 1090
        ElseIf Lunghezza < 1180 Then
            FA_I_Serranda_SS = 1250
        ElseIf Lunghezza < 1420 Then
            FA_I_Serranda_SS = 1410
        Else
            FA_I_Serranda_SS = Fix((Lunghezza / 100) + 0.99999) * 100
        End If
    End Function


    ''' <summary>
    ''' Mat chooses among heights derived from half the size: V1 and V2 give ss1, V3 gives ss3, and
    ''' V13 gives their sum. Any other Mat leaves 0. Any exception shows a message box and also
    ''' yields 0.
    ''' </summary>
    Public Function FA_Serranda_2T(ByVal oArg As Object) As Object
        Dim Mat = oArg.Item(1)
        Dim size = oArg.Item(2)
        Dim ss1, ss2, ss3, ss13, Altezza As Integer
        Try
            Dim Med1, Med2 As String
            Med1 = String.Empty
            Med2 = String.Empty
            If size.ToString.Trim.Length = 0 Then
                ' A blank size falls back to the sizeef value read from O.
                size = O.GetValue("SE.CO1.CAD.sizeef")
            End If
            size = Me.Sistema_Virgole(size)
            If size <= 0 Then
                Altezza = 0
            Else
                Dim sizeef As Decimal = size / 2
                ' ss1 rounds half-size plus 100 up to a multiple of 160, and ss3 rounds half-size
                ' alone. For size 500 (half 250), ss1 is 480, ss3 is 320 and ss13 is 800.
                ss1 = (Math.Ceiling((sizeef + 100) / 160)) * 160
                ss2 = ss1
                ss3 = (Math.Ceiling((sizeef) / 160)) * 160
                ' ss3 never ends up below 320 when size is positive.
                If ss3 = 160 Then
                    ss3 = 320
                End If
                Med2 = O.GetValue("UN.SE-1.OUT.classkz")
                Med1 = O.GetValue("UN.SE+1.OUT.classkz")
                ss13 = ss1 + ss3
                Select Case Mat
                    Case "V1"
                        Altezza = ss1
                    Case "V2"
                        Altezza = ss2
                    Case "V3"
                        Altezza = ss3
                    Case "V13"
                        Altezza = ss13
                End Select
            End If
        Catch ex As Exception
            Altezza = 0
            MsgBox(ex.Message, 0, "Funzione FA_Serranda_2T")
        End Try
        If Altezza.ToString.Trim = "" Then
            oArg.Command = "/ERRORE"
        Else
            FA_Serranda_2T = Altezza
            oArg.Command = "/OK"
        End If
    End Function

    Public Function FA_Serranda_H(ByVal oArg As Object) As Object
        Dim Lunghezza = oArg.Item(1)
        FA_Serranda_H = FA_I_Serranda_H(Lunghezza)
        If FA_Serranda_H.ToString.Trim = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
    End Function


    ''' <summary>
    ''' Arguments are converted to Integer. With RL "SI" the value is always truncated down to the
    ''' multiple. Otherwise it rounds up only when the remainder exceeds half. For example, with
    ''' multiple 100: 1260 gives 1300, 1250 gives 1200 and 1234 gives 1200. A multiple of 0 makes
    ''' Integer Mod throw DivideByZeroException.
    ''' </summary>
    Public Function FA_Round(ByVal oArg As Object) As Object
        Dim Lunghezza, Multiplo As Integer
        Dim RL As String
        Dim Approssimazione As Boolean = False
        Lunghezza = oArg.Item(1)
        Multiplo = oArg.Item(2)
        RL = oArg.Item(3)

        If RL = "SI" Then Approssimazione = True
        Dim Resto = (Lunghezza Mod Multiplo)
        If Resto > (Multiplo / 2) And Not Approssimazione Then
            FA_Round = Lunghezza + (Multiplo - Resto)
        Else
            FA_Round = Lunghezza - Resto
        End If
        If FA_Round.ToString = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
    End Function


    Public Function FA_Piano_Due(ByVal oArg As Object) As Object
        Dim piano = O.GetValue("SE.CAD.npoint")
        ' The third comma-separated field of npoint is used; without one the result is 0.
        Dim rif = ""
        If Split(piano, ",").Count > 2 Then rif = Split(piano, ",")(2)
        Dim alt As Integer = 0
        ' A leading dot becomes "0," so a value like ".5" can be tested by IsNumeric.
        If rif.StartsWith(".") Then
            rif = "0," & rif.Substring(1)
        End If
        ' An empty field or a numeric zero returns 0 without further checks.
        If rif = "" OrElse (IsNumeric(rif) AndAlso rif = 0) Then
            FA_Piano_Due = 0
        Else
            alt = 0
            If IsNumeric(rif) Then
                alt = rif
            End If
            ' Non-numeric text leaves alt at 0. For example, "a,b,450" returns 1 and "a,b,120"
            ' returns 0.
            If alt < 300 Then
                FA_Piano_Due = 0
            Else
                FA_Piano_Due = 1
            End If
        End If
        oArg.Command = "/OK"
    End Function


    Public Function Sistema_Virgole(ByVal numero As Object) As Object
        ' determina se il punto o la virgola sono utilizzati per decimali - Windows
        Dim test As Double = 0.5
        ' Formatting 0.5 with the current culture reveals its decimal separator. The other
        ' separator in the input is then swapped for it, so in a comma culture "12.5" becomes
        ' "12,5".
        If InStr(CStr(test), ",") Then
            numero = Replace(numero, ".", ",")
        ElseIf InStr(CStr(test), ".") Then
            numero = Replace(numero, ",", ".")
        End If
        Return numero
    End Function

    ''' <summary>
    ''' Applies the same separator swap as Sistema_Virgole, then prefixes "0" to non-blank text that
    ''' starts with a separator, so ".5" becomes "0.5" in a dot culture.
    ''' </summary>
    Public Function FA_SVirgoleCHAR_I(ByVal numero As String)
        Dim zOK As Double = 0
        Dim zResult As String = String.Empty
        Dim test As Double = 0.5
        If InStr(CStr(test), ",") Then
            numero = Replace(numero, ".", ",")
        ElseIf InStr(CStr(test), ".") Then
            numero = Replace(numero, ",", ".")
        End If
        If numero IsNot Nothing Then
            If numero.ToString.Trim.Length > 0 Then
                If numero.ToString.StartsWith(",") Then
                    numero = "0" & numero
                End If
                If numero.ToString.StartsWith(".") Then
                    numero = "0" & numero
                End If
            End If
        End If
        Return numero
    End Function
    Public Function FA_SVirgoleCHAR(ByVal oArg As Object) As Object
        Dim numero = oArg.Item(1)
        FA_SVirgoleCHAR = FA_SVirgoleCHAR_I(CStr(numero))
        oArg.Command = "/OK"
    End Function


    ''' <summary>
    ''' Defaults are "35" for BASE and "25" for ALTE, and any other tipo gives an empty string. When
    ''' telaio holds "x/y", BASE takes the part after the slash and ALTE the part before, so "30/40"
    ''' gives "40" for BASE and "30" for ALTE. "/OK" is set in every case.
    ''' </summary>
    Public Function FA_TelaioSerranda(ByVal oArg As Object) As Object
        Dim telaio = oArg.Item(1)
        Dim tipo = oArg.Item(2)
        Dim ProfiloScelto As String
        ProfiloScelto = String.Empty
        If tipo.ToString.Trim = "BASE" Then ProfiloScelto = "35" Else If tipo.ToString.Trim = "ALTE" Then ProfiloScelto = "25"

        If telaio.ToString.Trim.Contains("/") Then
            If tipo.ToString.Trim = "BASE" Then
                ProfiloScelto = telaio.ToString.Trim.Split("/")(1)
            ElseIf tipo.ToString.Trim = "ALTE" Then
                ProfiloScelto = telaio.ToString.Trim.Split("/")(0)
            End If
        End If
        FA_TelaioSerranda = ProfiloScelto
        oArg.Command = "/OK"
    End Function

End Class
