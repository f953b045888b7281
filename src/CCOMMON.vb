Partial Class CCOMMON

    ''' <summary>
    ''' Istanza MacroWrapper
    ''' </summary>
    Friend Property MacroWrapper As airCalcMacroWrapper.CAclMkrHelper

#Region " Macrowrapper shortcuts "
    Private ReadOnly Property O As airCalcMacroWrapper.CAclMkrHelper
        Get
            Return MacroWrapper
        End Get
    End Property
    ''' <summary>
    ''' Untyped, so Mtu, Mkr and Hlp return Object, and calls through them are late-bound.
    ''' </summary>
    Private ReadOnly Property Mtu
        Get
            Return MacroWrapper.Mkr.Mtu
        End Get
    End Property
    Private ReadOnly Property Mkr
        Get
            Return MacroWrapper.Mkr.Mkr
        End Get
    End Property
    Private ReadOnly Property Hlp
        Get
            Return MacroWrapper.Hlp
        End Get
    End Property

#End Region

#Region "Variabili macrowrapper supportate"

#Region "GENERAL"
    Dim dW, dH As Object
    Dim dPriceT As Double
    Dim sCod As String
    Dim dPrice As Double
    Dim dKg1 As Object = 0.0
    Dim dKg3 As Object = 0.0
    Dim dKg2 As Object = 0.0
    Dim dKg4 As Object = 0.0
    Dim dKg5 As Object = 0.0

    Dim dFlen As Object
    Dim dHx As Object
    Dim dKg As Object
#End Region

#Region "SE.GEN"
    Dim dL1, dFrame, dN1, iFa, iFb As Object
    Dim dHd, dWd, dNb, dHe, dL, dXh, dXw, dWe As Object

#End Region

#Region "CO.OUT"
    Private dX3 As Object
    Private dDe As Object
    Private iFilterH As Object
    Private iFilterW As Object
#End Region

#Region "SE.OUT"
    Private dHt As Object
    Private dQm1 As Object
    'CODICI SILENZIATORI PER AVERE DATI CAM.
    Dim dSCod1 As Object = ""
    Dim dSCod2 As Object = ""
    Dim dSCod3 As Object = ""
    'CODICI DEI SILENZIATOORI 1,2,3.
    Dim sCod1, sCod2, sCod3 As Object
    'SUPERFICIE E ASPETTO DI ENTRATA E USCITA SILENZIATORE + ENTRATA E USCITA INTERNO.
    Dim dSupW, dSupH, dWf As Object
    'PORTATA VOLUMETRICA M3/Sec.
    Dim dQmW As Object
    'PERDITA DI CARICO.
    Dim dSubW As Object
    'PESO DELLE LANE PER METRO CUBO.
    Dim dKgW As Object
    'PESO DEL TELAIO DI SUPPORTO.
    Dim dKgR As Object
    'IMPORTANTE, VARIABILI USATE PER PRODOTTO SPECIALE.
    Dim iFans, iMatFrame, iMatInt, iFhnd, dLs, dKgF, iQta, iQtaH, iQtaL, iMode As Object
    Dim iMont, dNs, dKgS, dKgE, iTemp, iType, iH, iB, dHs, dQ As Object
#End Region

#Region "CO.DATA"
    'QUESTE VARIABILI SERVONO PER I FILTRI.
    Dim Part1Code, Part2Code, Part3Code, Part4Code As Object
    Dim Part1Qta, Part2Qta, Part3Qta, Part4Qta As Object
    Dim sKey, sClassSE, SGrCod, dGrH, dTime, dTot As Object
    Dim dBarL, dBarLT, dBfrm As Object
#End Region

#Region "SE.DES"
    Dim dLomega, dLProfile, dB, lnps, A1, A2, A3, A4, A5, A6 As Object
    Dim asX, asX1, asX2, asZ As Object
    Dim B1, B2 As Object

    Dim B3, B4, B5, B6, B7 As Object
    Dim iQta1 As Object = 0
    Dim iQta2 As Object = 0
    Dim iQta3 As Object = 0
#End Region

#Region "CO.MON"
    Dim d, dD, dDm, dHc, dKgT, dKw, asValTbl, dM2, dN, dN2, dQm2 As Object
    Dim iMat As Object = 2
#End Region

#End Region

#Region " Macrowrapper functions "

    Public Function CS_GetSpecialDistance(ByVal oArg) As Object

        ' Val reads only the leading number in each argument, and non-numeric text gives 0.
        Dim i1 As Double = Val(oArg.item(1))
        Dim i2 As Integer = Val(oArg.item(2))
        Dim d1 As Double = Val(oArg.item(3))
        Dim d2 As Double = Val(oArg.item(4))
        Dim dWidth As Double = Val(oArg.item(5))
        Dim dHeight As Double = Val(oArg.item(6))
        ' Returns the sixth argument as given, through Str.
        Return Str(dHeight)
    End Function

    Public Function CS_GetSpecialVelocity(ByVal oArg) As Object

        Dim i1 As Double = Val(oArg.item(1))
        Dim i2 As Integer = Val(oArg.item(2))
        Dim d1 As Double = Val(oArg.item(3))
        Dim d2 As Double = Val(oArg.item(4))
        Dim dWidth As Double = Val(oArg.item(5))
        Dim dHeight As Double = Val(oArg.item(6))
        Dim dout2 As Double = Val(oArg.item(7))
        Dim dout As Double = Val(oArg.item(8))
        ' Only user level 8 gets the recomputed velocity. Other levels get item 8 back unchanged.
        ' Item 5 is passed as the septum length and item 7 as the airflow.
        If O.UserLevel = 8 Then
            Return Str(FA_CorreggiSilenziatori("Velocita", dWidth, dout2))
        Else
            Return Str(dout)
        End If

    End Function

    Public Function CS_GetSpecialPressure(ByVal oArg) As Object

        Dim i1 As Double = Val(oArg.item(1))
        Dim i2 As Integer = Val(oArg.item(2))
        Dim d1 As Double = Val(oArg.item(3))
        Dim d2 As Double = Val(oArg.item(4))
        Dim dWidth As Double = Val(oArg.item(5))
        Dim dHeight As Double = Val(oArg.item(6))
        Dim dOut2 As Double = Val(oArg.item(7))
        Dim dOut As Double = Val(oArg.item(8))
        Dim dOut3 As Double = Val(oArg.item(9))
        ' Unlike the velocity path, this uses ToString, so the result has no leading space, while
        ' Str gives one for non-negative numbers.
        If O.UserLevel = 8 Then
            Return (FA_CorreggiSilenziatori("PerditeCarico", dWidth, dOut2)).ToString
        Else
            Return Str(dOut3)
        End If

    End Function

    ''' <summary>
    ''' Always returns item 9 through Str, whatever the user level.
    ''' </summary>
    Public Function CS_GetSpecialFlowNoise(ByVal oArg) As Object

        Dim i1 As Double = Val(oArg.item(1))
        Dim i2 As Integer = Val(oArg.item(2))
        Dim d1 As Double = Val(oArg.item(3))
        Dim d2 As Double = Val(oArg.item(4))
        Dim dWidth As Double = Val(oArg.item(5))
        Dim dHeight As Double = Val(oArg.item(6))
        Dim dOut As Double = Val(oArg.item(7))
        Dim dOut2 As Double = Val(oArg.item(8))
        Dim dOut3 As Double = Val(oArg.item(9))
        Return Str(dOut3)
    End Function

    'SUPERFICIE FRONTALE DI PASSAGGIO ARIA DEL SILENZIATORE - Header inferiore.
    Public Function SuperficieAriaSeparatore(ByVal Profondita As Double, ByVal Altezza As Double) As Double
        ' Cubic fit in depth and height. The constant term is negative, so small sizes give a
        ' negative area.
        SuperficieAriaSeparatore = _
                                   (-0.168345955758926) + _
                                   (0.000158322714824783 * Profondita) + _
                                   (0.000100499239750338 * Altezza) + _
                                   (-8.56400796548072 * 10 ^ -8 * Profondita ^ 2) + _
                                   (-9.63079257491871 * 10 ^ -8 * Altezza ^ 2) + _
                                   (7.04616348817908 * 10 ^ -7 * Profondita * Altezza) + _
                                   (2.80295576822057 * 10 ^ -12 * Profondita ^ 3) + _
                                   (-3.07683617173691 * 10 ^ -11 * Altezza ^ 3) + _
                                   (1.16940263854038 * 10 ^ -10 * Profondita * Altezza ^ 2) + _
                                   (2.36835529474711 * 10 ^ -11 * Profondita ^ 2 * Altezza)
    End Function

    Public Function FA_PassaggioAriaSilenziatori(ByVal Profondita As Double, ByVal Altezza As Double) As Double
        ' Cubic fit in depth and height. At zero depth and height this gives about -0.069.
        FA_PassaggioAriaSilenziatori = _
                                       (-0.0691864363011591) + _
                                       (0.0000728130688226743 * Profondita) + _
                                       (0.0000479588489136804 * Altezza) + _
                                       (-4.98306485745725 * 10 ^ -8 * Profondita ^ 2) + _
                                       (-5.85866732338168 * 10 ^ -8 * Altezza ^ 2) + _
                                       (2.56717676644502 * 10 ^ -7 * Profondita * Altezza) + _
                                       (1.02409432235637 * 10 ^ -11 * Profondita ^ 3) + _
                                       (-2.43248444312934 * 10 ^ -11 * Altezza ^ 3) + _
                                       (7.9107358285474 * 10 ^ -11 * Profondita * Altezza ^ 2) + _
                                       (-2.17653223972582 * 10 ^ -11 * Profondita ^ 2 * Altezza)
    End Function


    ''' <summary>
    ''' Tenth-degree fit in the interior surface. At zero it gives about -0.044.
    ''' </summary>
    Public Function FA_PassaggioAriaSilenziatori(ByVal SuperficieInterna As Double) As Double
        FA_PassaggioAriaSilenziatori = _
                                        (6.28485419053389 * 10 ^ -7 * SuperficieInterna ^ 10) + _
                                        (-0.0000227514076594677 * SuperficieInterna ^ 9) + _
                                        (0.000315626103571695 * SuperficieInterna ^ 8) + _
                                        (-0.00199734914703792 * SuperficieInterna ^ 7) + _
                                        (0.00390390089778167 * SuperficieInterna ^ 6) + _
                                        (0.0203159919031459 * SuperficieInterna ^ 5) + _
                                        (-0.136368953432471 * SuperficieInterna ^ 4) + _
                                        (0.312626412094081 * SuperficieInterna ^ 3) + _
                                        (-0.311268358791968 * SuperficieInterna ^ 2) + _
                                        (0.39547498103831 * SuperficieInterna) + _
                                        (-0.0440613781594301)
    End Function

    ''' <summary>
    ''' Returns 1 for any septum length other than the four listed, whatever sPar asks for, so
    ''' callers get 1 rather than a velocity or pressure drop. An unknown sPar with a valid length
    ''' returns 0.
    ''' </summary>
    Public Function FA_CorreggiSilenziatori(ByVal sPar As String, ByVal dLunghezzaSetto As Double, ByVal dPortataAria As Double) As Double
        Dim Profondita As Double
        Dim Altezza As Double
        Profondita = O.GetValue("SE.OUT.intwidth")
        Altezza = O.GetValue("SE.OUT.intheight")
        Dim dPercSpessoreTotale As Double
        ' CInt rounds first, so 559.6 still matches 560, but 555 falls to Case Else.
        Select Case CInt(dLunghezzaSetto)
            Case 560
                dPercSpessoreTotale = 0.54
            Case 880
                dPercSpessoreTotale = 0.6
            Case 1200
                dPercSpessoreTotale = 0.63
            Case 1520
                dPercSpessoreTotale = 0.66
            Case Else
                Return 1
        End Select
        Dim dSuperficieLibera As Double
        Dim dVelocita As Double
        Dim dPerditeCarico As Double

        ' This uses the two-argument fit on the interior width and height read above, not the
        ' one-argument overload.
        dSuperficieLibera = FA_PassaggioAriaSilenziatori(Profondita, Altezza)
        ' The division by 3600 turns an hourly airflow into a per-second one. For example, 7200
        ' over a free area of 0.5 gives 4.0. A free area at or below zero gives an infinite or
        ' negative velocity.
        dVelocita = dPortataAria / dSuperficieLibera / 3600
        ' At 4.0 with the 880 factor, 0.6 * 4.0^2.06 is about 10.43, which rounds to 10 below.
        dPerditeCarico = dPercSpessoreTotale * dVelocita ^ 2.06
        Select Case sPar
            Case "Velocita"
                Return Math.Round(dVelocita, 2)
            Case "PerditeCarico"
                Return Math.Round(dPerditeCarico, 0)
            Case Else
                Return 0
        End Select
    End Function

    'FUNZIONE PER CORREGGERE EXCEL SERIE PQ-CP-MP-CV
    Public Function FA_CorreggiRecuperatorePiastre(ByVal oArg)

        Dim sClass As String = O.GetValue("CO.OUT.classkz")
        ' Each call multiplies again, so two calls raise the six pressure drops by 1.08 * 1.08 =
        ' 1.1664, not 1.08.
        If sClass = "CPT" Then
            O.SetValue("CO.OUT.dpa1") = O.GetValue("CO.OUT.dpa1") * 1.08
            O.SetValue("CO.OUT.dpa2") = O.GetValue("CO.OUT.dpa2") * 1.08
            O.SetValue("CO.OUT.WMD.dpa1") = O.GetValue("CO.OUT.WMD.dpa1") * 1.08
            O.SetValue("CO.OUT.WMD.dpa2") = O.GetValue("CO.OUT.WMD.dpa2") * 1.08
            O.SetValue("CO.OUT.SMD.dpa1") = O.GetValue("CO.OUT.SMD.dpa1") * 1.08
            O.SetValue("CO.OUT.SMD.dpa2") = O.GetValue("CO.OUT.SMD.dpa2") * 1.08

        End If
        oArg.Command = "/OK"
        ' This returns 1, while the rotary and sound corrections return 0.
        Return 1

    End Function

    'FUNZIONE PER CORREGGERE EXCEL SERIE RT-CR
    Public Function FA_CorreggiRecuperatoreRotativo(ByVal oArg)

        Dim sClass As String = O.GetValue("CO.OUT.classkz")
        If sClass = "CRT" Then
            ' With a factor of 1.0 the values are written back unchanged. Unlike the plate path,
            ' this also covers the dpa1s and dpa2s fields.
            Dim dFattoreCorrettivoPerditeCarico As Double = 1.0
            O.SetValue("CO.OUT.dpa1") = O.GetValue("CO.OUT.dpa1") * dFattoreCorrettivoPerditeCarico
            O.SetValue("CO.OUT.dpa2") = O.GetValue("CO.OUT.dpa2") * dFattoreCorrettivoPerditeCarico

            O.SetValue("CO.OUT.WMD.dpa1") = O.GetValue("CO.OUT.WMD.dpa1") * dFattoreCorrettivoPerditeCarico
            O.SetValue("CO.OUT.WMD.dpa2") = O.GetValue("CO.OUT.WMD.dpa2") * dFattoreCorrettivoPerditeCarico
            O.SetValue("CO.OUT.WMD.dpa1s") = O.GetValue("CO.OUT.WMD.dpa1s") * dFattoreCorrettivoPerditeCarico
            O.SetValue("CO.OUT.WMD.dpa2s") = O.GetValue("CO.OUT.WMD.dpa2s") * dFattoreCorrettivoPerditeCarico

            O.SetValue("CO.OUT.SMD.dpa1") = O.GetValue("CO.OUT.SMD.dpa1") * dFattoreCorrettivoPerditeCarico
            O.SetValue("CO.OUT.SMD.dpa2") = O.GetValue("CO.OUT.SMD.dpa2") * dFattoreCorrettivoPerditeCarico
            O.SetValue("CO.OUT.SMD.dpa1s") = O.GetValue("CO.OUT.SMD.dpa1s") * dFattoreCorrettivoPerditeCarico
            O.SetValue("CO.OUT.SMD.dpa2s") = O.GetValue("CO.OUT.SMD.dpa2s") * dFattoreCorrettivoPerditeCarico

        End If

        oArg.Command = "/OK"
        Return 0

    End Function

    'Funzione per correggere i valori in SND.OUT per UN1 e UN2
    Function Fa_CorreggiSoundOut(ByVal oArg)
        ' Any exception is swallowed, and writes made before it stay in place. For example, UN1
        ' can end up raised while UN2 is not. The command is still set to /OK.
        Try
            ' Every call adds another 6 to each level, so repeated calls keep raising the sound
            ' values.
            Select Case O.GetValue("GD.DES.fmode")
                ' Modes 0 and 1 correct UN1 only. All other modes correct both UN1 and UN2.
                Case 0, 1 'Canalizzati
                    O.SetValue("UN1.SND.LWA3.lwa3") = O.GetValue("UN1.SND.LWA3.lwa3") + 6
                    O.SetValue("UN1.SND.LWA3.lwa4") = O.GetValue("UN1.SND.LWA3.lwa4") + 6
                Case Else ' Split compatto, autoportanti,a soffitto
                    O.SetValue("UN1.SND.LWA3.lwa3") = O.GetValue("UN1.SND.LWA3.lwa3") + 6
                    O.SetValue("UN1.SND.LWA3.lwa4") = O.GetValue("UN1.SND.LWA3.lwa4") + 6

                    O.SetValue("UN2.SND.LWA3.lwa3") = O.GetValue("UN2.SND.LWA3.lwa3") + 6
                    O.SetValue("UN2.SND.LWA3.lwa4") = O.GetValue("UN2.SND.LWA3.lwa4") + 6
            End Select
        Catch ex As Exception
        End Try
        oArg.Command = "/OK"
        Return 0
    End Function

    Public Function FA_SiglaEurovent(ByVal oArg)
        Dim sPar1 As String
        Dim sOut As String

        sPar1 = oArg.Item(1)
        ' The length is checked on the trimmed text, but the substring is cut from the untrimmed
        ' text. So "ABC" gives "AB" and "AB" gives "A", while " AB" gives " ". A missing item
        ' makes Trim throw.
        Select Case sPar1.Trim.Length
            Case 3
                sOut = sPar1.Substring(0, 2)
            Case 2
                sOut = sPar1.Substring(0, 1)
            Case Else
                ' Codes of length 1, or of 4 or more, pass through unchanged.
                sOut = sPar1
        End Select

        Return sOut

    End Function

#End Region

End Class
