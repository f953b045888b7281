' Four independent functions answer layout questions for a refrigerated unit, each reading its
' inputs from keyed values and keeping no state of its own between calls. One decides whether any
' listed section, plus the parts that stick out on its left and right, exceeds the usable truck or
' container depth. Another maps a type code and a panel area onto a stepped value. A third builds
' a six-character flag string from door geometry and a table lookup. The last assembles a readable
' report of every field edited by hand.
Imports iscxlsvb6
Imports VB = Microsoft.VisualBasic
Imports Magic.ModernUI
Imports SELLENIX.Settings
Imports SELLENIX.VarGlobali_
Imports DrakeUI.Framework
Imports System.Net.Mail


Partial Friend Class CCOMMON



#Region " Funtions used by Lays "

    ''' <summary>FUNZIONE GENERALE [Refrigerator]
    ''' Controlla se le sezioni adiacenti pompa/compressore/cond. supera un ingombro massimo
    ''' idonei al trasporto del camion</summary>
    Public Function FA_IngombroTotLaterale(oArg As Object) As Boolean
        ' Result flag: stays False unless some section with its side allowances exceeds InDepth
        ' and DS.OUT.length also exceeds it.
        Dim i As Boolean = False
        Dim j As Integer = 1 ' Direzione aria della sezione in esame
        Dim ListSectionTmp(-1) As String ' Array che conterrà le semicomponenti della sezione in esame
        Dim InDepth As Integer = 0 ' Profondità massima della cella
        ' UN1.se is a comma list of section ids in order; its last entry becomes Sec_master, which
        ' receives a special allowance later.
        Dim ListSectionUN1() As String = Split(O.GetValue("UN1.se"), ",") ' Array che conterrà l'ordine delle sezioni (dal primo ad ultimo)
        Dim ListSectionUN2(-1) As String ' Array che conterrà l'ordine delle sezioni della U.N. 2
        Dim TppMotorCamFAD As Boolean = False
        Dim TppElpDepth As Integer = 0
        Dim TppDXSinDefined As Boolean = False
        Dim TppCamCheck As Boolean = False
        Dim ByPassLeft As Boolean = False 'True By pass e Sx False By pass a Dx 
        Dim TppMotorCam As Boolean = False
        ' DS.se lists the sections to measure; when its first entry is '?', the function returns
        ' False at once.
        Dim ListSectAll() As String = Split(O.GetValue("DS.se"), ",") ' Array che elenca le sezioni che interessano l'ingombro da considerare
        ' estrae l'ultima sezione dalla UN1 usata per individuare il chiodo della N.1 
        Dim Sec_master As Integer = CInt(ListSectionUN1(ListSectionUN1.Length - 1))

        If ListSectAll.Length < 1 OrElse ListSectAll(0) = "?" Then
            Return i
        End If

        'Analizza la profondità del camion o del container
        If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CAMION}") Then
            ' Usable depth is the truck or container depth minus 50, so a depth of 2450 gives an
            ' InDepth of 2400. If neither CAMION nor CONTAINER matches, InDepth stays 0.
            InDepth = CInt(VarGlobali_.VarGlob.Camion.Profondità) - 50
        ElseIf O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CONTAINER}") Then
            InDepth = CInt(VarGlobali_.VarGlob.Container.Profondità) - 50
        End If
        ' Imposta le variabili utilizzate per lo stato della sezione Motore/Compressore

        '###############################################################################
        ' Legge le configurazione delle sezioni Master/Aggregate
        '###############################################################################
        Dim MotoreLato As Boolean = True ' Passa a False se GD.DES.asideop = 1
        ' When asideop is 1, MotoreLato is flipped, which reverses the bypass side chosen below.
        If O.GetValue("GD.DES.asideop") = 1 Then
            MotoreLato = False
        End If

        ' The configuration string is parsed only when MSR is active; TppMotorCam then makes every
        ' section reserve 120 on the bypass side.
        If O.GetValue("GD.MSR.active") = 1 Then
            Dim _CfgaEVAP As String = O.GetValue("GD.MSR.cfg")
            Dim _ArSplitCfgeVAP() As String

            Dim _ArSplitCfgEVAPpte() As String
            Dim _CfgEVAPpnt As String
            _ArSplitCfgeVAP = {}
            _ArSplitCfgEVAPpte = {}
            _CfgEVAPpnt = String.Empty
            TppMotorCam = True
            If _CfgaEVAP.Length > 0 Then
                ' Records are split on '§' and their fields on '|'. Field 2 names the setting and
                ' field 3 holds its choice. Because the loop starts at 1, record 0 is never
                ' examined.
                _ArSplitCfgeVAP = DrakeUI.Framework.StringEx.Split(_CfgaEVAP, "§")
                For i0 As Integer = 1 To _ArSplitCfgeVAP.Length - 1
                    _ArSplitCfgEVAPpte = DrakeUI.Framework.StringEx.Split(_ArSplitCfgeVAP(i0), "|")
                    ' A tx53 record sets TppMotorCamFAD: choice tx54 clears it and tx55 sets it.
                    ' Any other choice leaves the earlier value.
                    If _ArSplitCfgEVAPpte(2) = "tx53" Then
                        If _ArSplitCfgEVAPpte(3) = "tx54" Then
                            TppMotorCamFAD = False
                        ElseIf _ArSplitCfgEVAPpte(3) = "tx55" Then

                            TppMotorCamFAD = True
                        End If
                    End If
                    ' The first tx93 record ends the scan, so records after it are ignored.
                    ' TppCamCheck becomes True only for the choice tx94.
                    If _ArSplitCfgEVAPpte(2) = "tx93" Then
                        If _ArSplitCfgEVAPpte(3) = "tx94" Then
                            TppCamCheck = True
                        End If
                        Exit For
                    End If
                Next i0
            End If
            ' elpdepth is read only when FAD is on; otherwise TppElpDepth stays 0.
            If TppMotorCamFAD Then
                TppElpDepth = O.GetValue("GD.MSR.elpdepth")
            End If
        End If
        '###############################################################################
        ' Imposta il lato (Sx / Dx) su cui grava l'ingombro del compressore
        '###############################################################################
        If MotoreLato Then
            ' ByPassLeft is True exactly when MotoreLato and TppCamCheck agree. For example,
            ' asideop 1 with no tx94 choice gives a left bypass.
            If TppCamCheck Then
                ByPassLeft = True
            Else
                ByPassLeft = False
            End If
        Else
            If TppCamCheck Then
                ByPassLeft = False
            Else
                ByPassLeft = True
            End If
        End If

        '###############################################################################
        ' Loop per controllare che non siano presenti Tappi a DX o a SX Diversa Unità Narrativa!
        '###############################################################################
        For k As Integer = 0 To ListSectionUN1.Length - 1
            ' Any ELP semicomponent in a UN1 or UN2 section sets TppDXSinDefined. That flag later
            ' withholds the extra ELP allowance on the master section.
            If O.ExecuteString("{MI:LISTTEST;SE" & ListSectionUN1(k) & ".SC;OUT.classkz;ELP}") <> 0 Then
                TppDXSinDefined = True
            End If
        Next

        ' UN2 is optional; when its list is '?' or empty, only UN1 is scanned.
        If O.GetValue("UN2.se") = "?" Or O.GetValue("UN2.se") = "" Then
        Else
            ListSectionUN2 = Split(O.GetValue("UN2.se"), ",")
            For k As Integer = 0 To ListSectionUN2.Length - 1
                If O.ExecuteString("{MI:LISTTEST;SE" & ListSectionUN2(k) & ".SC;OUT.classkz;ELP}") <> 0 Then
                    TppDXSinDefined = True
                End If
            Next
        End If
        '###############################################################################
        ' Loop di tutte le Sezioni della Lista verso la N.1
        '###############################################################################
        For nSe As Integer = 0 To ListSectAll.Count - 1
            ' ###################################################################
            ' Setta la larghezza della sezione
            ' ###################################################################
            Dim IngombroSez As Integer = O.GetValue("SE" & ListSectAll(nSe) & ".OUT.width")
            ' These per-section accumulators restart for every section, so widths never carry over
            ' from one section to the next.
            Dim IngombroDP As Integer = 0
            Dim WidthDPLeft As Integer = 0 'Ingombro dei DP a Sx
            Dim WidthDPRigth As Integer = 0 'Ingombro dei DP a Dx
            Dim ExcluseSec(-1) As String ' Array che salva le aperture della sezione
            Dim DPFound As Boolean = False
            ListSectionTmp = {}
            ListSectionTmp = Split(O.GetValue("SE" & ListSectAll(nSe) & ".sc"), ",")
            ' The air direction returned here decides which physical side onside 1 and onside 2
            ' map to.
            j = CInt(O.ExecuteString("{MI:SEAIRDIR;" & O.GetValue("SE" & ListSectAll(nSe) & ".un") & ";" & ListSectAll(nSe) & "}"))

            ' Under MSR, 120 is reserved on the bypass side before any part is measured; later
            ' maxima can only raise it.
            If TppMotorCam Then
                If ByPassLeft Then
                    WidthDPLeft = 120
                Else
                    WidthDPRigth = 120
                End If
            End If

            ' Loop per controllare se esiste / esistono il DP
            For k As Integer = 0 To ListSectionTmp.Count - 1
                ' Each semicomponent is measured on its own. Only ELP, FU and REP set DPFound and
                ' contribute a depth, while JS and JSB instead force at least 130 on the left.
                IngombroDP = 0
                DPFound = False
                Select Case O.GetValue("SC" & ListSectionTmp(k) & ".OUT.classkz")
                    Case "ELP"
                        ' ELP parts count only under FAD. They use the shared elpdepth rather than
                        ' a depth of their own.
                        If Not TppMotorCamFAD Then
                            Continue For
                        End If
                        IngombroDP = TppElpDepth
                        DPFound = True
                        TppDXSinDefined = True

                    Case "FU"
                        'KD Doors
                        If O.GetValue("SC" & ListSectionTmp(k) & ".OUT.ipid") > 3 And O.GetValue("GD.MSR.active") = 1 Then ' Escludo le KD porte di un compressore per la 12eck
                            Continue For
                        End If
                        IngombroDP = O.GetValue("SC" & ListSectionTmp(k) & ".OUT.depth")
                        DPFound = True
                    Case "REP"
                        IngombroDP = O.GetValue("SC" & ListSectionTmp(k) & ".OUT.depth")
                        DPFound = True
                    Case "JS", "JSB"
                        If WidthDPLeft < 130 Then
                            WidthDPLeft = 130
                        End If
                End Select

                ' imposta la larghezza massima dei DP per la sezione in esame
                If DPFound Then
                    ' onside 1 goes left when the air direction is 1 and right otherwise; onside 2
                    ' is the mirror of that, and any other value goes left. Example: a REP part of
                    ' depth 200 with onside 2 and direction 1 raises WidthDPRigth to at least 200.
                    Select Case O.GetValue("SC" & ListSectionTmp(k) & ".INP.onside")
                        Case 1
                            If j = 1 Then
                                If IngombroDP > WidthDPLeft Then WidthDPLeft = IngombroDP
                            Else
                                If IngombroDP > WidthDPRigth Then WidthDPRigth = IngombroDP
                            End If
                        Case 2
                            If j = 1 Then
                                If IngombroDP > WidthDPRigth Then WidthDPRigth = IngombroDP
                            Else
                                If IngombroDP > WidthDPLeft Then WidthDPLeft = IngombroDP
                            End If
                        Case Else
                            If IngombroDP > WidthDPLeft Then WidthDPLeft = IngombroDP
                    End Select
                End If
            Next

            ExcluseSec = {}
            ' The openings of the section are also scanned, but only for JS and JSB parts, which
            ' again force a left width of at least 130.
            ExcluseSec = Split(O.GetValue("SE" & ListSectAll(nSe) & ".op"), ",")
            For i2 As Integer = 0 To ExcluseSec.Count - 1
                ' Loop per controllare se esiste / esistono il DP
                ListSectionTmp = {}
                ListSectionTmp = Split(O.GetValue("OP" & ExcluseSec(i2) & ".sc"), ",")
                For k2 As Integer = 0 To ListSectionTmp.Count - 1
                    Dim ClassSc As String = O.GetValue("SC" & ListSectionTmp(k2) & ".OUT.classkz")
                    If ClassSc = "JS" Or ClassSc = "JSB" Then
                        If WidthDPLeft < 130 Then
                            WidthDPLeft = 130
                        End If
                    End If
                Next
            Next i2

            ' ##########################################################################################################
            ' Aggiunge il '+ 54/+90' per il lato vano tecnico 
            ' ##########################################################################################################
            If TppMotorCam = False Then
                ' Without MSR, a VF section reserves extra left width if any of CONEC1 to CONEC4
                ' is present. The amount is 54 by default, or 90 when GD.CER.id is 3 or a ROOF or
                ' ROOFS accessory exists.
                If O.GetValue("SE" & ListSectAll(nSe) & ".OUT.classkz") = "VF" Then
                    Dim _extraWCon As Integer = 54
                    'Modifica per 12eck gas
                    If CInt(O.GetValue("GD.CER.id").ToString.Trim) = 3 Then _extraWCon = 90

                    '20/02/2018 Modifica : aumentata extra a 90mm per tetto
                    If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOF}") Then _extraWCon = 90
                    If O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOFS}") Then _extraWCon = 90

                    If O.ExecuteString("{MI:LISTTEST;SE" & ListSectAll(nSe) & ".CO1.AC;OUT.textext;CONEC1}") <> 0 Then
                        If WidthDPLeft < _extraWCon Then WidthDPLeft = _extraWCon
                    End If
                    If O.ExecuteString("{MI:LISTTEST;SE" & ListSectAll(nSe) & ".CO1.AC;OUT.textext;CONEC2}") <> 0 Then
                        If WidthDPLeft < _extraWCon Then WidthDPLeft = _extraWCon
                    End If
                    If O.ExecuteString("{MI:LISTTEST;SE" & ListSectAll(nSe) & ".CO1.AC;OUT.textext;CONEC3}") <> 0 Then
                        If WidthDPLeft < _extraWCon Then WidthDPLeft = _extraWCon
                    End If
                    If O.ExecuteString("{MI:LISTTEST;SE" & ListSectAll(nSe) & ".CO1.AC;OUT.textext;CONEC4}") <> 0 Then
                        If WidthDPLeft < _extraWCon Then WidthDPLeft = _extraWCon
                    End If
                End If
            End If


            ' When FAD is on and no ELP part was found anywhere, the master section still reserves
            ' elpdepth on the bypass side.
            If ListSectAll(nSe) = Sec_master AndAlso TppDXSinDefined = False AndAlso TppMotorCamFAD Then
                If ByPassLeft Then
                    If WidthDPLeft < TppElpDepth Then WidthDPLeft = TppElpDepth
                Else
                    If WidthDPRigth < TppElpDepth Then WidthDPRigth = TppElpDepth
                End If
            End If

            '###############################################################################
            'Analisi dimensione tappi oltre l'ingombro
            '###############################################################################
            If IngombroSez + WidthDPRigth + WidthDPLeft > InDepth Then
                ' Exceeding the depth is not enough on its own; DS.OUT.length must also exceed
                ' InDepth. Example: 2200 + 120 + 130 = 2450 > 2400. A DS length of 2500 returns
                ' True at once, while a length of 2300 moves on to the next section.
                Dim IdDPBP As Integer = CInt(O.GetValue("DS.OUT.length"))
                If IdDPBP > InDepth Then
                    i = True
                    Return i
                End If
            End If

        Next nSe
        ' Reaching this point means no section met both conditions.
        Return i
    End Function

    ''' <summary>FUNZIONE GENERALE [Refrigerator]
    ''' RITORNA  in funzione del tipo e della superficie il relativo valore</summary>
    Public Function FA_NmSerr(oArg As Object) As Object
        Dim tbFCP As String = String.Empty
        Dim wFCP As Double = 0
        Dim ptulFCP As Double = 0
        Dim ptukFCP As Double = 0
        Dim maFCP As Double = 0
        Dim tlugFCP As Double = 0

        ' Only item 1 of the argument is used, as the type code that picks the rule.
        tbFCP = oArg.item(1)

        ' torq is read in every case but returned only for types other than ERI and CLA3.
        tlugFCP = CDbl(O.GetValue("SC.OUT.torq"))
        Select Case tbFCP
            Case "ERI"
                ptulFCP = CDbl(O.GetValue("SE.CO1.OUT.ptul"))
                ptukFCP = CDbl(O.GetValue("SE.CO1.OUT.ptuk"))
                ' Both dimensions are divided by 1000 and multiplied. For example, 1200 × 900
                ' gives 1.08, which falls in the <= 2 band and returns 10.
                maFCP = ptulFCP / 1000 * (ptukFCP / 1000)
                Select Case maFCP
                    Case Is <= 1
                        wFCP = 5
                    Case Is <= 2
                        wFCP = 10
                    Case Else
                        wFCP = 20
                End Select
            Case "CLA3"
                ptulFCP = CDbl(O.GetValue("SC.OUT.width"))
                ptukFCP = CDbl(O.GetValue("SC.OUT.height"))
                maFCP = ptulFCP / 1000 * (ptukFCP / 1000)
                ' CLA3 uses the semicomponent's width and height, with five bands doubling from 5
                ' to 80. For example, 2000 × 1500 gives 3.0 and returns 20.
                Select Case maFCP
                    Case Is <= 1
                        wFCP = 5
                    Case Is <= 2
                        wFCP = 10
                    Case Is <= 4
                        wFCP = 20
                    Case Is <= 8
                        wFCP = 40
                    Case Else
                        wFCP = 80
                End Select
            Case Else
                wFCP = tlugFCP
        End Select

        Return wFCP

    End Function
    ''' <summary>FUNZIONE GENERALE [Refrigerator]
    ''' RITORNA  una stringa che identifica i tipi di Rotture p.es: 010001 delle porte</summary>
    Public Function FA_RotDoors(oArg As Object) As Object
        ' The result is the four-character comfort flag followed by the two-character depth flag,
        ' as in '1000' & '01' = '100001'.
        Dim _FlagPortaComfort As String = "0000"
        Dim _FlagPortProfonda As String = "01"
        Dim _MROU As Boolean = False
        Dim idFAB As Integer = 0
        Dim rotdmFAB As Integer = 0

        ''''''''''''''''''''####################################
        'Get Fabid and classkz from Lang
        ''''''''''''''''''''####################################

        If O.GetValue("SE.CO1.OUT.FAB.fabid").ToString <> "?" Then
            idFAB = O.GetValue("SE.CO1.OUT.FAB.fabid")
        End If

        If O.GetValue("SE.CO1.OUT.rotdm").ToString <> "?" Then
            rotdmFAB = O.GetValue("SE.CO1.OUT.rotdm")
        End If

        ' Only RTCF sections can change the comfort flag, and only when sin and sout both match
        ' one of four exact pairs. The first and third pairs give '1000' and the second and fourth
        ' give '0001'; anything else keeps '0000'.
        If O.GetValue("SE.OUT.classkz").ToString = "RTCF" Then
            Dim _se As String = O.GetValue("SE.CAD.sin")
            Dim _so As String = O.GetValue("SE.CAD.sout")
            If _se = "5,1,0,1,1,1|6,2,0,2,2,2" And _
                _so = "6,1,0,1,1,1|5,2,0,2,2,2" Then
                _FlagPortaComfort = "1000"
            ElseIf _se = "5,1,0,1,1,2|6,2,0,2,2,1" And _
                    _so = "6,1,0,1,1,2|5,2,0,2,2,1" Then
                _FlagPortaComfort = "0001"

            ElseIf _se = "6,2,0,2,1,1|5,1,0,1,2,2" And _
                _so = "5,2,0,2,1,1|6,1,0,1,2,2" Then
                _FlagPortaComfort = "1000"
            ElseIf _se = "6,2,0,2,1,2|5,1,0,1,2,1" And _
                    _so = "5,2,0,2,1,2|6,1,0,1,2,1" Then
                _FlagPortaComfort = "0001"
            End If
        End If

        ' If either fabid or rotdm is 0, the function returns early with depth flag '01', but the
        ' comfort flag has already been applied.
        If idFAB = 0 Or rotdmFAB = 0 Then
            _FlagPortProfonda = _FlagPortaComfort & _FlagPortProfonda
            Return _FlagPortProfonda
        End If

        ' With REG active, tblRotReg is looked up by controller id, and any RtcVar result other
        ' than '?' sets _MROU.
        If O.GetValue("SE.CO1.INP.REG.active") = 1 Then
            If O.Lookup("RtcVar", "tblRotReg", "RtcID=" & O.GetValue("SE.CO1.INP.REG.ctrlid")).ToString <> "?" Then
                _MROU = O.Lookup("RtcVar", "tblRotReg", "RtcID=" & O.GetValue("SE.CO1.INP.REG.ctrlid"))
            End If
        End If

        ' _MROU with rotdm below 1600 gives '11' whatever the fabid. Otherwise fabid 111 gives
        ' '01', fabid 23 gives '01' up to 2400 and '10' above, and any other fabid gives '00'.
        ' Example: fabid 23, rotdm 2600 and no _MROU give '10'.
        If _MROU = True And rotdmFAB < 1600 Then

            _FlagPortProfonda = "11"

        Else
            Select Case idFAB
                Case 111

                    _FlagPortProfonda = "01"

                Case 23
                    If rotdmFAB <= 2400 Then
                        _FlagPortProfonda = "01"
                    Else
                        _FlagPortProfonda = "10"
                    End If
                Case Else


                    _FlagPortProfonda = "00"
            End Select


        End If

        _FlagPortProfonda = _FlagPortaComfort & _FlagPortProfonda
        Return _FlagPortProfonda
    End Function

    ''' <summary>FUNZIONE GENERALE [Refrigerator]
    ''' RITORNA  una stringa che per ogni pannello che è stato modificato a mano</summary>
    Public Function FA_ManualOutput(oArg As Object) As Object

        ' The report text grows one entry at a time; an empty string is returned when nothing was
        ' edited.
        Dim valTemp As String = String.Empty
        Dim arSplitPna(-1) As String
        Dim valPna As String = String.Empty
        Dim idSectionT As String = String.Empty
        Dim clsFrom As String = String.Empty
        Dim listPanel As String = String.Empty
        Dim clsT As String = String.Empty
        Dim labelT As String = String.Empty
        Dim idLabelT As String = String.Empty

        '########## Imposta variabili lay ###########
        Dim section As String = "UN1"
        Dim nameSec As String = "Apertura"
        '########## Imposta variabili lay ###########

        If O.GetValue("UN2.se") <> "?" Then section = "UN2"

        ' The edit list is requested for UN2 whenever UN2.se is not '?', otherwise for UN1.
        ' Entries are separated by ';'.
        listPanel = O.ExecuteString("{MI:GETMANUALEDITFIELDS;" & section & ";1;1}")

        arSplitPna = Split(listPanel, ";")
        ' A single empty or '?' entry means there are no edits.
        If arSplitPna.Count = 1 AndAlso (arSplitPna(0) = "" Or arSplitPna(0) = "?") Then
            Return valTemp
        End If

        ' Each entry is a dotted path: part 0 names the object, whose first two letters give its
        ' kind; part 1 names a group and part 2 the field.
        For Each strPna In arSplitPna
            If strPna = "" Then Continue For

            valPna = O.GetValue(strPna)
            idSectionT = Split(strPna, ".")(0)
            clsFrom = O.Translate(O.GetValue(idSectionT & ".out.classtx"), True)
            clsT = (O.GetValue(Split(strPna, ".")(0) & ".OUT.classkz") & "_" & Split(strPna, ".")(1)).ToUpper
            labelT = Split(strPna, ".")(2)
            ' The label is looked up by class_group and the lowercased field name, with single
            ' quotes doubled so the quoted literals stay intact. If nothing is found, the lookup
            ' is retried with the two-letter prefix in place of the class.
            idLabelT = O.Lookup("CcoLabelM", "tblFieldsDef", "CcoCls = '" & clsT.Replace("'", "''") & "' AND CcoFName = '" & labelT.ToLower.Replace("'", "''") & "'")

            If idLabelT = Nothing Then
                clsT = idSectionT.Substring(0, 2) & "_" & Split(strPna, ".")(1).ToUpper
                idLabelT = O.Lookup("CcoLabelM", "tblFieldsDef", "CcoCls = '" & clsT.Replace("'", "''") & "' AND CcoFName = '" & labelT.ToLower.Replace("'", "''") & "'")
            End If

            ' The origin text reaches a section's ds value through the object's own ds (SE), its
            ' se (CO, AC, RT) or its pid (SC). OP entries show the air type instead of the
            ' translated class.
            Select Case idSectionT.Substring(0, 2).ToUpper
                Case "SE"
                    nameSec = "Sezione L" & O.GetValue(Split(strPna, ".")(0) & ".ds") & " ▰▶ Sezione"
                Case "CO"
                    nameSec = "Sezione L" & O.GetValue("SE" & O.GetValue(Split(strPna, ".")(0) & ".se") & ".ds") & " ▰▶ Componente"
                Case "SC"
                    nameSec = "Sezione L" & O.GetValue("SE" & O.GetValue(Split(strPna, ".")(0) & ".pid") & ".ds") & " ▰▶ SemiComponente"
                Case "AC"
                    nameSec = "Sezione L" & O.GetValue("SE" & O.GetValue(Split(strPna, ".")(0) & ".se") & ".ds") & " ▰▶ Accessorio"
                Case "OP"
                    nameSec = "Apertura"
                    clsFrom = O.GetValueF(idSectionT & ".out.airtyp")
                Case "RT"
                    nameSec = "Sezione L" & O.GetValue("SE" & O.GetValue(Split(strPna, ".")(0) & ".se") & ".ds") & " ▰▶ Ispezione"
                Case Else
                    nameSec = "Origini non definita"
            End Select

            If strPna <> "" Then
                ' When no label was found, the line leaves out the 'Campo modificato' part; every
                ' entry ends with a blank line.
                If idLabelT = Nothing Then
                    valTemp = valTemp & "◽ " & nameSec & " : " & clsFrom & "  ▰▶  Valore manuale: " & valPna & vbCrLf & vbCrLf
                Else
                    valTemp = valTemp & "◽ " & nameSec & " : " & clsFrom & "  ▰▶  Campo modificato: " & O.Translate(idLabelT, True) & "  ▰▶  Valore manuale: " & valPna & vbCrLf & vbCrLf
                End If
            End If

        Next

        Return valTemp
    End Function

#End Region
End Class
