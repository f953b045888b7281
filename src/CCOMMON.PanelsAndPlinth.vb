' Computes market quantities for panels and plinths. FA_PANELMQ returns a panel's price, weight,
' effective weight or net area. FA_DSPANELMQ returns the surface of a panel built from profile
' lengths, and FA_ZOCCOLO returns a plinth's weight, price or long-piece count. Each input is read
' through Me.O by path strings such as "SE.OUT.Apan1" or "DS.OUT.Width", and prices and weights
' come from FA_I_MATPR, FA_MATID and i_MATKG. FA_ZOCCOLO takes its two lengths from FA_BFRAMELEN,
' and the three oArg entry points set oArg.Command to "/OK" when they finish.
Imports airCalcMacroWrapper

Partial Friend Class CCOMMON

    ''' <summary>
    ''' oArg.Item(1) picks the panel, where 1 is the first and any other value the second.
    ''' oArg.Item(2) picks the output, and any name other than PREZZO, PESO, PESOEFF or MQ leaves
    ''' the result at 0.
    ''' </summary>
    Public Function FA_PANELMQ(ByVal oArg As Object) As Double
        'SUBROUTINE PER IL CALCOLO MARKET QUANTITY DEL PANNELLO
        'oArg(1) e' un numero di riferimento pannello 1o 2o
        Dim vPannello As Object
        Dim vOut As Object

        FA_PANELMQ = 0
        vPannello = oArg.Item(1)
        vOut = oArg.Item(2)

        Dim nSMat2 As Integer, sSpess2 As Double
        Dim nSMat3 As Integer, sSpess3 As Double
        Dim vMatID2 As Integer, nSpess2 As Double
        Dim nSMat As Integer, cStandard As Double    'Materiale estruso e spessore totale
        Dim iMatMaxID As Integer    'Materiale estruso maggiorato
        Dim dMqTot As Double, dMqTot1 As Double, dMqTot2 As Double 'Prezzo, peso e peso effettivo
        Dim sSpess As Double
        Dim dThkTot As Double   'Spessore totale pannello (per Peso Effettivo)

        dMqTot = 0
        dMqTot1 = 0
        dMqTot2 = 0

        Dim sCLASSKZ As String  'SE (OUT)
        Dim sCLASSKZ_CO1 As String  'Tipo collettore
        Dim nCGRP_SNDPR40 As Integer
        Dim nCGRP_SNDPRM40 As Integer
        Dim nCGRP_SNDPR100 As Integer
        Dim nCGRP_SNDPRM100 As Integer

        Dim sTipoLav As String, dLen As Double, dHeight As Double

        'Prezzi materiale
        Dim dPrMat1 As Double, dPrMat2 As Double, dPrMat3 As Double
        Dim dPrEstr As Double, dPrEstrMax As Double
        'Pesi materiale
        Dim dKgMat1 As Double, dKgMat2 As Double, dKgMat3 As Double
        Dim dKgEstr As Double, dKgEstrMax As Double
        'Pesi effettivi materiale
        Dim dKgEff1 As Double, dKgEff2 As Double, dKgEff3 As Double

        Dim l1 As Double
        Dim dIntHeight As Double
        Dim IL As Double
        Dim mtre As Double
        Dim dApan2 As Double
        Dim ml4 As Double

        ' Material 2 is read twice: into vMatID2 for the material-code comparison and into nSMat2,
        ' which the VR/VF branch may replace for pricing.
        vMatID2 = CType(Me.O.ToVal(Me.O.Execute("SEMAT", "MatID2", 0)), Integer)
        nSpess2 = Me.O.GetValue("SE.INP.Thk2")

        ' A zero input thickness falls back to the general-data default. sSpess2 gets the same
        ' fallback only later, after the class overrides.
        If nSpess2 = 0 Then
            nSpess2 = Me.O.GetValue("GD.CQ.Thk2")
        End If

        nSMat3 = CType(Me.O.ToVal(Me.O.Execute("SEMAT", "MatID3", 0)), Integer)
        sSpess3 = Me.O.GetValue("SE.INP.Thk3")
        If sSpess3 = 0 Then sSpess3 = Me.O.GetValue("GD.CQ.Thk3")

        nSMat2 = CType(Me.O.ToVal(Me.O.Execute("SEMAT", "MatID2", 0)), Integer)
        sSpess2 = Me.O.GetValue("SE.INP.Thk2")

        ' nSMat is the core material and cStandard the total panel thickness. The class checks
        ' below can replace nSMat with 102 or 104.
        nSMat = CType(Me.O.GetValue("GD.CQ.MatID7"), Integer)
        cStandard = CType(Me.O.GetValue("GD.CT.thick"), Double)

        mtre = 0
        dApan2 = 0
        ' 104 is the material priced on the Apan2 share when the core is 102.
        iMatMaxID = 104

        sCLASSKZ = CType(Me.O.GetValue("SE.OUT.classkz"), String)
        sCLASSKZ_CO1 = CType(Me.O.GetValue("SE.CO1.OUT.classkz"), String)

        ' A nonzero list ID means that accessory group is present. Later checks overwrite earlier
        ' ones, so the last present group among SNDPR40, SNDPR100, SNDPRM40 and SNDPRM100 decides
        ' nSMat.
        If sCLASSKZ = "VR" Or sCLASSKZ = "VF" Then
            nCGRP_SNDPR40 = Me.O.ListID("SE.AC", "OUT.cgrp", "SNDPR40")
            nCGRP_SNDPRM40 = Me.O.ListID("SE.AC", "OUT.cgrp", "SNDPRM40")
            nCGRP_SNDPR100 = Me.O.ListID("SE.AC", "OUT.cgrp", "SNDPR100")
            nCGRP_SNDPRM100 = Me.O.ListID("SE.AC", "OUT.cgrp", "SNDPRM100")

            'VETRATA RETICOLATA
            If nCGRP_SNDPR40 <> 0 Then
                'SNDPR40
                nSMat = 102
                sSpess = 1.2
            End If
            If nCGRP_SNDPR100 <> 0 Then
                'SNDPR100
                nSMat = 104
                sSpess = 1.2
            End If

            'SCIOVOLO
            If nCGRP_SNDPRM40 <> 0 Then
                nSMat = 102
                Dim nMatAC40 As Integer
                ' If the accessory has its own material, it replaces material 2, with a fixed
                ' thickness of 0.8.
                nMatAC40 = Me.O.GetValue("AC" & nCGRP_SNDPRM40 & ".OUT.matid")
                If nMatAC40 <> 0 Then
                    'SNDPRM40 - Scioccolo alluminio
                    sSpess2 = 8 / 10
                    nSMat2 = nMatAC40
                End If
            End If

            If nCGRP_SNDPRM100 <> 0 Then
                nSMat = 104
                Dim nMatAC100 As Integer
                nMatAC100 = Me.O.GetValue("AC" & nCGRP_SNDPRM100 & ".OUT.matid")
                If nMatAC100 <> 0 Then
                    'SNDPRM100 - Scioccolo alluminio
                    sSpess2 = 8 / 10
                    nSMat2 = nMatAC100
                End If
            End If
        End If

        If sCLASSKZ = "WTH" Then
            If sCLASSKZ_CO1 = "CH3" Then
                'ZINGO
                nSMat = 104
                sSpess = 1.2
            End If
            If sCLASSKZ_CO1 = "CH1" Then
                'THERMOCOMFORT 2.0 CONTROLLING
                'verifico la temperatura massima sul collettore
                Dim medte As Double
                medte = Me.O.GetValue("SE.CO1.OUT.medte")
                ' Only collectors above 110 switch the core to 104.
                If medte > 110 Then
                    'COLLECTER MODEL THERMOCOMFORT 2.0 CONTROLLING
                    nSMat = 104
                    sSpess = 1.2
                End If
            End If

        End If


        If sCLASSKZ = "WTE" Then
            'VEGA 1 H
            nSMat = 104
            sSpess = 1.2
        End If



        Dim sTipoMat, sTipoMat2 As String

        ' The two codes compare materials 3 and 2, with thickness in hundredths (0.8 is formatted
        ' as "080"). Equal codes mean one material covers both areas.
        sTipoMat = "SH" & "-" & i_MATCOD(Me.O.ToStr(nSMat3)) &
                "-" & Me.O.ToFormat(sSpess3 * 100, "000")

        sTipoMat2 = "SH" & "-" & i_MATCOD(Me.O.ToStr(vMatID2)) &
                "-" & Me.O.ToFormat(nSpess2 * 100, "000")

        ' When the codes differ, each panel takes its own area. When they match, panel 1 carries
        ' Apan1 + Apan2 and the other panel gets 0, so the shared area is counted once.
        If sTipoMat <> sTipoMat2 Then
            If vPannello = 1 Then
                ml4 = CType(Me.O.GetValue("SE.OUT.Apan1"), Double)
            Else
                ml4 = CType(Me.O.GetValue("SE.OUT.Apan2"), Double)
            End If
        Else
            If vPannello = 1 Then
                ml4 = CType(Me.O.GetValue("SE.OUT.Apan1") + Me.O.GetValue("SE.OUT.Apan2"), Double)
            Else
                ml4 = 0
            End If
        End If

        ' With core 102, the Apan2 share is taken out of mtre and priced with material 104. For
        ' any other core, dApan2 stays 0. mtre is fixed here, so the opening adjustments below
        ' change ml4 only.
        If nSMat = 102 Then
            dApan2 = CType(Me.O.GetValue("SE.OUT.Apan2"), Double)
            mtre = ml4 - dApan2
        Else
            mtre = ml4
        End If

        ' Openings are applied to panel 1 only.
        If vPannello = 1 Then
            l1 = CType(Me.O.GetValue("SE.OUT.intLength"), Double)
            dIntHeight = CType(Me.O.GetValue("SE.OUT.IntHeight"), Double)
            IL = CType(Me.O.GetValue("SE.OUT.IntWidth"), Double)

            Dim sOP As String
            sOP = Me.O.GetValue("SE.OP")
            ' SE.OP is a comma-separated list of opening IDs, and each ID builds paths such as
            ' "OP<ID>.OUT.width".
            If sOP <> "" Then
                Dim vOP() As String = Split(sOP, ",")
                Dim iOP As Integer
                iOP = UBound(vOP)
                For i As Integer = 0 To iOP
                    Dim boInternal As Boolean = False
                    sTipoLav = Me.O.GetValue("OP" & vOP(i) & ".OUT.classkz")
                    ' A type E opening counts only when its JS item has INP.Internal = 1.
                    If sTipoLav = "E" Then
                        Dim vSC_JS As Integer
                        vSC_JS = Me.O.ListID("OP" & vOP(i) & ".SC", "OUT.ClassKz", "JS")
                        If vSC_JS <> 0 Then        'Bussola presente
                            If Me.O.GetValue("SC" & vSC_JS & ".INP.Internal") = 1 Then
                                boInternal = True
                            End If
                        End If
                    End If
                    dLen = Me.O.GetValue("OP" & vOP(i) & ".OUT.width")
                    dHeight = Me.O.GetValue("OP" & vOP(i) & ".OUT.height")
                    ' Sizes are divided by 1000 before multiplying, so a 500 x 400 opening gives
                    ' 0.2.
                    Dim dArea As Double = dLen / 1000 * dHeight / 1000
                    Dim dAreaPan As Double = dIntHeight / 1000 * IL / 1000
                    ' Types A to D remove the opening area. E (when internal) and F to N add the
                    ' inner panel area minus the opening: with a 2000 x 1000 inner panel and the
                    ' 0.2 opening, type F adds 2.0 - 0.2 = 1.8. Other types leave ml4 unchanged.
                    Select Case sTipoLav
                        Case "A", "B"
                            'NOCCHIO O SEMITONDO
                            ml4 = ml4 - dArea
                        Case "C", "D"
                            'CERNIERA O GIUNTO
                            ml4 = ml4 - dArea
                        Case "E"
                            'Sfinestratura - BUSSOLA FILO INTERNO => ML4=ML4+(Sf_Pn-Sfin)
                            If boInternal Then
                                ml4 = ml4 + dAreaPan - dArea
                            End If
                        Case "F", "H", "G", "I", "K"
                            'OCCHIELLI, FORI, SESTONI
                            ml4 = ml4 + dAreaPan - dArea
                        Case "L"
                            'CONTORNO
                            ml4 = ml4 + dAreaPan - dArea
                        Case "M", "N"
                            'IBRIDO O MANIGLIONE
                            ml4 = ml4 + dAreaPan - dArea
                    End Select
                Next
            End If
        End If

        dPrMat2 = 0
        dPrMat3 = 0
        dPrMat1 = 0
        dPrEstr = 0
        dPrEstrMax = 0
        dKgMat2 = 0
        dKgMat3 = 0
        dKgMat1 = 0
        dKgEstr = 0
        dKgEstrMax = 0
        dKgEff2 = 0
        dKgEff3 = 0
        dKgEff1 = 0

        ' A zero thickness, left by the input or the class checks, falls back to the general-data
        ' default before material 2 is looked up.
        If sSpess2 = 0 Then
            sSpess2 = Me.O.GetValue("GD.CQ.Thk2")
        End If

        ' Thickness is passed in tenths with two digits, so 0.8 becomes "08". dKgMat2 is the
        ' FA_MATID value times 1.2 and feeds both price and weight, while dKgEff2 keeps the raw
        ' value for the effective weight.
        dPrMat2 = CType(Me.FA_I_MATPR(nSMat2, Me.O.ToFormat(sSpess2 * 10, "00")), Double)
        dKgMat2 = CType(Me.FA_MATID(nSMat2, Me.O.ToFormat(sSpess2 * 10, "00")) * 1.2, Double)
        dKgEff2 = CType(Me.FA_MATID(nSMat2, Me.O.ToFormat(sSpess2 * 10, "00")), Double)

        ' Only the second panel with differing codes uses material 3. Its price and weights fill
        ' the Mat3 slots, which the totals read under the same condition.
        If sTipoMat <> sTipoMat2 And vPannello <> 1 Then
            ' Leggo Profilo interpolato
            nSMat2 = CType(Me.O.ToVal(Me.O.Execute("SEMAT", "MatID3", 0)), Integer)
            sSpess2 = Me.O.GetValue("SE.INP.Thk3")
            If sSpess2 = 0 Then sSpess2 = Me.O.GetValue("GD.CQ.Thk3")
            dPrMat3 = CType(Me.FA_I_MATPR(nSMat2, Me.O.ToFormat(sSpess2 * 10, "00")), Double)
            dKgMat3 = CType(Me.FA_MATID(nSMat2, Me.O.ToFormat(sSpess2 * 10, "00")) * 1.2, Double)
            dKgEff3 = CType(Me.FA_MATID(nSMat2, Me.O.ToFormat(sSpess2 * 10, "00")), Double)
        End If

        'insto al pannello - lato fisso
        Dim myMat As Object
        ' Material 1 is the fixed-side sheet. Its weight factor is 1.65 for price and weight, and
        ' 1.25 for effective weight.
        myMat = Me.O.GetValue("GD.CQ.MatID1")
        sSpess = Me.O.GetValue("GD.CQ.Thk1")
        dPrMat1 = CType(Me.FA_I_MATPR(myMat, Me.O.ToFormat(sSpess * 10, "00")), Double)
        dKgMat1 = CType(Me.FA_MATID(myMat, Me.O.ToFormat(sSpess * 10, "00")) * 1.65, Double)
        dKgEff1 = CType(Me.FA_MATID(myMat, Me.O.ToFormat(sSpess * 10, "00")) * 1.25, Double)
        ' The core thickness is the total minus the fixed-side sheet, e.g. 30 - 0.8 = 29.2. It
        ' feeds i_MATKG for both core materials.
        dThkTot = cStandard - sSpess

        dPrEstr = CType(Me.FA_I_MATPR(nSMat, 999), Double)
        dKgEstr = CType(i_MATKG(nSMat, dThkTot), Double)

        dPrEstrMax = CType(Me.FA_I_MATPR(iMatMaxID, 999), Double)
        dKgEstrMax = CType(i_MATKG(iMatMaxID, dThkTot), Double)



        ' Each total adds sheet 3 (or 2) and sheet 1 over ml4, plus the core over mtre and the 104
        ' share over dApan2. The two weights differ only in the sheet factors, since their core
        ' terms are identical.
        If sTipoMat <> sTipoMat2 And vPannello <> 1 Then
            ' Leggo Profilo interpolato
            dMqTot = ml4 * dKgMat3 * dPrMat3
            dMqTot = dMqTot + (ml4 * dKgMat1 * dPrMat1)
            dMqTot = dMqTot + (mtre * dKgEstr * dPrEstr + dApan2 * dKgEstrMax * dPrEstrMax)

            ' CALCOLA PESO SE VERO O FITTIZIO
            dMqTot1 = ml4 * dKgMat3
            dMqTot1 = dMqTot1 + (ml4 * dKgMat1)
            dMqTot1 = dMqTot1 + (mtre * dKgEstr + dApan2 * dKgEstrMax)

            dMqTot2 = ml4 * dKgEff3
            dMqTot2 = dMqTot2 + (ml4 * dKgEff1)
            dMqTot2 = dMqTot2 + (mtre * dKgEstr + dApan2 * dKgEstrMax)

        Else
            dMqTot = ml4 * dKgMat2 * dPrMat2
            dMqTot = dMqTot + (ml4 * dKgMat1 * dPrMat1)
            dMqTot = dMqTot + (mtre * dKgEstr * dPrEstr + dApan2 * dKgEstrMax * dPrEstrMax)

            ' CALCOLA PESO SE VERO O FITTIZIO
            dMqTot1 = ml4 * dKgMat2
            dMqTot1 = dMqTot1 + (ml4 * dKgMat1)
            dMqTot1 = dMqTot1 + (mtre * dKgEstr + dApan2 * dKgEstrMax)

            dMqTot2 = ml4 * dKgEff2
            dMqTot2 = dMqTot2 + (ml4 * dKgEff1)
            dMqTot2 = dMqTot2 + (mtre * dKgEstr + dApan2 * dKgEstrMax)

        End If


        ' Every numeric output is rounded to two decimals through ToRound.
        Select Case vOut
            Case "PREZZO"
                FA_PANELMQ = Me.O.ToRound(dMqTot, 2, 0.5)
            Case "PESO"
                FA_PANELMQ = Me.O.ToRound(dMqTot1, 2, 0.5)
            Case "PESOEFF"
                FA_PANELMQ = Me.O.ToRound(dMqTot2, 2, 0.5)
            Case "MQ"
                FA_PANELMQ = Me.O.ToRound(ml4, 2, 0.5)
        End Select


        oArg.Command = "/OK"

    End Function



    Public Function FA_DSPANELMQ(ByVal oArg As Object) As Double

        '***   SUBROUTINE PER IL CALCOLO MARKET QUANTITY DEL PANNELLO     ***
        '--------------------------------------------------------------------
        'variabili interne alla funzione per il calcolo delle misure degli elementi

        FA_DSPANELMQ = 0
        Dim vSPESSOREPARETE As Integer
        Dim Profondita As Double
        Dim Larghezza As Double

        vSPESSOREPARETE = CType(oArg.Item(1), Integer)

        ' Each length from FA_PROFILELEN gets 0.04 added before the faces are multiplied.
        Larghezza = Me.O.ToVal(FA_PROFILELEN("L")) + 0.04
        Profondita = Me.O.ToVal(FA_PROFILELEN("A")) + 0.04

        Dim Tubo As Double = Me.O.ToVal(FA_PROFILELEN("P")) + 0.04

        Dim MQ As Double = 0

        ' Option 1 counts two depth faces and two tube faces, option 2 one tube face, and option 3
        ' two depth faces and one tube face. Other values give 0. For example, L, A, P of 1.0,
        ' 0.5, 0.3 become 1.04, 0.54 and 0.34, and option 1 gives 1.1232 + 0.7072 = 1.8304,
        ' rounded to 1.83.
        If vSPESSOREPARETE = 1 Then
            'pannello internallength
            MQ = (Profondita * Larghezza * 2) + (Larghezza * Tubo * 2)
        ElseIf vSPESSOREPARETE = 2 Then
            MQ = Larghezza * Tubo
        ElseIf vSPESSOREPARETE = 3 Then
            MQ = (Profondita * Larghezza * 2) + (Larghezza * Tubo)
        Else
            MQ = 0
        End If

        FA_DSPANELMQ = O.ToRound(MQ, 2, 0.5)

        oArg.Command = "/OK"

    End Function


    Public Function FA_ZOCCOLO(ByVal oArg As Object) As Object
        'SUBROUTINE PER IL CALCOLO MARKET QUANTITY DEL PANNELLO DIVISORIO

        Dim sPosiz As String
        ' oArg.Item(1) is the position L, P, R or N, and oArg.Item(2) the output, which defaults
        ' to PESO. Any output other than PESO or PREZZO returns this empty string.
        FA_ZOCCOLO = ""
        sPosiz = oArg.Item(1)
        Dim sOut As String = oArg.Item(2)
        Dim sNum As String = String.Empty
        Dim nNum As Integer = 1

        If sOut = "" Then sOut = "PESO"

        sNum = Me.O.GetValue("DS.OUT.bframe")

        ' Only a bframe of exactly "2" selects the second frame type; anything else uses 1.
        If sNum = "2" Then nNum = 2

        Dim dMqTot As Double, ML2 As Double, MQ As Double, pz_lunghi As Double
        Dim dThkTot As Double, sSpess2 As Double, nsRif As Double

        dMqTot = 0 : ML2 = 0 : MQ = 0 : pz_lunghi = 0 : dThkTot = 0 : sSpess2 = 0 : nsRif = 0

        'Leggo Materiale interpolato
        Dim nsMat As Double = FA_I_BFRAMETYPE("A", nNum)

        Dim nsmisLarg As Double = Me.O.ToVal(FA_BFRAMELEN("L"))
        Dim nsmispro As Double = Me.O.ToVal(FA_BFRAMELEN("P"))
        Dim tipom As Integer = FA_I_BFRAMETYPE("M", nNum)

        ' Only L and P set nsRif. For R and N it stays 0, so they fall into the first band below.
        Select Case sPosiz
            Case "L"
                nsRif = nsmisLarg
            Case "P"
                nsRif = nsmispro
        End Select

        ' Bands by length: under 0.8 gives sSpess2 20 and dThkTot 144, under 1.6 gives 25 and 140,
        ' and otherwise 30 and 136, each plus nsMat. For example, nsRif 1.2 gives 25 and 140 +
        ' nsMat.
        If nsRif < 0.8 Then
            sSpess2 = 20
            dThkTot = 144
            dThkTot = dThkTot + nsMat

        ElseIf nsRif < 1.6 Then
            sSpess2 = 25
            dThkTot = 140
            dThkTot = dThkTot + nsMat
        Else
            sSpess2 = 30
            dThkTot = 136
            dThkTot = dThkTot + nsMat
        End If

        ' R replaces the band with 20 and 64 + nsMat, while N keeps the first-band values.
        If sPosiz = "R" Then
            sSpess2 = 20
            dThkTot = 64
            dThkTot = dThkTot + nsMat
        End If

        'Calcolo m lineari elemento maggiore
        Dim sMat2 As Double = FA_MATID(tipom, sSpess2)
        Dim ssMat2 As Double = FA_I_MATPR(tipom, sSpess2)

        Select Case sPosiz
            Case "L" 'Plinto sotto il pannello
                ' L and P take the chosen dimension twice. dThkTot / 1000 gives the second factor
                ' of the area.
                ML2 = nsmisLarg * 2
                MQ = ML2 * (dThkTot / 1000)
            Case "P"
                ML2 = nsmispro * 2
                MQ = ML2 * (dThkTot / 1000)
            Case "R", "N"
                Dim dMax As Double
                Dim dMin As Double
                Dim dRapPro As Double
                Dim dRapLarg As Double

                dMax = 0
                dMin = 0

                ' Both sides are measured in 0.64 modules, so dMin * k * 0.64 equals k times the
                ' shorter side. Sides of 2.0 and 1.0 give 3.125 and 1.5625 modules: dMax < 3.5 and
                ' dMin < 2, so ML2 = 1.0 with one long piece.
                dRapPro = nsmispro / 0.64
                dRapLarg = nsmisLarg / 0.64

                If dRapPro > dRapLarg Then
                    dMax = dRapPro
                    dMin = dRapLarg
                Else
                    dMax = dRapLarg
                    dMin = dRapPro
                End If

                '2007 - OPERAZIONI PER L'AGGIUNTA DI PEZZI CORTI
                If dMax < 2 Then
                    ML2 = 0
                Else
                    If dMax < 3.5 Then
                        If dMin < 2 Then
                            ML2 = dMin * 1 * 0.64
                            pz_lunghi = pz_lunghi + 1
                        Else
                            ML2 = dMin * 3 * 0.64
                            pz_lunghi = pz_lunghi + 3
                        End If
                    Else

                        If dMax < 5.5 Then
                            ML2 = dMin * 3 * 0.64
                            pz_lunghi = pz_lunghi + 3
                        Else
                            ML2 = dMin * 4 * 0.64
                            pz_lunghi = pz_lunghi + 4
                        End If
                    End If


                End If
                MQ = ML2 * (dThkTot / 1000)
        End Select


        ' Weight is area times the FA_MATID value, and price is that weight times the FA_I_MATPR
        ' value. The price rises by 20% for material type 6 when the COL1 id is not "1".
        dMqTot = MQ * sMat2

        Dim dsmat3 As String = Me.O.GetValue("GD.CQ.COL1.id")
        Dim dMqTot_prm As Double

        dMqTot_prm = ssMat2 * dMqTot

        If dsmat3 <> "1" And tipom = 6 Then
            dMqTot_prm = dMqTot_prm * 1.2
        End If

        Select Case sOut
            Case "PESO"
                ' Position N returns the long-piece count for either output, instead of a weight
                ' or price.
                If sPosiz = "N" Then
                    FA_ZOCCOLO = pz_lunghi
                Else
                    FA_ZOCCOLO = Me.O.ToRound(dMqTot, 2, 0.5)
                End If
            Case "PREZZO"
                If sPosiz = "N" Then
                    FA_ZOCCOLO = pz_lunghi
                Else
                    FA_ZOCCOLO = Me.O.ToRound(dMqTot_prm, 2, 0.5)
                End If
        End Select


        oArg.Command = "/OK"

    End Function

    ''' <summary>
    ''' Returns an inner frame length in metres as a string, which callers read back with ToVal.
    ''' </summary>
    Public Function FA_BFRAMELEN(ByVal sDimensione As Object) As Object

        Dim nColonID As Integer, sTipoTelaio As String, Larghezza As Double, Lunghezza As Double
        Dim dbFrameWidth As Double = 0
        Dim dbFrameLength As Double = 0
        Dim dbFrameRabitHeight As Double = 0
        Dim dbOut As Double = 0

        nColonID = Me.O.GetValue("GD.CT.ID")

        ' Any column ID is forced to 1, so only Case 1 below runs.
        If nColonID <> 1 Then
            nColonID = 1
        End If


        sTipoTelaio = FA_I_TipoTelaio("T")

        Larghezza = Me.O.GetValue("DS.OUT.Width")
        Lunghezza = Me.O.GetValue("DS.OUT.Length")

        ' The rabbet height depends on frame type, and any other type leaves it 0. Length
        ' subtracts that height plus 3, while width subtracts a fixed 332 plus 3. For example,
        ' Length 2000 with PG gives 2000 - 300 - 3 = 1697, returned as 1.697.
        Select Case sTipoTelaio
            Case "GG"
                dbFrameRabitHeight = 332.0
            Case "PG"
                dbFrameRabitHeight = 300.0
            Case "PP"
                dbFrameRabitHeight = 268.0
        End Select

        Select Case nColonID
            Case 1
                dbFrameLength = Lunghezza - dbFrameRabitHeight - 3.0
                dbFrameWidth = Larghezza - 332.0 - 3.0
            Case 2
                dbFrameLength = Lunghezza - dbFrameRabitHeight - 3.0
                dbFrameWidth = Larghezza - 332.0 - 3.0
            Case 3
                dbFrameLength = Lunghezza - dbFrameRabitHeight - 3.0
                dbFrameWidth = Larghezza - 332.0 - 3.0
        End Select

        ' Any dimension other than L or P returns the ToStr of 0.
        Select Case sDimensione
            Case "L" : dbOut = dbFrameLength
            Case "P" : dbOut = dbFrameWidth
        End Select

        FA_BFRAMELEN = Me.O.ToStr(dbOut / 1000)

    End Function


End Class
