' Returns one technical datum or price for a section's coil on each call, chosen by a keyword in
' argument slot 1. FA_DatiBatteria reads the section class from the shared O store and picks the
' key prefixes for the coil to read: the KVT2 coil for ERC, the KVT1 coil for ERH, otherwise the
' plain coil. It then reads that coil's fields and branches on the keyword, with the manufacturer
' id (fabid) choosing per-maker values in several branches. FA_LarghezzaBB supplies the section
' width used by VARIAZIONE, and FA_DiametroDBM supplies the diameter text for DIAMETROTUBI. A
' normal finish sets the argument's Command to "/OK".
Imports SELLENIX.MENUModule
Imports SELLENIX.modellazioneModule
Imports SELLENIX.SaaModule
Imports SELLENIX.winRtn
Imports DrakeModuloClienti.DataAccessProvider
Imports Magic.ModernUI
Imports Magic.ModernUI.Core.DataServices
Imports Numero
Imports System.IO.Compression

Partial Friend Class CCOMMON

    Function FA_DatiBatteria(ByVal oArg) As Object
        '---------------------------------------
        'Funzione della LookUp di Ottenimento dati Batteria
        '
        'Argomenti:
        'oArg -> ARRAY di Stringhe/Int
        'IN(0) -> Integer  : -- Reservato -
        'IN(1) -> String : Tipo di dato da Ottenere
        'IN(2) -> Stringa  : Modello Carrozzeria
        'IN(3) -> Stringa  : Modello Coil Loader
        '
        'OUT(0) -> ANY     : Dato Ottenuto
        'OUT(1) -> BOolean : FALSE se considerata COMPLETA la selezione per arrivare al VALORE
        '
        'Spiegazione:
        '~~~~~~~~~~~~~~~~~~~~~
        '
        'Altre Funzioni Chiamate:
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'LetturaDB

        FA_DatiBatteria = ""

        ' sValue carries every branch's result to the single exit at the end; a keyword that is
        ' not handled returns "".
        Dim sValue As String = String.Empty
        Dim iValue As Integer = 0
        Dim alRecord As New ArrayList

        ' The keyword is compared exactly and case-sensitively against the Case labels below.
        Dim sDato As String = oArg.Item(1)
        ' The section class chooses the coil prefixes here, and VARIAZIONE reads it again to
        ' choose which field of scode to parse.
        Dim sKInterfaccia As String = O.GetValue("SE.OUT.classkz")

        'MODELLO DI CARROZZERIA
        Dim sTipoBatteria As Integer = O.GetValue("SE.OUT.intheight")         '"ACO-3C-R50"
        ' The inner section width in mm; SPFORCINE and SPCURVE subtract the coil width from it to
        ' centre a CH3 coil.
        Dim sLarghezzaBatteria As Integer = O.GetValue("SE.OUT.intwidth")          '"ACO-3C-R50"

        '12/2018
        Dim iTipoBatteria As Integer = 0

        ' The manufacturer id. Ids 20, 40, 53 and 99 have their own branches in some keywords; any
        ' other id takes each Select's default.
        Dim sFabID As Integer = O.GetValue("SE.CO1.OUT.FAB.fabid")
        '############################################################################################################################

        'CORREZIONI PER TUBE/TUBE SPACER/INTERLEAVING
        Dim dCorrezioneTemperatura As Double = 0
        ' OUT keys hold the selected coil's data and INP keys hold its inputs (wtid, matid3). Both
        ' prefixes must point at the same coil, or price and material would come from different
        ' coils.
        Dim sCorrezioneSulPrefisso As String = "SE.CO1.OUT."
        Dim sCorrezioneSulPrefissoIN As String = "SE.CO1.INP."
        ' dCorrezioneTemperatura is 1 in every branch, so in PREZZO the multiplication only rounds
        ' the base price to an integer.
        Select Case sKInterfaccia
            Case "ERC"                                              'Ritorno Doppio con Condensatore
                sCorrezioneSulPrefisso = "SE.CO1.OUT.KVT2."
                sCorrezioneSulPrefissoIN = "SE.CO1.INP.KVT2."
                dCorrezioneTemperatura = 1
            Case "ERH"                                              'Ritorno Doppio con Riscaldatore
                sCorrezioneSulPrefisso = "SE.CO1.OUT.KVT1."
                sCorrezioneSulPrefissoIN = "SE.CO1.INP.KVT1."
                dCorrezioneTemperatura = 1
            Case Else
                sCorrezioneSulPrefisso = "SE.CO1.OUT."
                sCorrezioneSulPrefissoIN = "SE.CO1.INP."
                dCorrezioneTemperatura = 1
        End Select

        'ESTRAGGO I DATI TECNICI DEL PACCHETTO
        Dim sTipoFin As String = O.GetValue(sCorrezioneSulPrefisso & "wtname")
        Dim sNumRow As String = O.GetValue(sCorrezioneSulPrefisso & "rows")
        ' conin is read into both iNipp and dNip; only iNipp is used, as the lookup key of the
        ' NIPPLI table.
        Dim iNipp As Integer = O.GetValue(sCorrezioneSulPrefisso & "conin")              'iNippFakePezzi
        Dim iStatorHeight As Integer = O.GetValue(sCorrezioneSulPrefisso & "height")
        Dim iStatorCirc As Integer = O.GetValue(sCorrezioneSulPrefisso & "circ")
        Dim iWTID As Integer = O.GetValue(sCorrezioneSulPrefissoIN & "wtid")
        Dim dNip As Integer = O.GetValue(sCorrezioneSulPrefisso & "conin")              'iNippFinitoInMm
        Dim iTubeRow As Integer = O.GetValue(sCorrezioneSulPrefisso & "rows")
        ' dTubeDiam has no declared type and keeps whatever GetValue returns. VARIAZIONE replaces
        ' it with the width parsed from scode before comparing it with dDinMob.
        Dim dTubeDiam = O.GetValue(sCorrezioneSulPrefisso & "deptht")
        Dim iStatorWidth As Integer = O.GetValue(sCorrezioneSulPrefisso & "width")
        ' rlg gives the row count that selects the price bands in PREZZO.
        Dim iStatorRows As Integer = O.GetValue(sCorrezioneSulPrefisso & "rlg")
        Dim sPricer As Double = O.GetValue(sCorrezioneSulPrefisso & "price")
        Dim iCoilMatid As Integer = O.GetValue(sCorrezioneSulPrefissoIN & "matid3")
        Dim sStatorGeo As String = O.GetValue(sCorrezioneSulPrefisso & "geo")
        Dim sStatorClass As String = O.GetValue(sCorrezioneSulPrefisso & "classkz")

        '01/2018 Modifica per calcolo DIN Mobile
        Dim dDinMob As Integer = FA_LarghezzaBB(oArg)


        'Fitra v Media <= 110
        Dim dFilTempo As Double = 0
        Dim dFilDP = 0
        Dim bTanica = False

        ' bTanica is set only for class CH1 coils whose medte value exceeds 110. It then switches
        ' PRESSIONI and TEMPLIMIT to their alternative values for fabid 20 and 53.
        If sStatorClass = "CH1" Then
            dFilTempo = O.GetValue(sCorrezioneSulPrefisso & "medte")
            If dFilTempo > 110 Then
                bTanica = True
            End If
        End If

        ' Material id 302 is folded into 3, so later material checks see one id for both.
        If iCoilMatid = 302 Then
            iCoilMatid = 3
        End If

        Select Case sDato
            Case "PREZZO"
                ' The base price comes from the coil's price field and is rounded by CInt, which
                ' rounds halves to even: 1234.5 becomes 1234.
                Dim iPrice As Double = sPricer
                iPrice = CInt(iPrice * dCorrezioneTemperatura)

                ' Only material id 6 gets this surcharge. The band is chosen first by coil width
                ' (up to 1000, 2000, 3000 or more), then by rows in steps of 10. Example: width
                ' 1500 and 25 rows fall in the second width band and the third row band, adding
                ' 575.
                If iCoilMatid = 6 Then
                    Select Case iStatorWidth
                        Case Is <= 1000
                            Select Case iStatorRows
                                Case Is <= 10
                                    iPrice += 315
                                Case Is <= 20
                                    iPrice += 325
                                Case Is <= 30
                                    iPrice += 400
                                Case Is <= 40
                                    iPrice += 475
                                Case Is <= 50
                                    iPrice += 550
                                Case Is <= 60
                                    iPrice += 625
                                Case Is <= 70
                                    iPrice += 700
                                Case Is <= 80
                                    iPrice += 775
                                Case Else
                                    iPrice += 850
                            End Select
                        Case Is <= 2000
                            Select Case iStatorRows
                                Case Is <= 10
                                    iPrice += 490
                                Case Is <= 20
                                    iPrice += 500
                                Case Is <= 30
                                    iPrice += 575
                                Case Is <= 40
                                    iPrice += 650
                                Case Is <= 50
                                    iPrice += 725
                                Case Is <= 60
                                    iPrice += 800
                                Case Is <= 70
                                    iPrice += 875
                                Case Is <= 80
                                    iPrice += 950
                                Case Else
                                    iPrice += 1025
                            End Select
                        Case Is <= 3000
                            Select Case iStatorRows
                                Case Is <= 10
                                    iPrice += 665
                                Case Is <= 20
                                    iPrice += 675
                                Case Is <= 30
                                    iPrice += 750
                                Case Is <= 40
                                    iPrice += 825
                                Case Is <= 50
                                    iPrice += 900
                                Case Is <= 60
                                    iPrice += 975
                                Case Is <= 70
                                    iPrice += 1050
                                Case Is <= 80
                                    iPrice += 1120
                                Case Else
                                    iPrice += 1195
                            End Select
                        Case Else
                            Select Case iStatorRows
                                Case Is <= 10
                                    iPrice += 835
                                Case Is <= 20
                                    iPrice += 845
                                Case Is <= 30
                                    iPrice += 920
                                Case Is <= 40
                                    iPrice += 995
                                Case Is <= 50
                                    iPrice += 1070
                                Case Is <= 60
                                    iPrice += 1145
                                Case Is <= 70
                                    iPrice += 1220
                                Case Is <= 80
                                    iPrice += 1295
                                Case Else
                                    iPrice += 1370
                            End Select
                    End Select
                End If

                ' CH3 coils get an extra surcharge on top of the material one, banded by rows
                ' alone. Example: 25 rows adds 285, and 85 rows falls to the last band and adds
                ' 675.
                If O.GetValue(sCorrezioneSulPrefisso & "classkz") = "CH3" Then
                    Select Case iStatorRows
                        Case Is <= 30                                                            'Da valuatre prezzi
                            iPrice += 285
                        Case Is <= 40
                            iPrice += 300
                        Case Is <= 50
                            iPrice += 375
                        Case Is <= 60
                            iPrice += 450
                        Case Is <= 70
                            iPrice += 525
                        Case Is <= 80
                            iPrice += 600
                        Case Else
                            iPrice += 675
                    End Select
                End If

                ' The numeric price is converted to text here; the caller receives a string.
                sValue = iPrice

            Case "SPESSOREALETTE"
                Select Case sFabID
                    Case 20
                        ' For fabid 20 the datum comes from RitornaCarattere on the fin type name
                        ' with index 1; SPESSORETUBO and SPESSORETELAIO pass 2 and 3 with the same
                        ' delimiters.
                        sValue = RitornaCarattere(sTipoFin, "(", "-", 1)
                    Case 53
                        ' For fabid 53 the fourth character of the fin type name picks the fin
                        ' thickness, and an unlisted letter gets 0.12. The name needs at least
                        ' four characters for Substring.
                        Select Case sTipoFin.Substring(3, 1)
                            Case "A", "C", "E", "H", "K", "N"  ' BAT.  "ABCEHKN"
                                sValue = FA_SVirgoleCHAR_I(0.12)
                            Case "B", "F", "L", "O"            ' RAD.  "BFLO"
                                sValue = FA_SVirgoleCHAR_I(0.18)
                            Case "D", "M", "P", "Q"
                                sValue = FA_SVirgoleCHAR_I(0.11)
                            Case "G"
                                sValue = FA_SVirgoleCHAR_I(0.23)
                            Case "I", "J"
                                sValue = FA_SVirgoleCHAR_I(0.15)
                            Case Else
                                sValue = FA_SVirgoleCHAR_I(0.12)
                        End Select
                    Case 99   '10982
                        sValue = ""
                    Case Else
                        sValue = ""
                End Select

            Case "SPESSORETUBO"
                Select Case sFabID
                    Case 20
                        sValue = RitornaCarattere(sTipoFin, "(", "-", 2)
                    Case 53
                        ' Here the third character of the fin type name picks the tube thickness,
                        ' and an unlisted letter gets 0.35.
                        Select Case sTipoFin.Substring(2, 1)
                            Case "A", "E"
                                sValue = FA_SVirgoleCHAR_I(0.35)
                            Case "B", "J", "M"      ' H
                                sValue = FA_SVirgoleCHAR_I(0.7)
                            Case "C", "H", "K", "L" ' H
                                sValue = FA_SVirgoleCHAR_I(1)
                            Case "D", "I"
                                sValue = FA_SVirgoleCHAR_I(0.38)
                            Case "F"
                                sValue = FA_SVirgoleCHAR_I(0.75)
                            Case "G"
                                sValue = FA_SVirgoleCHAR_I(1.2)
                            Case "Q"
                                sValue = FA_SVirgoleCHAR_I(0.6)
                            Case Else
                                sValue = FA_SVirgoleCHAR_I(0.35)
                        End Select
                    Case 99   '10982
                        sValue = ""
                    Case Else
                        sValue = ""
                End Select

            Case "SPESSORETELAIO"
                Select Case sFabID
                    Case 20
                        sValue = RitornaCarattere(sTipoFin, "(", "-", 3)
                    Case 53
                        ' The three checks are independent, so the last matching marker wins: a
                        ' name containing both "fz15-" and "fz30-" gives "3,0". Contains is
                        ' case-sensitive, and a name with no marker leaves sValue "".
                        If sTipoFin.Contains("fz15-") Then
                            sValue = "1,5"
                        End If
                        If sTipoFin.Contains("fz20-") Then
                            sValue = "2,0"
                        End If
                        If sTipoFin.Contains("fz30-") Then
                            sValue = "3,0"
                        End If
                    Case 99   '10982
                        sValue = "1,5"
                    Case Else
                        sValue = ""
                End Select

            ' SPESSOREBATTERIA, HCI, HCS and INTERASSE always return the literal "ERROR".
            Case "SPESSOREBATTERIA"

                sValue = "ERROR"
            Case "HCI"
                'LARGHEZZA VASCA
                sValue = "ERROR"

            Case "HCS"
                'ALTEZZA BATTERIA
                sValue = "ERROR"

            Case "INTERASSE"
                sValue = "ERROR"
            Case "SPFORCINE"
                ' The default spacing depends only on geometry: "25" gives 40, any other geometry
                ' gives 65.
                If sStatorGeo = "25" Then
                    sValue = 40
                Else
                    sValue = 65
                End If
                If O.GetValue(sCorrezioneSulPrefisso & "classkz") = "CH3" Then
                    ' For a CH3 coil, when ListID returns 0 for the LCOLL entry, the spacing
                    ' centres the coil in the section. Example: a 1200 width with a 1000 coil
                    ' gives (1200 - 10 - 1000) / 2 = 95. A negative result is set to 0.
                    If O.ListID("CO.AC", "OUT.textext", "LCOLL") = 0 Then
                        sValue = CInt((sLarghezzaBatteria - 10 - iStatorWidth) / 2)
                        If sValue < 0 Then sValue = 0
                    End If
                End If
                ' Fabid 40 always gets 40, overriding both the default and the CH3 centring.
                If sFabID = 40 Then sValue = 40
            Case "PRESSIONI"
                Select Case sFabID
                    Case 20
                        ' Fabid 20 drops the first pressure from 15 to 10 when bTanica is set; the
                        ' other ids ignore bTanica.
                        If bTanica Then sValue = "10 / 24" Else sValue = "15 / 24"
                    Case 53
                        sValue = "8 / 12"
                    Case 40
                        '---------------------20022023-----------------------
                        sValue = "16/18"
                    Case Else
                        sValue = "N/A"
                End Select
            Case "TEMPLIMIT"
                Select Case sFabID
                    Case 20
                        If bTanica Then  '10993
                            Dim dSpessTubo As Double = O.GetValue(sCorrezioneSulPrefisso & "WTP.tubethk")
                            ' The ElseIf order matters because the bounds overlap. For geometry
                            ' "30", thickness 0.35 gives -10 / 120 and 0.5 gives -10 / 140. For
                            ' "40" or "60", 0.7 gives 140 and 0.9 gives 160. A thickness above 1,
                            ' or any other geometry, gives "ERROR".
                            If dSpessTubo <= 0.5 And sStatorGeo = "25" Then
                                sValue = "-10 / 140"
                            ElseIf dSpessTubo <= 0.4 And sStatorGeo = "30" Then
                                sValue = "-10 / 120"
                            ElseIf dSpessTubo <= 0.6 And sStatorGeo = "30" Then
                                sValue = "-10 / 140"
                            ElseIf dSpessTubo <= 0.75 And (sStatorGeo = "40" Or sStatorGeo = "60") Then '10993    
                                sValue = "-10 / 140"
                            ElseIf dSpessTubo <= 1 And (sStatorGeo = "40" Or sStatorGeo = "60") Then
                                sValue = "-10 / 160"
                            Else
                                sValue = "ERROR"
                            End If
                        Else
                            ' Fabid 20 without bTanica gets a fixed range, and WTP.tubethk is not
                            ' read.
                            sValue = "-10 / 110"
                        End If
                    Case 53
                        If bTanica Then
                            sValue = "0 / 95"
                        Else
                            sValue = "0 / 110"
                        End If
                    Case Else    '10982'
                        sValue = "N/A"
                End Select
            Case "NIPPLI"
                ' The default follows the geometry rule of SPFORCINE but with 45 instead of 40.
                ' Only fabid 40 replaces it with the table value below.
                If sStatorGeo = "25" Then
                    sValue = 45
                Else
                    sValue = 65
                End If

                If sFabID = 40 Then
                    Dim oDicMM As New Dictionary(Of Integer, Integer)
                    Dim iMM As Integer = 0

                    ' The first character of the fin type name chooses the table. Any other
                    ' character leaves the dictionary empty, so every lookup fails.
                    Dim prime_piu_sinistra As String = sTipoFin.Substring(0, 1)

                    Select Case prime_piu_sinistra
                        ' CASO 1
                        Case "5", "6", "7" ' TUBO H
                            ' RAME 0.25 and 0.35 
                            oDicMM.Add(15, 12)
                            oDicMM.Add(20, 12)
                            oDicMM.Add(25, 13)
                            oDicMM.Add(35, 18)
                            oDicMM.Add(40, 22)
                            oDicMM.Add(50, 29)
                            oDicMM.Add(65, 37)
                            oDicMM.Add(80, 50)
                            oDicMM.Add(100, 61)
                        Case "8", "A" 'TUBO D
                            ' RAME 0.25 and 0.35 
                            oDicMM.Add(15, 21)
                            oDicMM.Add(20, 21)
                            oDicMM.Add(25, 21)
                            oDicMM.Add(35, 21)
                            oDicMM.Add(40, 24)
                            oDicMM.Add(50, 32)
                            oDicMM.Add(65, 39)
                            oDicMM.Add(80, 53)
                            oDicMM.Add(100, 64)
                    End Select

                    ' TryGetValue leaves iMM at 0 when conin is not a key, and 0 marks "not
                    ' found". Example: name starting "5" with conin 50 maps to 29, giving 29 + 40
                    ' = 69.
                    oDicMM.TryGetValue(iNipp, iMM)
                    If iMM = 0 Then
                        MsgBox("Nip not found" & vbCrLf & "Contact it department!")
                        sValue = ""
                    Else
                        sValue = iMM + 40
                    End If
                End If

            ' SPCURVE follows SPFORCINE's logic: defaults of 30 or 40 by geometry, CH3 centring,
            ' then fabid 40 forced to 40.
            Case "SPCURVE"
                If sStatorGeo = "25" Then
                    sValue = 30
                Else
                    sValue = 40
                End If

                If O.GetValue(sCorrezioneSulPrefisso & "classkz") = "CH3" Then
                    If O.ListID("CO.AC", "OUT.textext", "LCOLL") = 0 Then
                        sValue = CInt((sLarghezzaBatteria - 10 - iStatorWidth) / 2)
                        If sValue < 0 Then sValue = 0
                    End If
                End If

                If sFabID = 40 Then sValue = 40
            Case "DIAMETROTUBI"
                ' Every fabid branch calls FA_DiametroDBM with the same one-element list holding
                ' "". The result therefore depends only on the coil geometry, not on fabid.
                Select Case sFabID
                    Case 20
                        alRecord.Add("")
                        sValue = FA_DiametroDBM(alRecord)
                    Case 40
                        alRecord.Add("")
                        sValue = FA_DiametroDBM(alRecord)                        '5/8"
                    Case 53
                        alRecord.Add("")
                        sValue = FA_DiametroDBM(alRecord)
                    Case 99
                        alRecord.Add("")
                        sValue = FA_DiametroDBM(alRecord)
                    Case Else
                        alRecord.Add("")
                        sValue = FA_DiametroDBM(alRecord)
                End Select
            Case "TIPOALETTA"
                ' Every branch returns "LISCIA", whatever the fabid.
                Select Case sFabID
                    Case 20
                        sValue = "LISCIA"
                    Case 40
                        sValue = "LISCIA"
                    Case 53
                        sValue = "LISCIA"
                    Case 99
                        sValue = "LISCIA"
                    Case Else
                        sValue = "LISCIA"
                End Select


            Case "VARIAZIONE"
                Dim scode As String = O.GetValue("CO.INP.scode")

                ' An empty or missing scode returns "" at once. Like the other early returns
                ' below, this leaves oArg.Command unset.
                If scode IsNot Nothing AndAlso scode.Length > 0 Then

                    Select Case O.GetValue("SE.OUT.classkz")
                        Case "ERH"
                            ' scode is split on ";": ERH parses the first field and ERC the
                            ' second, and other classes parse the whole string. A field that is
                            ' not an integer returns "".
                            If Not Integer.TryParse(Split(scode, ";")(0), dTubeDiam) Then
                                Return ""
                            End If
                        Case "ERC"
                            If Not Integer.TryParse(Split(scode, ";")(1), dTubeDiam) Then
                                Return ""
                            End If
                        Case Else
                            If Not Integer.TryParse(scode, dTubeDiam) Then
                                Return ""
                            End If
                    End Select
                Else
                    Return ""
                End If

                ' Equal widths mean no variation and give "". Otherwise the percent difference
                ' between the section width and the selected width is spread over twice the tube
                ' rows.
                If dTubeDiam <> dDinMob Then


                    ' Example: section width 1100, selected width 1000 and 4 rows give (1100 /
                    ' 1000 - 1) * 100 = 10, then CInt(10 / 8) = 1, returned as "+1% Max". Width
                    ' 900 with 2 rows gives -10 / 4 = -2.5, which CInt rounds to even, giving "-2%
                    ' Max".
                    dFilDP = ((dDinMob / dTubeDiam - 1) * 100)

                    sValue = CInt(dFilDP / (iTubeRow * 2))
                    If sValue > 0 Then
                        sValue = "+" & sValue & "% Max"
                    Else
                        sValue = sValue & "% Max"
                    End If

                Else

                    sValue = ""

                End If


            Case Else
                sValue = ""
        End Select

        FA_DatiBatteria = sValue
        ' "/OK" tells the caller the lookup finished; it is set only on this path, after every
        ' branch that does not return early.
        oArg.Command = "/OK"
    End Function

    ''' <summary>
    ''' The "DIN mobile" of FA_DatiBatteria: the inner width in mm of the section that holds the
    ''' coil (SE.OUT.intwidth), which VARIAZIONE compares with the width the coil was selected
    ''' for (CO.INP.scode). oArg is the command's argument and is not read; the command is left
    ''' as the caller sets it.
    ''' </summary>
    Private Function FA_LarghezzaBB(ByVal oArg As Object) As Integer
        'DIMENSIONE INTERNA DEL MOBILE (larghezza base batterie)
        FA_LarghezzaBB = O.ToVal(O.GetValue("SE.OUT.intwidth"))
    End Function

    ''' <summary>
    ''' The outer tube diameter of the section's coil, in inches, from its geometry (the tube pitch in
    ''' mm): 25 gives 3/8", 30 gives 1/2", 40 and 60 give 5/8"; any other geometry gives "".
    ''' ERC reads the KVT2 coil and ERH the KVT1 coil, as FA_DatiBatteria does. alRecord(0) is
    ''' reserved, like IN(0) of FA_DatiBatteria.
    ''' </summary>
    Private Function FA_DiametroDBM(ByVal alRecord As ArrayList) As String
        ' A class other than ERC or ERH keeps the plain coil prefix, matching the defaults in
        ' FA_DatiBatteria.
        Dim sPrefisso As String = "SE.CO1.OUT."
        Select Case O.GetValue("SE.OUT.classkz")
            Case "ERC"
                sPrefisso = "SE.CO1.OUT.KVT2."
            Case "ERH"
                sPrefisso = "SE.CO1.OUT.KVT1."
        End Select
        ' The geometry is converted to text and trimmed before comparing, so a numeric or padded
        ' value such as " 25" still matches.
        Select Case O.ToStr(O.GetValue(sPrefisso & "geo")).Trim
            Case "25"
                FA_DiametroDBM = "3/8"""
            Case "30"
                FA_DiametroDBM = "1/2"""
            Case "40", "60"
                FA_DiametroDBM = "5/8"""
            Case Else
                FA_DiametroDBM = ""
        End Select
    End Function
End Class
