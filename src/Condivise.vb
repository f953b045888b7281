' Turns panel and coil dimensions into time estimates, gasket sizes and fit checks, and looks up
' fan data in a fixed table. The two timing functions evaluate a polynomial in the Dh×Dw area and
' use TempoIn to choose between returning the rounded thousandths and converting them with
' GetMinutiFromMillesimi. ControlHeightBA reads HVascaIncassata from the shared VarGlob object.
' VarGlobaliF's constructor fills that object with fixed millimetre dimensions for a truck, a
' container and a recessed tank. Condivise_ and VarGlobali_ each expose one shared instance,
' created when its module is first used.
Imports System.Math

''' <summary>
''' Keeps no state of its own; every method works only from its arguments, except ControlHeightBA,
''' which also reads VarGlob.
''' </summary>
Public Class Condivise
    '*****************************************************************************************************************************************************
    'FUNZIONI
    '*****************************************************************************************************************************************************
    Public Function Fa_Batterie_TIMEA(Tempo As TempoIn, Dh As Integer, Dw As Integer) As Integer
        '**************************************************************
        'CALCOLO IL TEMPO DI ASSEMBLAGGIO DELLE BATTERIE ALETTATE
        '**************************************************************

        Dim iRet As Integer = 0
        ' Any exception inside, such as an overflow in CInt, makes the method return 0, so a 0
        ' result cannot be told apart from a real zero time.
        Try
            ' X4 is the constant term; X3, X2, X1, X and A0 multiply dA to the first through fifth
            ' power in that order.
            Const X4 = 233.95196938657
            Const X3 = 553.72448892308
            Const X2 = -394.634344246627
            Const X1 = 124.214333414533
            Const X = -14.1555769933457
            Const A0 = 0.537104723039606
            Const FS = 1048.09546010918
            Dim iFS As Integer
            Dim dA As Double
            Dim dRet As Double
            ' `/` is floating division, so dA keeps its fraction. Example: Dh=1000 and Dw=1000
            ' give dA=1.
            dA = Dh / 1000 * Dw / 1000
            ' Above 1.6 the FS*Log(iFS) term adds FS·ln 2 ≈ 726.5. At or below 1.6, Log(1)=0 and
            ' the term vanishes.
            If dA > 1.6 Then
                iFS = 2
            Else
                iFS = 1
            End If
            ' Trace for dA=1: 233.952+553.724−394.634+124.214−14.156+0.537 ≈ 503.64, with no FS
            ' term.
            dRet = X4 + X3 * dA + X2 * dA ^ 2 + X1 * dA ^ 3 + X * dA ^ 4 + A0 * dA ^ 5 + FS * Log(iFS)
            ' The value is rounded once here, before either branch, so 503.64 becomes 504
            ' thousandths, or 30 minutes after conversion (60×504/1000 = 30.24).
            dRet = CInt(dRet)

            If Tempo = TempoIn.Millesimi Then
                iRet = CInt(dRet)
            Else
                iRet = GetMinutiFromMillesimi(dRet)
            End If

        Catch ex As Exception
            iRet = 0
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Follows the same flow as Fa_Batterie_TIMEA, but uses a tenth-degree polynomial plus a fixed
    ''' 50 and splits oversized panels in two.
    ''' </summary>
    Public Function Fa_Kit_Giunzione_TIMEA(Tempo As TempoIn, Dh As Integer, Dw As Integer) As Integer
        '**************************************************************
        'CALCOLO IL TEMPO DI ASSEMBLAGGIO DEI PACCHI BATTERIE ALETTATE
        '**************************************************************

        Dim iRet As Integer = 0
        Try
            ' X10 through X1 multiply dS to the matching power and B is the constant. For dS=1 the
            ' terms sum to about 119.90.
            Const X10 = 0.00008319729812
            Const X9 = -0.004149094377
            Const X8 = 0.08879464015
            Const X7 = -1.066336842
            Const X6 = 7.887443402
            Const X5 = -37.11279158
            Const X4 = 110.6504856
            Const X3 = -200.6942258
            Const X2 = 197.8531492
            Const X1 = -64.57918603
            Const B = 106.8805496
            Dim dS As Double
            Dim dRet As Double
            dS = Dw / 1000 * (Dh / 1000)
            ' If Dw exceeds 4460 or Dh exceeds 2170, the polynomial is evaluated for half the area
            ' and the result is doubled further down. Both tests must stay identical, or the
            ' halving and the doubling fall out of step. Example: Dw=5000, Dh=1000 is evaluated at
            ' dS=2.5.
            If Dw > 4460 Or Dh > 2170 Then
                dS /= 2
            End If
            dRet = X10 * dS ^ 10 + X9 * dS ^ 9 + X8 * dS ^ 8 + X7 * dS ^ 7 + X6 * dS ^ 6 + X5 * dS ^ 5 + X4 * dS ^ 4 + X3 * dS ^ 3 + X2 * dS ^ 2 + X1 * dS + B
            ' The 50 is added before the doubling, so a split panel receives it twice. Example
            ' with dS=1: 119.90+50 rounds to 170 thousandths, which is 10 minutes (60×170/1000 =
            ' 10.2).
            dRet = dRet + 50
            If Dw > 4460 Or Dh > 2170 Then
                dRet *= 2
            End If
            dRet = CInt(dRet)

            If Tempo = TempoIn.Millesimi Then
                iRet = CInt(dRet)
            Else
                iRet = GetMinutiFromMillesimi(dRet)
            End If

        Catch ex As Exception
            iRet = 0
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Minutes are 60×Millesimi/1000, rounded by Math.Round with its default to-even rule. For
    ''' example, 1000 gives 60 and 504 gives 30.24 → 30. Any exception yields 0.
    ''' </summary>
    Public Function GetMinutiFromMillesimi(ByVal Millesimi As Double) As Integer
        Dim iRet As Integer = 0
        Try
            iRet = CInt(Round(60 * Millesimi / 1000, 0))
        Catch ex As Exception
            iRet = 0
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Inverse of GetMinutiFromMillesimi: 30 minutes gives 500. A round trip loses precision, since
    ''' 504 → 30 → 500.
    ''' </summary>
    Public Function GetMillesimiFromMinuti(ByVal Minuti As Double) As Integer
        Dim iRet As Integer = 0
        Try
            iRet = CInt(Round(Minuti * 1000 / 60, 0))
        Catch ex As Exception
            iRet = 0
        End Try
        Return iRet
    End Function

    Public Function CalcolaGuarnizioneBatteriaAcqua(ByVal AltezzaInterna As Integer,
                                                    ByVal ProfonditàInterna As Integer,
                                                    ByVal LunghezzaInterna As Integer) As Integer
        '**************************************************************
        'CALCOLA LA FORMELLA PER LE GUARNIZIONI MONTATE SULLA BATTERIA
        'FREDDA LATO ACQUA
        '**************************************************************

        Dim dRet As Double
        Dim iRet As Integer
        ' Only AltezzaInterna enters the result: twice the height, divided by 1000 and rounded by
        ' CInt with ties going to even. So 1750 gives 3.5 → 4, but 1250 gives 2.5 → 2.
        dRet = AltezzaInterna * 2
        dRet = CInt(dRet / 1000)
        iRet = CInt(dRet)
        CalcolaGuarnizioneBatteriaAcqua = iRet
    End Function

    Public Function CalcolaGuarnizioneBatteriaSurriscaldataVapore(ByVal AltezzaInterna As Integer,
                                                                  ByVal ProfonditàInterna As Integer,
                                                                  ByVal LunghezzaInterna As Integer) As Integer
        '***************************************************************************
        'CALCOLA LA FORMELLA PER LE GUARNIZIONI MONTATE SULLA BATTERIA
        'SURRISCALDATA
        '***************************************************************************
        Dim dRet As Double = 0.0
        Dim iRet As Integer

        ' The steps below add up to 12·Altezza + 4·Profondità + 16·Lunghezza + 1507.2, and the
        ' total is then divided by 1000. Example: 1000, 500 and 600 give 25107.2, then 25.1072,
        ' then 25.
        dRet = AltezzaInterna * 4
        dRet = dRet * 2
        dRet = dRet + (AltezzaInterna * 2 + LunghezzaInterna * 2) * 2
        dRet = dRet + (ProfonditàInterna * 2 + LunghezzaInterna * 2) * 2
        dRet = dRet + (LunghezzaInterna * 2 * 2)
        dRet = dRet + (LunghezzaInterna * 2 * 2)
        dRet = dRet + 1507.2
        dRet = CInt(dRet / 1000)
        iRet = CInt(dRet)
        CalcolaGuarnizioneBatteriaSurriscaldataVapore = iRet
    End Function

    Public Function CalcolaGuarnizioneBatteriaElettrica(ByVal AltezzaInterna As Integer,
                                                        ByVal ProfonditàInterna As Integer,
                                                        ByVal LunghezzaInterna As Integer) As Integer
        '***************************************************************************
        'CALCOLA LA FORMELLA PER LE GUARNIZIONI MONTATE SULLA BATTERIA
        'ELETTRICA
        '***************************************************************************
        Dim dRet As Double = 0.0
        Dim iRet As Integer

        ' Example: Altezza 960 and Profondità 510 give 4 + 1000/1000·8 + 500/1000·4 = 14. Round
        ' sends exact halves to the even integer.
        dRet = 4 + ((AltezzaInterna + 40) / 1000 * 8) + ((ProfonditàInterna - 10) / 1000 * 4)
        dRet = Round(dRet, 0)
        iRet = CInt(dRet)
        CalcolaGuarnizioneBatteriaElettrica = iRet
    End Function

    Public Function ControlHeightBA(iHeightInt As Integer, iHCI As Integer, iHCS As Integer, iGeoTubi As Integer, iTubi As Integer,
                                    Optional bConIsolamento As Boolean = False, Optional bConVascaIncassata As Boolean = False) As Integer
        'Return 0 se tutto ok, 1 se l'ingombro è esterno ai limiti
        'iHeightInt: altezza interna BA disponibile
        'iHCI: altezza interna di collari
        'iHCS: altezza supporto
        'iGeoTubi: geometria tubi
        'iTubi: numero tubi
        Dim iRet As Integer = 0

        Dim iSuppInternCluerance As Integer
        ' This is the clearance left after the collars, the support and the tube stack (iGeoTubi
        ' per tube times iTubi). Example: 1000−50−40−30×30 = 10.
        iSuppInternCluerance = iHeightInt - iHCI - iHCS - iGeoTubi * iTubi

        If bConIsolamento Then
            iSuppInternCluerance -= 4
        End If

        If bConVascaIncassata Then
            ' The value comes from the shared VarGlob: 40 mm as set by VarGlobaliF's constructor,
            ' unless other code changes it at run time.
            iSuppInternCluerance -= VarGlob.HVascaIncassata
        End If

        ' Only a clearance from 10 to 15 inclusive passes, so too much room fails just like too
        ' little. In the example, 10 passes, but with insulation the clearance drops to 6 and the
        ' result is 1.
        If iSuppInternCluerance < 10 Or iSuppInternCluerance > 15 Then
            iRet = 1
        End If

        Return iRet
    End Function

    Public Function ControlWidthBA(dBaseIntern As Integer, dSpForcine As Integer, dBaLength As Integer, dNippli As Integer, dDiamCollettori As Integer, Optional iNumbCoils As Integer = 1) As Integer
        'dBaseIntern: base disponibile per le batterie
        'dSpForcine:spessore forcine per il tenuto
        'dBaLength:lunghezza batteria
        'dNippli:Nippli rientrati di mm 7
        'dDiamCollettori:diametro collettore batteria

        'Return 0 se tutto ok, 1 se l'ingombro supera la base disponibile
        Dim iRet As Integer = 0

        ' The coils fit when dBaseIntern minus a fixed 9 is at least the per-coil sum times
        ' iNumbCoils. Example with a per-coil sum of 1191 and one coil: a base of 1200 returns 0,
        ' a base of 1199 returns 1.
        If dBaseIntern - 9 < (dSpForcine + dBaLength + dNippli + dDiamCollettori) * iNumbCoils Then
            iRet = 1
        End If

        Return iRet
    End Function

    Public Function HovalRotRec(_system As String, _type As String, _output As Integer) As String
        'Array di equivalenza ventilatori Hoval RotRec

        Dim Hoval(,) As String = {
           {"K1", "SPG40-1K", "1", "230", "50", "40", "0,37"},
           {"K3", "SPG40-3K", "3", "400", "50", "40", "0,21"},
           {"K3", "N56-3", "3", "400", "50", "90", "0,40"},
           {"K3", "N63-3", "3", "400", "50", "180", "0,57"},
           {"K3", "N71-3", "3", "400", "50", "370", "0,95"},
           {"K3", "N80-3", "3", "400", "50", "750", "1,90"},
           {"K5", "SPG40-3K", "3", "400", "60", "40", "0,21"},
           {"K5", "N56-3", "3", "400", "60", "90", "0,40"},
           {"K5", "N63-3", "3", "400", "60", "180", "0,66"},
           {"K5", "N71-3", "3", "400", "60", "370", "1"},
           {"K5", "N80-3", "3", "400", "60", "750", "2"},
           {"K5", "N56-3-60", "3", "400", "60", "90", "0,40"},
           {"K5", "N63-3-60", "3", "400", "60", "180", "0,66"},
           {"K5", "N71-3-60", "3", "400", "60", "370", "1"},
           {"K5", "N80-3-60", "3", "400", "60", "750", "2"},
           {"V0", "SPG40-3V", "3", "220", "50", "40", "0,39"},
           {"V0", "N56-3", "3", "400", "50", "90", "0,40"},
           {"V0", "N63-3", "3", "400", "50", "180", "0,57"},
           {"V0", "N71-3", "3", "400", "50", "370", "0,95"},
           {"V0", "N80-3", "3", "400", "50", "750", "1,90"},
           {"V1", "MicroMax 180", "1", "230", "50/60", "180", "1,2"},
           {"V1", "MicroMax 370", "1", "230", "50/60", "370", "1,7"},
           {"V1", "MicroMax 750", "1", "230", "50/60", "750", "3,5"},
           {"V6", "VariMax25NG", "1", "230", "50/60", "97", "0,8"},
           {"V6", "VariMax50NG", "1", "230", "50/60", "222", "1,65"},
           {"V6", "VariMax25", "1", "230", "50/60", "110", "0,9"},
           {"V6", "VariMax50", "1", "230", "50/60", "240", "1,9"},
           {"V6", "VariMax100", "1", "230", "50/60", "500", "2,2"},
           {"V7", "DRHX-1055", "1", "230", "50/60", "55", "0,6"},
           {"V7", "DRHX-1220", "1", "230", "50/60", "220", "2,4"},
           {"V7", "DRHX-1790", "1", "230", "50/60", "790", "4,4"}
        }
        ' The empty string is the result when no row matches.
        Dim strRet As String = String.Empty
        ' Linear scan in which the first row matching both _system and _type wins, and _output
        ' picks one of its columns 0–6. An _output outside that range throws
        ' IndexOutOfRangeException, which is not caught. Example: ("K3","N63-3",5) returns "180".
        ' Values stay strings, some with comma decimals, so parsing is left to the caller.
        For i As Integer = 0 To Hoval.GetUpperBound(0)

            If Hoval(i, 0) = _system Then
                If Hoval(i, 1) = _type Then
                    strRet = Hoval(i, _output)
                    Exit For
                End If
            End If
        Next


        Return strRet
    End Function

End Class

Public Module Condivise_
    ''' <summary>
    ''' Single Condivise instance, created when the module is first used.
    ''' </summary>
    Public CondiviseF As New Condivise
End Module

'*****************************************************************************************************************************************************
'CLASSE CON LE VARIABILI PUBBLICHE GLOBALI
'*****************************************************************************************************************************************************
Public Structure Dimensioni
    Dim Lunghezza As Double
    Dim Profondità As Double
    Dim Altezza As Double
End Structure

Public Class VarGlobaliF
    ''' <summary>
    ''' Camion and Container are structure fields, so the constructor sets their members in place.
    ''' Copying one into a local variable gives an independent copy.
    ''' </summary>
    Public Camion As Dimensioni
    Public Container As Dimensioni
    Public Modulo As Integer
    Public HVascaIncassata As Integer

    Public Sub New()
        '*****************************************************************************************************************************************************
        'Assegnazione dimensioni camion
        'UNITA' DI MISURA IN MILLIMETRI
        '*****************************************************************************************************************************************************
        'Camion dimensioni 2 step nuovo standard
        Modulo = 160
        ' All values are in millimetres and are fixed here at construction.
        Camion.Lunghezza = 13600
        Camion.Altezza = 2700
        Camion.Profondità = 2450

        'Container dimensioni 2 step nuovo standard
        Container.Lunghezza = 12000
        Container.Altezza = 2570
        Container.Profondità = 2290

        'COSTANTE ALTEZZA VASCA INCASSATA ESPRESSA IN MM
        HVascaIncassata = 40

    End Sub


End Class

''' <summary>
''' VarGlob is shared by all code that reads it, so a change to one of its fields is seen
''' everywhere, including by ControlHeightBA.
''' </summary>
Public Module VarGlobali_
    '*****************************************************************************************************************************************************
    'VARIABILI GLOBALI PUBBLICHE
    '*****************************************************************************************************************************************************
    Public VarGlob As New VarGlobaliF

End Module
