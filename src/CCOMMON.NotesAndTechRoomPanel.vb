Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Returns 1 when the order holds a manual or special part of the requested kind, otherwise 0,
    ''' and sets "/OK" in both cases. Any name other than SCHEDA or DISEGNO returns 0.
    ''' </summary>
    Public Function FA_NoteSelezione(ByVal oArg As Object) As Object
        FA_NoteSelezione = 0

        Dim sName As String = oArg.Item(1)
        Dim bExistComp As Boolean = False
        Dim nCount As Integer = 0
        Dim sCommand As String = String.Empty

        If sName = "SCHEDA" Then

            nCount = 1
            ' Accessories are read as AC1, AC2 and so on until the engine answers "?", which marks
            ' the end of the list. The first MANUAL group stops the scan.
            While Not bExistComp
                sCommand = O.GetValue("AC" & nCount & ".OUT.cgrp")
                If sCommand = "MANUAL" Then
                    bExistComp = True
                ElseIf sCommand = "?" Then
                    Exit While
                End If
                nCount = nCount + 1
            End While

        ElseIf sName = "DISEGNO" Then

            nCount = 1
            ' This is the same scan over SC1, SC2 and so on, where class LAB or NT counts as
            ' special.
            While Not bExistComp
                sCommand = O.GetValue("SC" & nCount & ".OUT.classkz")
                If sCommand = "LAB" Or sCommand = "NT" Then
                    bExistComp = True
                ElseIf sCommand = "?" Then
                    Exit While
                End If
                nCount = nCount + 1
            End While

        End If

        If bExistComp = False Then
            FA_NoteSelezione = 0
            oArg.Command = "/OK"
        Else
            FA_NoteSelezione = 1
            oArg.Command = "/OK"
        End If

    End Function

    ''' <summary>
    ''' Returns True when the length field of the point string exceeds 300. For DSREC the door
    ''' series must also be RTC, RTCF, PTD or PTDF. The command is set to "/OK" only when a point
    ''' string was read.
    ''' </summary>
    Function FA_PianoDue(ByVal oArg As Object) As Object

        FA_PianoDue = False

        Dim sName As String = oArg.Item(1)
        Dim sPointString As String
        Dim sOutSeids As String = String.Empty
        Dim sSerie As String = String.Empty
        Dim dLunPaso As String

        Select Case sName
            Case "SE"
                sPointString = O.GetValue("SE.CAD.npoint")
            Case "DS"
                sPointString = O.GetValue("DS.CAD.fpoint")
            Case "DSREC"
                sPointString = O.GetValue("DS.CAD.fpoint")
                sOutSeids = O.GetValue("DS.OUT.seids")
                sSerie = O.GetValue("DS.se")
            Case Else

                FA_PianoDue = False
                GoTo uscita

        End Select


        If sPointString = "?" Or sPointString = "" Then
            FA_PianoDue = False
        Else
            ' The length is the third comma-separated field. For example, "a,b,350" gives 350,
            ' which is over 300.
            If Split(sPointString, ",", , CompareMethod.Binary).Count > 2 Then
                dLunPaso = Split(sPointString, ",", , CompareMethod.Binary)(2)
                ' A value starting with "." gets a leading "0," so that CInt, which parses with
                ' the current culture, reads it as a fraction. CInt then rounds to a whole number.
                If dLunPaso.StartsWith(".") Then
                    dLunPaso = "0," & dLunPaso.Substring(1)
                End If
                Dim dLun As Integer = If(IsNumeric(dLunPaso), CInt(dLunPaso), 0)

                If dLun > 300 Then
                    FA_PianoDue = True
                End If
            Else
                FA_PianoDue = False
            End If

            'controllo SOLO PER PORTE DI SERIE RTC RTCF PTD PTDF DI POTER INSERIRE SERRA O FRANGISOLE
            If sName = "DSREC" Then
                ' Any other series returns False whatever the length.
                If sOutSeids <> "RTC" Then
                    If sOutSeids <> "RTCF" Then
                        If sOutSeids <> "PTD" Then
                            If sOutSeids <> "PTDF" Then
                                FA_PianoDue = False
                                GoTo uscita1
                            End If
                        End If
                    End If
                End If
                Dim sVal As String
                sVal = O.ExecuteString("{MI:ACFIELD;SE" & sSerie & ".SC;OUT.classkz;SSP;OUT.classco;NF}")
                ' A non-empty SSP class answer makes the result True; an empty one keeps the
                ' length result.
                If sVal.Trim().Length > 0 Then
                    FA_PianoDue = True
                End If
uscita1:
            End If

            oArg.Command = "/OK"

        End If
uscita:

    End Function

    ''' <summary>
    ''' Decides whether a TC panel must be added at the end of a row of sections. Depending on sName
    ''' it returns that flag (T, T2) or a drawing or parameter string (L, S, M, P, X, Z).
    ''' </summary>
    Function FA_R_Vano(ByVal oArg As Object) As Object

        Dim sName As String = oArg.Item(1)
        Dim sRetName As String = ""
        Dim bRedo As Boolean = False
        Dim bAddNSPanel As Boolean = False 'mentre si assume le dimens del vano determina se è il caso di aggiungere un pannello uguale alla fine di una sequenza
        Dim bAlter As Boolean = False 'indica se il redo si deve fare solo sul lato DX per allineare
        Dim X As Double = 0
        Dim Y As Double = 0
        Dim Lar As Double = 0
        Dim Alt As Double = 0
        Dim LenAdd As Double = 0
        Dim MatID As Integer = 0
        Dim MatIDAdj As Integer = 0
        Dim LastPanLen As Double = 0
        Dim nLenOraPan As Double = 0
        Dim newPanLen As Double = 0
        Dim i As Integer = 1
        Dim vanoLen As String = O.GetValue("SE.OUT.IntLength")
        Dim vanoHeight As String = O.GetValue("SE.OUT.intheight")
        Dim vanoWidth As String = O.GetValue("SE.OUT.intwidth")
        Dim adjName As String
        Dim newLastPanLen As String
        Dim cPanGrp As String = String.Empty
        Dim bfrCode As String = String.Empty
        Dim bContinue As Integer = 0
        ' 120 is used when GD.AC has no BFRAME accessory. Otherwise the BFC height of the first
        ' BFRAME accessory replaces it.
        Dim nCanaHeight As Integer = 120
        Dim nCanaVT As Integer = O.GetValue("GD.MSR.active")

        cPanGrp = O.ExecuteString("{MI:ACFIELD;GD.AC;OUT.Cgrp;BFRAME;OUT.textext;NF}")

        Dim cCoordX As String = O.GetValue("SE.CAD.xvtstore")

        If cPanGrp.Trim.Length > 0 Then

            Dim cLstAC_GD As String = O.GetValue("GD.AC")
            Dim vLstAC_GD As String()
            If cLstAC_GD.Trim.Length > 0 Then
                vLstAC_GD = StringEx.Split(cLstAC_GD.Trim, ",", False)
                For Each cRecAC As String In vLstAC_GD
                    bfrCode = O.GetValue("AC" & cRecAC & ".OUT.cgrp")
                    If bfrCode.Trim = "BFRAME" Then
                        ' The list entries are accessory numbers, and the first one whose group is
                        ' BFRAME is used.
                        bContinue = cRecAC
                        Exit For
                    End If
                Next
                If bContinue > 0 Then
                    nCanaHeight = O.ToVal(O.ExecuteString("{MI:ACFIELD;AC" & bContinue & ".SC;OUT.classkz;BFC;INP.height;NF}"))
                End If
            End If
        End If

        Dim nSeFront As Integer = O.ListTest("SE.AC", "OUT.textext", "TC")

        If nSeFront Then

            bAddNSPanel = True

            ' The 30 added here is taken off again in field 3 of case P. For example, IntLength
            ' 450 gives LastPanLen 480.
            LastPanLen = CType(vanoLen, Double) + 30
            LenAdd = 30
            MatID = O.ToVal(O.ExecuteString("{MI:ACFIELD;UN.SE.AC;OUT.textext;TC;OUT.matid;NF}"))
            adjName = O.GetValue("UN.SE+1.OUT.IntLength")

            'condizione aggiunta per sera vasistas tipo perla il 26/02/2020
            bRedo = adjName.ToString <> "?" And O.ListTest("UN.SE+1.AC", "OUT.textext", "TC") <> 0 'verifica esistenza a dx (è una sequenza)
            If bRedo Then
                MatIDAdj = O.ToVal(O.ExecuteString("{MI:ACFIELD;UN.SE+1.AC;OUT.textext;TC;OUT.matid;NF}")) 'verifica il tipo di materiale per aggiungere eventualmente una ruota identica
                If MatIDAdj <> MatID Then
                    bRedo = False 'se il tipo di materiale sul lato DX è diverso il ciclo si ferma e al massimo controlla se occorre una dim minima contro un montante rio
                End If
            End If

            ' A matching TC section to the right means this one is not the end of the row, so no
            ' panel is added here.
            If bRedo Then
                bAddNSPanel = False
            Else
                i = 1
                adjName = O.GetValue("UN.SE-" & i & ".OUT.IntLength")
                bRedo = adjName.ToString <> "?" And O.ListTest("UN.SE-" & i & ".AC", "OUT.textext", "TC") <> 0
                While bRedo
                    ' The lengths of the TC sections to the left are summed into the row length.
                    ' For example, 450 here with 200 and 150 to the left gives LastPanLen 830 and
                    ' LenAdd 380. The walk stops at the first section with no TC or a different
                    ' material.
                    LastPanLen = LastPanLen + CType(adjName, Double)
                    LenAdd = LenAdd + CType(adjName, Double)
                    i = i + 1
                    adjName = O.GetValue("UN.SE-" & i & ".OUT.IntLength")
                    bRedo = adjName.ToString <> "?" And O.ListTest("UN.SE-" & i & ".AC", "OUT.textext", "TC") <> 0
                    If bRedo Then
                        MatIDAdj = O.ToVal(O.ExecuteString("{MI:ACFIELD;UN.SE-" & i & ".AC;OUT.textext;TC;OUT.matid;NF}"))
                        If MatIDAdj <> MatID Then
                            bRedo = False 'se il tipo di materiale è diverso il ciclo si ferma e al massimo controlla se occorre una dim minima contro un montante rio
                        End If
                    End If
                End While

                ' A row shorter than 480 gets no panel, unless it has no section to the right.
                If LastPanLen < 480 Then
                    bAddNSPanel = False
                End If

                If LastPanLen < 480 And O.GetValue("UN.SE+1.OUT.IntLength").ToString() = "?" Then
                    bAddNSPanel = True 'nuova variazione del 29/10/2019
                    ' LenAdd is replaced, not increased. For example, LastPanLen 300 gives 180.
                    LenAdd = 480 - LastPanLen
                End If

                ' With a section on the right, the panel is deferred. bAlter is set and the length
                ' is forced to 510, but bAddNSPanel stays False here. T2 and M then treat bAlter
                ' as adding the panel.
                If LastPanLen < 480 And O.GetValue("UN.SE+1.OUT.IntLength").ToString() <> "?" Then
                    'alimentare la variabile vanoLen con altezza del pannello da aggiungere e nel comando differire da quì
                    bAlter = True

                    'fix del 20230529 per va-319 ticket id #1189293
                    LastPanLen = 510
                    'fine fix
                End If
            End If
        Else
            adjName = O.GetValue("UN.SE-1.OUT.IntLength")
            newLastPanLen = O.GetValue("UN.SE-2.OUT.IntLength")
            ' When this section has no TC, a TC section to its left that is shorter than 480 is
            ' moved into a 510 panel. This only happens if the section before that one has no TC
            ' or does not exist.
            If adjName.ToString <> "?" Then 'qui controllo ed aggiungo valori in funzione del passaggio su palo di sera,
                If O.ListTest("UN.SE-1.AC", "OUT.textext", "TC") Then 'verifica se sera a sx è simbolo front color
                    If CType(adjName, Double) < 480 Then 'verifica se lunghezza pannello amcc dx è minore di 480
                        'qui se si verifica questa condizione il valore sera di inferiore a 480 viene spostato a sx e aggiunti un pannello da 510
                        If newLastPanLen.ToString <> "?" Then 'dal valore sera viene verificato il paso dx a palo
                            'in caso contrario se non trova nulla amcc ad sx pone direttamente l'altezza a 510
                            If O.ListTest("UN.SE-2.AC", "OUT.textext", "TC") = 0 Then
                                bAddNSPanel = True
                                ' vanoLen takes the remainder up to 510. For example, 400 to the
                                ' left gives vanoLen 110 and LenAdd 400. newPanLen keeps that
                                ' remainder for case X.
                                vanoLen = 510 - CType(adjName, Double)
                                LenAdd = CType(adjName, Double)
                                newPanLen = CType(vanoLen, Double) 'sert per aggiungere la mancata distanza del front color da tutto quanto
                                LastPanLen = 510
                            End If
                        Else
                            bAddNSPanel = True
                            vanoLen = 510 - CType(adjName, Double)
                            LenAdd = CType(adjName, Double)
                            newPanLen = CType(vanoLen, Double) 'sert per aggiungere la mancata distanza del front color da tutto quanto
                            LastPanLen = 510
                        End If
                    End If
                End If
            End If
        End If

        If sName = "T" Then
            FA_R_Vano = bAddNSPanel
            oArg.Command = "/OK"
        ElseIf sName = "T2" Then

            ' T2 also reports the deferred panel set by bAlter; T does not.
            If bAddNSPanel = False Then
                If bAlter = True Then
                    bAddNSPanel = True
                End If
            End If

            FA_R_Vano = bAddNSPanel
            oArg.Command = "/OK"
        Else

            Dim ntipo As Object = O.GetValue("GD.DES.asideop")
            Dim nVer As Double = O.ToVal(O.ExecuteString("{MI:SEAIRDIR}"))
            Dim nfmode As Object = O.GetValue("GD.DES.fmode")
            Dim nor As Double = O.ToVal(O.ExecuteString("{MI:SECONDIR}"))

            'qui si blocca la quota orizzontale dei vani su porte che hanno lo stesso passaggio di altezza pre e post stipite
            If sName = "L" And ntipo = 1 Then
                FA_R_Vano = False
                oArg.Command = "/OK"
                GoTo uscita
            End If

            ' nVer 2 swaps sides 0 and 1.
            If nVer = 2 Then
                If ntipo = 0 Then
                    ntipo = 1
                Else
                    ntipo = 0
                End If
            End If

            ' In fmode 4 the side follows nor alone (1 gives 0, 2 gives 1) and overrides the swap
            ' above. Any other nor value keeps the swap.
            If nfmode = 4 Then
                If nor = 1 And nVer = 1 Then
                    ntipo = 0
                ElseIf nor = 1 And nVer = 2 Then
                    ntipo = 0
                ElseIf nor = 2 And nVer = 1 Then
                    ntipo = 1
                ElseIf nor = 2 And nVer = 2 Then
                    ntipo = 1
                End If
            End If

            ' Fix drops the decimals toward zero, so every coordinate below is a whole number.
            vanoLen = Fix(vanoLen)
            LenAdd = Fix(LenAdd)
            newPanLen = Fix(newPanLen)

            Select Case sName
                Case "L"
                    ' The rectangle starts LenAdd to the left so that it covers the summed
                    ' sections. Y sits 57 plus the BFRAME height below, which gives -177 with the
                    ' default 120.
                    X = -LenAdd
                    Y = -(57 + nCanaHeight) '57
                    Lar = CType(vanoLen, Double)
                    Alt = CType(vanoHeight, Double) + 57
                    sRetName = "R;"
                    sRetName += X & ";"
                    sRetName += Y & ";"
                    sRetName += Lar & ";"
                    sRetName += Alt & ";"
                    sRetName += "10;-1;5;1;2;1;1"
                Case "S" 'condizione per incescatura serra lunga 700 mm
                    X = -LenAdd
                    ' Side 1 draws above the width edge and side 0 draws below at -62. The depth
                    ' is 700 for a height up to 1120, otherwise 960, so -762 and -1022 are -(62 +
                    ' 700) and -(62 + 960).
                    If ntipo = 1 Then
                        Y = CType(vanoWidth, Double) + 62
                    Else
                        Y = -62.0
                    End If
                    Lar = CType(vanoLen, Double)
                    If ntipo = 1 Then
                        If CType(vanoHeight, Double) <= 1120 Then
                            Alt = CType(vanoWidth, Double) + 62 + 700
                        Else
                            Alt = CType(vanoWidth, Double) + 62 + 960
                        End If
                    Else
                        If CType(vanoHeight, Double) <= 1120 Then
                            Alt = -762
                        Else
                            Alt = -1022
                        End If
                    End If


                    sRetName = "R;"
                    sRetName += X & ";"
                    sRetName += Y & ";"
                    sRetName += Lar & ";"
                    sRetName += Alt & ";"
                    sRetName += "10;-1;5;1;2;1;1"
                Case "M" 'qui vado a mettere condizione aggiunta il 10/ 04/2018 qui si aggiunge una clausola per interni fisso tupo 2#.12-0-0-0@3#445@4#700@5#STAND@6#LEG_ROVERE@7#LEG_CILIEGIO_HONEY@8#120@9#FM@CANALVT#NO@PACK1#4@PACK2#6@PACK3#8@PACK4#10@PACK5#12@
                    ' For example, height 1000 and nCanaHeight 120 give Alt 1234, and with
                    ' LastPanLen 510 the result is "510x700x1234".
                    Alt = CType(vanoHeight, Double) + nCanaHeight + 57 + 57
                    If CType(vanoHeight, Double) <= 1120 Then
                        nLenOraPan = 700
                    Else
                        nLenOraPan = 960
                    End If
                    sRetName = LastPanLen & "x" & nLenOraPan & "x" & Alt

                    If bAlter = True Then
                        bAddNSPanel = True
                    End If

                    'qui spostamento CX per preparazione disegno frontali vasistas
                    If bAddNSPanel Then
                        If cCoordX = "" Then
                            O.SetValue("SE.CAD.xvtstore") = sRetName
                        End If
                    Else
                        O.SetValue("SE.CAD.xvtstore") = ""
                    End If
                Case "P" 'qui si è passato su programma d restituisce misure default pannello e canala verticale
                    Dim ntetto As Integer = 0
                    Dim nzoc As Integer = 0
                    Dim vMatP As Integer = 0
                    Dim nMatP As Integer = 0
                    Dim sMat As String = "STAND"
                    Dim cMatt As String = O.GetValue("AC.OUT.MATID")
                    Dim cMatP As String = O.GetValue("AC.OUT.MATID")

                    ntetto = O.ListID("GD.AC", "OUT.Code", "ROOF")
                    nzoc = O.ListID("GD.AC", "OUT.Code", "ROOFS")
                    vMatP = O.ListID("GD.AC", "OUT.cgrp", "BFRAME")
                    ' A ROOF or ROOFS accessory replaces field 6 with the roof material, and a
                    ' BFRAME accessory replaces field 7 with the base material code. Field 5 is
                    ' always STAND.
                    If ntetto <> 0 Or nzoc <> 0 Then
                        sMat = "STAND"
                        cMatt = FA_MaterialeTetto(oArg) 'qui viene richiamata la funzione per verificare se occorre selezionare il materiale non a listino
                    End If

                    If vMatP <> 0 Then
                        nMatP = FA_MaterialeZoccolo(oArg)
                        cMatP = O.ExecuteString("{M:MATCOD;" & nMatP & ";2}")
                    End If

                    'dimensioni
                    If vanoHeight <= 1120 Then
                        nLenOraPan = 700
                    Else
                        nLenOraPan = 960
                    End If

                    ' "&" binds looser than "-", so field 3 is LastPanLen minus the 30 added
                    ' earlier; for example, 480 gives 450. Field 2 is the height plus 70.
                    sRetName = "2#" & (CType(vanoHeight, Double) + 70) & "@3#" & LastPanLen - 30

                    sRetName = sRetName & "@4#" & nLenOraPan & "@5#" & sMat

                    sRetName = sRetName & "@6#" & cMatt & "@7#" & cMatP & "@8#" & nCanaHeight & "@9#FM"
                    ' GD.MSR.active 0 gives CANALVT#NO; any other value gives SI.
                    If nCanaVT = 0 Then
                        sRetName = sRetName & "@CANALVT#NO"
                    Else 'qui occorre spostare a listino finito le componenti richieste
                        sRetName = sRetName & "@CANALVT#SI"
                    End If

                    'assegnazione packaging
                    Dim nPacking1 As Integer = 0
                    Dim nPacking2 As Integer = 0
                    Dim nPacking3 As Integer = 0
                    Dim nPacking4 As Integer = 0
                    Dim nPacking5 As Integer = 0

                    ' Each PACK field holds the engine's LISTTEST answer for that code in GD.AC.
                    nPacking1 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK1}")
                    nPacking2 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK2}")
                    nPacking3 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK3}")
                    nPacking4 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK4}")
                    nPacking5 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK5}")

                    sRetName = sRetName & "@PACK1#" & nPacking1.ToString()
                    sRetName = sRetName & "@PACK2#" & nPacking2.ToString()
                    sRetName = sRetName & "@PACK3#" & nPacking3.ToString()
                    sRetName = sRetName & "@PACK4#" & nPacking4.ToString()
                    sRetName = sRetName & "@PACK5#" & nPacking5.ToString()

                Case "X" 'qui si entra con le determinanti LastPanLen = larghezza, nLenOraPan = 700 oppure 960 a secondo se l'altezza sera è =< oppure > di 1120 quindi nCanaHeight
                    'tappo per sera a vasistas
                    Dim ncanaVT2D As Double = 0
                    Dim nAltVT2D As Double = 0
                    Alt = CType(vanoHeight, Double) + nCanaHeight + 57 + 57
                    If CType(vanoHeight, Double) <= 1120 Then
                        nLenOraPan = 700
                    Else
                        nLenOraPan = 960
                    End If
                    ' The plug sits 100 less newPanLen across, and newPanLen is non-zero only when
                    ' a left section was moved into a 510 panel. It sits down by the depth minus
                    ' 150, so on side 0 a depth of 700 gives -612.
                    If ntipo = 0 Then
                        ncanaVT2D = 100 - newPanLen
                        nAltVT2D = -62 - (nLenOraPan - 150)
                    Else
                        ncanaVT2D = 100 - newPanLen
                        nAltVT2D = CType(vanoWidth, Double) + 62 + (nLenOraPan - 150)
                    End If
                    'qui spostamento CX per preparazione disegno frontali vasistas
                    Dim vetrinaOraIns As String = "TC " & LastPanLen & "x" & Alt & "x" & nLenOraPan

                    sRetName = "T;"
                    sRetName += ncanaVT2D & ";"
                    sRetName += nAltVT2D & ";"
                    sRetName += "C;C;0;0;55;" & vetrinaOraIns

                Case "Z"
                    ' Z returns the BFRAME height as text, for example "120 mm". Any other name
                    ' returns an empty string.
                    sRetName = nCanaHeight.ToString() & " mm"

            End Select
            FA_R_Vano = sRetName
            oArg.Command = "/OK"
        End If
uscita:
    End Function

End Class
