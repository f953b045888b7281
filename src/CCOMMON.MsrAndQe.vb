' Groups helper functions that answer queries with strings, flags or numbers, computed from values
' read through O. They cover the transport vehicle and its maximum dimensions, corner-piece codes,
' user-level checks, MSR state handling, QE presence and the side/position check for a QE
' component. Values are read and written by dotted keys with GetValue and SetValue, and bracketed
' command strings are run through ExecuteString. FA_MaxDimMezzoTrasporto builds on
' FA_MezzoTrasporto, and MSROPEN shows formReg through OpenForm. Three functions report exceptions
' as a string made of ERR_, the method name and the message instead of throwing.
Partial Class CCOMMON

    ''' <summary>
    ''' The result depends only on the container flag: a CONTAINER list test of 1 gives "CONTAINER"
    ''' whether or not the truck test is also 1, and every other outcome gives "CAMION". Any test
    ''' value other than 1 counts as not found.
    ''' </summary>
    Public Function FA_MezzoTrasporto(ByVal oArg) As String
        FA_MezzoTrasporto = ""
        Dim bCamion As Integer
        Dim bContainer As Integer
        bCamion = 0
        bContainer = 0
        Dim bBoolCam As Boolean
        Dim bBoolCont As Boolean
        Try
            bBoolCam = False
            bBoolCont = False
            ' The ExecuteString result is converted implicitly to Integer, so a non-numeric reply
            ' throws and ends in the catch branch with an ERR_ string.
            bCamion = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CAMION}")
            bContainer = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CONTAINER}")
            If bCamion = 1 Then bBoolCam = True
            If bContainer = 1 Then bBoolCont = True

            If bBoolCam = True And bBoolCont = False Then FA_MezzoTrasporto = "CAMION"
            If bBoolCam = False And bBoolCont = True Then FA_MezzoTrasporto = "CONTAINER"
            If bBoolCam = False And bBoolCont = False Then FA_MezzoTrasporto = "CAMION"
            If bBoolCam = True And bBoolCont = True Then FA_MezzoTrasporto = "CONTAINER"

        Catch ex As Exception
            FA_MezzoTrasporto = "ERR_" & System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Produces "TR_L#length@TR_P#depth@TR_H#height" from the global dimensions of the vehicle
    ''' chosen by FA_MezzoTrasporto. For example, a truck of 13600, 2450 and 2700 gives
    ''' "TR_L#13600@TR_P#2450@TR_H#2700".
    ''' </summary>
    Public Function FA_MaxDimMezzoTrasporto(ByVal oArg) As String
        FA_MaxDimMezzoTrasporto = ""
        Try
            Dim content As String
            Dim sRet As String
            content = FA_MezzoTrasporto(oArg)
            If content = "CAMION" Then
                sRet = "TR_L#" & VarGlobali_.VarGlob.Camion.Lunghezza & "@"
                sRet = sRet & "TR_P#" & VarGlobali_.VarGlob.Camion.Profondità & "@"
                sRet = sRet & "TR_H#" & VarGlobali_.VarGlob.Camion.Altezza
            ElseIf content = "CONTAINER" Then
                sRet = "TR_L#" & VarGlobali_.VarGlob.Container.Lunghezza & "@"
                sRet = sRet & "TR_P#" & VarGlobali_.VarGlob.Container.Profondità & "@"
                sRet = sRet & "TR_H#" & VarGlobali_.VarGlob.Container.Altezza
            Else
                sRet = "ERR_FA_MaxDimMezzoTrasporto_" & "Mezzo_trasporto_non_trovato"
            End If

            Return sRet

        Catch ex As Exception
            Return "ERR_" & System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Expects the group, thickness and sash codes at Item(1), Item(2) and Item(3); the thickness
    ''' code is read but does not affect the result. For example, ("PVCV", any, "G") gives "ANGV2",
    ''' and ("ABC", any, "X") gives "ANGOX", because an unmapped sash code is appended unchanged.
    ''' </summary>
    Function FA_ANGOLARE(ByVal oArg) As String
        FA_ANGOLARE = ""
        Try
            Dim CodGruppoTP As String
            Dim CodSpessore As String
            Dim CodAnta As String
            Dim Angolare As String
            CodGruppoTP = oArg.Item(1)
            CodSpessore = oArg.Item(2)
            CodAnta = oArg.Item(3)
            If CodAnta = "P" Then
                CodAnta = "1"
            ElseIf CodAnta = "G" Then
                CodAnta = "2"
            End If

            If CodGruppoTP = "PVC" Then
                Angolare = "ANGO"
            ElseIf CodGruppoTP = "PVCV" Then
                Angolare = "ANGV"
            Else
                Angolare = "ANGO"
            End If
            Angolare = Angolare & CodAnta

            Return Angolare

        Catch ex As Exception
            Return "ERR_" & System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The level comes from a lookup on the current user's ID; levels 11 to 14 give the first label
    ''' and every other level gives the second.
    ''' </summary>
    Function FA_UserCompany(ByVal oArg) As String

        Dim ret As String = String.Empty

        Dim nUser As Integer = 0
        If O.GetValue("HDR.USR.usrid") <> "" Then
            nUser = O.GetValue("HDR.USR.usrid")
        End If

        Dim nLevel As String = ""
        ' Prefixing the empty string turns a missing lookup result into ""; CInt of "" then
        ' throws, and this function has no Try, so the exception reaches the caller.
        nLevel = nLevel & O.Lookup("UsrUserLevel", "tblUsersC", "UsrID=" & O.UserID)

        Select Case CInt(nLevel)
            Case 11, 12, 13, 14
                ret = "Aldenex"
            Case Else
                ret = "Fast"
        End Select

        Return ret
    End Function

    ''' <summary>
    ''' Returns False only when the "options" sheet cannot be opened from the resource bytes;
    ''' otherwise it writes the three fixed cells and returns True.
    ''' </summary>
    Public Function db2reg(ByVal oArg) As Boolean
        Dim oXls As New iscxlsvb6.CXls
        Dim content() As Byte
        content = O.GetResourceFileFromMemory("db2reg.xlsx")

        content = O.GetResourceFileFromMemory("NuovaRegolazione.xlsx")
        If Not oXls.OpenSheetFromMem(content, "options", False) Then
            Return False
        End If
        oXls.Cell("A1") = 1
        oXls.Cell("A2") = 2
        oXls.CellIndex(1, 2) = 1


        Return True
    End Function

    ''' <summary>
    ''' Returns 0 when the OldMSR list test equals 1, leaving the MSR values untouched; any other
    ''' reply returns 1 and runs the key checks below.
    ''' </summary>
    Function NewOrOldMSR(ByVal oArg) As Object

        NewOrOldMSR = 0
        '0 old regulations, 1 new regulations
        Dim check As Boolean
        check = IsInternalUser(oArg)
        Dim content As Object
        content = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;OldMSR}")
        If content <> 1 Then
            NewOrOldMSR = 1
            Dim frmComm As New formReg
            frmComm.O = O
            ' Keys RG1, RG2, RG4 or empty have their calc and valid flags cleared and GD marked
            ' for recalculation. Any other key is cleared only when formReg's ControlDataItsOk
            ' fails, and then GD is not marked.
            If O.GetValue("GD.MSR.key") = "RG2" Or O.GetValue("GD.MSR.key") = "RG4" Or O.GetValue("GD.MSR.key") = "" _
            Or O.GetValue("GD.MSR.key") = "RG1" Then
                O.SetValue("GD.MSR.calc") = "0"
                O.SetValue("GD.MSR.valid") = "0"
                O.SetCalcFlagToCalc("GD")

            Else
                If Not frmComm.ControlDataItsOk() Then
                    O.SetValue("GD.MSR.calc") = "0"
                    O.SetValue("GD.MSR.valid") = "0"
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Always returns True; only the exact key "RG 0.0" is moved to "RG 0.1", with the stored id
    ''' incremented by one, so running it a second time changes nothing.
    ''' </summary>
    Function CorrectVersionRG(ByVal oArg) As Object

        CorrectVersionRG = False
        If O.GetValue("GD.MSR.key") = "RG 0.0" Then
            Dim id As Integer = O.GetValue("GD.MSR.id")
            O.SetValue("GD.MSR.id") = id + 1
            O.SetValue("GD.MSR.key") = "RG 0.1"
        End If

        CorrectVersionRG = True

    End Function

    ''' <summary>
    ''' User levels 1, 2 and 11 count as internal; any other level, including 0, returns False.
    ''' </summary>
    Function IsInternalUser(ByVal oArg) As Object

        IsInternalUser = False

        Dim iLevel As Integer = 0
        iLevel = O.ExecuteString("{MI:GETUSERLEVEL}")
        Select Case iLevel
            Case 1, 2, 11
                IsInternalUser = True
        End Select
    End Function

    ''' <summary>
    ''' The form opens only when GD.MSR.active equals 1; in every case the command is set to "/OK"
    ''' afterwards.
    ''' </summary>
    Function MSROPEN(ByVal oArg)
        Dim b As Boolean
        If O.GetValue("GD.MSR.active") = 1 Then b = OpenForm(oArg)

        MSROPEN = b

        oArg.Command = "/OK"

    End Function

    Function OpenForm(ByVal Arg) As Boolean

        OpenForm = False
        Dim frmComm As New formReg
        frmComm.O = O
        ' ShowDialog blocks until the form closes, so toRecalculate is read only after the user is
        ' done, and before Dispose releases the form.
        frmComm.ShowDialog()
        If frmComm.toRecalculate = True Then O.SetCalcFlagToCalc("GD")
        frmComm.Dispose()

    End Function

    ''' <summary>
    ''' Certain SE class codes answer True at once; otherwise every SC in every SE listed by UN1,
    ''' then by UN2, is scanned for class ELP. False results only when none is found.
    ''' </summary>
    Public Function FA_ExistQE(ByVal oArg) As Boolean
        FA_ExistQE = False
        Dim class_kz As String
        class_kz = O.GetValue("SE.OUT.classkz")
        If class_kz = "WB" OrElse class_kz = "DB" OrElse class_kz = "HPH" OrElse class_kz = "CH3" OrElse class_kz = "?" Then
            Return True
        End If


        Dim se As String
        se = O.GetValue("UN1.se").ToString.Trim
        Dim aSe() As String
        ' The lists are comma-separated numbers: for example, "1,3" reads SE1.sc and SE3.sc, and
        ' SE1.sc = "4,5" checks SC4 and SC5.
        aSe = Split(se, ",")
        Dim iSe As Integer = 0
        Dim sc As String = String.Empty
        Dim aSc() As String
        aSc = {}
        For i = 0 To aSe.Length - 1
            iSe = aSe(i)
            sc = O.GetValue("SE" & iSe & ".sc")
            aSc = Split(sc, ",")
            For j = 0 To aSc.Length - 1
                If O.GetValue("SC" & aSc(j) & ".OUT.classkz") = "ELP" Then
                    FA_ExistQE = True
                    Return FA_ExistQE
                End If
            Next
        Next

        ' UN2 is scanned only when its se value is not "?".
        If O.GetValue("UN2.se") <> "?" Then
            se = O.GetValue("UN2.se").ToString.Trim
            aSe = Split(se, ",")
            For i = 0 To aSe.Length - 1
                iSe = aSe(i)
                sc = O.GetValue("SE" & iSe & ".sc")
                aSc = Split(sc, ",")
                For j = 0 To aSc.Length - 1
                    If O.GetValue("SC" & aSc(j) & ".OUT.classkz") = "ELP" Then
                        FA_ExistQE = True
                        Return FA_ExistQE
                    End If
                Next
            Next
        End If


    End Function

    ''' <summary>
    ''' The first argument selects the result: "side" returns the side number the QE should use,
    ''' "test" returns True when a placement conflict was found, and anything else returns "ERROR".
    ''' Both valid modes set the command to "/OK".
    ''' </summary>
    Function FA_ControlPosQE(ByVal oArg)

        Dim b3 As Boolean
        Dim check As Boolean = False
        b3 = False
        Dim inputType As String = oArg.item(1)
        Dim aside As Integer = O.GetValue("SC.INP.onside")
        Dim asideop As Integer = O.GetValue("GD.DES.asideop")
        Dim asidese As Integer = O.GetValue("SE.INP.aside")
        Dim asideDefault As Integer = 0
        Dim asideAC As Integer = O.ExecuteString("{MI:SEAIRDIR}")
        Dim asideRT As Integer = 0
        Dim bRtAside As Boolean = False
        Dim bReset As Boolean = False
        Dim bTw As Boolean = False
        bTw = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classkz;TW}")
        Dim class_kz As String = O.GetValue("SE.OUT.classkz")
        Dim sezlunga As Integer = O.GetValue("SE.OUT.length")
        Dim scw As Integer = O.GetValue("SC.INP.width")
        Dim sch As Integer = O.GetValue("SC.INP.height")
        Dim seh As Integer = O.GetValue("SE.OUT.height")
        Dim sco As Integer = O.GetValue("SC.INP.posx")
        Dim minX As Integer = 0
        Dim maxX As Integer = 0
        If sezlunga < scw Then check = True
        ' When option Id15opz-0 is active, 38 is added on each side of the width, so a width of
        ' 600 becomes 676.
        If O.ExecuteString("{M:FA_MSR_CercaO;Id15opz-0;0}") = 1 Then scw = scw + 38 + 38
        ' The footprint is the width plus 27 on each side, centred on posx, or on the section
        ' middle when posx is 0. For a length of 2000 and a width of 600, this gives 1000 ± 327,
        ' so the range is 673 to 1327; the Double results are rounded when stored.
        If sco = 0 Then
            minX = (sezlunga / 2) - ((scw / 2) + 27)
            maxX = (sezlunga / 2) + ((scw / 2) + 27)
        Else
            ' A non-zero posx closer than half the width plus 27 to either end of the section is a
            ' conflict.
            If sco < ((scw / 2) + 27) Or sco > (sezlunga - (scw / 2) - 27) Then check = True
            minX = sco - ((scw / 2) + 27)
            maxX = sco + ((scw / 2) + 27)
        End If
        ' With no side set on the section, the default side comes from the air direction and
        ' asideop. Direction 1 with asideop 0 gives side 1 and direction 2 with asideop 0 gives
        ' side 2; a non-zero asideop swaps these. Any other direction leaves the default at 0. b3
        ' records that the component sits on the default side.
        If asidese = 0 Then
            If asideAC = 1 Then
                If asideop = 0 Then
                    If aside = 1 Then b3 = True
                    asideDefault = 1
                Else
                    If aside = 2 Then b3 = True
                    asideDefault = 2
                End If
            ElseIf asideAC = 2 Then
                If asideop = 0 Then
                    If aside = 2 Then b3 = True
                    asideDefault = 2
                Else
                    If aside = 1 Then b3 = True
                    asideDefault = 1
                End If
            End If
        Else
            If asidese = aside Then b3 = True
            asideDefault = asidese
        End If

        Select Case class_kz
            Case "WTH", "WTK", "ERH", "ERC"
                bReset = True
            Case "PTD", "PTDF"
                Dim jsb As Boolean
                Dim bBo As Boolean
                Dim rcd As Boolean
                jsb = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classkz;JSB}")
                bBo = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classtx;recircle air damper}")
                rcd = O.ExecuteString("{MI:COLFIELD;SE.CO;OUT.classkz;CPT;INP.byout}")
                Dim bpw As Integer
                If asideDefault = aside Then
                    ' For PTD sections, a bypass setting of 3 is a conflict unless the byout field
                    ' test is true; if it is true, the conflict arises only when the footprint
                    ' reaches past the middle.
                    If O.ExecuteString("{MI:COLFIELD;SE.CO;OUT.classkz;CPT;INP.withby}") = 3 Then
                        If rcd = False Then
                            check = True
                        Else
                            If maxX > sezlunga / 2 Then check = True
                        End If
                    Else
                        If jsb = True Then
                            If rcd = False Then
                                If minX < sezlunga / 2 Then check = True
                            End If
                        End If
                        If bBo = True Then
                            bpw = O.ExecuteString("{MI:COLFIELD;SE.SC;OUT.classtx;recircle air damper;OUT.width}")
                            ' A damper width under 100 is replaced by 1080. With a section length
                            ' of 3000, a conflict then needs maxX above 3000 - 1280 = 1720 and a
                            ' component taller than half the section height less 400.
                            If bpw < 100 Then bpw = 1080
                            If maxX > sezlunga - (bpw + 200) Then
                                If sch > seh / 2 - 400 Then
                                    check = True
                                End If
                            End If
                        End If
                    End If
                End If
            Case "RT", "RTCF"
                Dim b1 As Boolean
                Dim b2 As Boolean
                Dim b4 As Boolean
                b1 = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classtx;Bypass Damper circulate air}")
                b2 = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classtx;Bypass Damper exhaust air}")
                b4 = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classtx;Bypass Damper supply air}")
                If asideDefault = aside Then
                    If b4 = True Or b2 = True Then
                        Dim bWidth As Integer
                        Dim CenterMin As Integer
                        Dim CenterMax As Integer
                        bWidth = O.ExecuteString("{MI:COLFIELD;SE.CO;OUT.classkz;CRT;OUT.depth}")
                        CenterMin = (sezlunga / 2) - (bWidth / 2)
                        CenterMax = (sezlunga / 2) + (bWidth / 2)
                        ' The three clauses catch partial overlap at either end and full spanning
                        ' of the centred band. With a length of 2000 and a depth of 800, the band
                        ' is 600 to 1400; minX 673 falls inside it, so this is a conflict. Strict
                        ' comparisons mean that touching edges do not count.
                        If (minX > CenterMin And minX < CenterMax) Or (maxX > CenterMin And maxX < CenterMax) Or (minX < CenterMin And maxX > CenterMax) Then
                            check = True
                        End If
                    End If
                    If b1 = True Then
                        Dim bpw1 As Integer
                        bpw1 = O.ExecuteString("{MI:COLFIELD;SE.SC;OUT.classtx;Bypass Damper circulate air;OUT.width}")
                        If bpw1 < 100 Then bpw1 = 1080
                        If maxX > sezlunga - (bpw1 + 200) Then
                            If sch > (seh / 2 - 400) Then
                                check = True
                            End If
                        End If
                    End If
                End If
        End Select
        'rt aside
        If O.GetValue("SE.rt") <> "" Then
            Dim aRt() As String
            ' Each RT in the list is checked only if it is on the same side as the component. An
            ' RT side of 0 takes the air direction's side.
            aRt = Split(O.GetValue("SE.rt"), ",")
            For i = 0 To aRt.Length - 1
                asideRT = O.GetValue("RT" & aRt(i) & ".INP.onside")
                If asideRT = 0 Then
                    If asideAC = 1 Then asideRT = 1
                    If asideAC = 2 Then asideRT = 2
                End If
                If aside = asideRT Then

                    Dim rtw As Integer
                    Dim rtmin As Integer
                    Dim rtmax As Integer
                    Dim bpz As String()
                    rtw = O.GetValue("RT" & aRt(i) & ".OUT.width")
                    bpz = Split(O.GetValue("RT" & aRt(i) & ".CAD.posp"), ",")
                    ' posp must hold at least three comma-separated fields: the first is the
                    ' horizontal start and the third is the vertical start used below.
                    rtmin = bpz(0)
                    rtmax = rtmin + rtw
                    Dim rtpc = O.GetValue("RT" & aRt(i) & ".INP.edge")
                    If rtpc = 0 OrElse rtpc = 2 OrElse rtpc = 4 Then
                    Else
                        If rtpc = 1 OrElse rtpc = 3 OrElse rtpc = 5 Then
                        End If
                    End If

                    If (minX > rtmin And minX < rtmax) Or (maxX > rtmin And maxX < rtmax) Or (minX < rtmin And maxX > rtmax) Then
#Region "Botta e via"
                        Dim rtah As Integer
                        Dim rtcoh As Integer
                        Dim rtexph As Integer
                        ' Space above the component is the section height minus its height. For
                        ' example, with a height of 2000 and a component of 600, the space is
                        ' 1400; an RT starting at 900 with a height of 600 reaches 1500, which
                        ' exceeds it, so both check and bRtAside are set.
                        rtah = seh - sch
                        rtcoh = Split(O.GetValue("RT" & aRt(i) & ".CAD.posp"), ",")(2)
                        rtexph = rtcoh + O.GetValue("RT" & aRt(i) & ".OUT.height")
                        If rtexph > rtah Then
                            check = True
                            bRtAside = True
                        End If
#End Region
                    End If
                End If
            Next
        End If
        ' For any TW component other than VTS or VDRENA on the default side, a gap of 240 or less
        ' between the section and component heights sets check, bReset and b3.
        If bTw Then
            Dim nametw As Object
            nametw = O.ExecuteString("{MI:COLFIELD;SE.SC;OUT.classkz;TW;OUT.name}")
            If nametw = "VTS" OrElse nametw = "VDRENA" Then
            Else
                If asideDefault = aside Then
                    Dim caz As Integer = seh - sch
                    If caz <= 240 Then
                        bReset = True
                        b3 = True
                        check = True
                    End If
                End If
            End If
        End If

        ' b3 survives only for WTK and WTH sections; everywhere else it is cleared here, so the
        ' reset swap below can apply only to those classes.
        If b3 = True Then

            Select Case O.GetValue("SE.OUT.classkz")
                Case "WTK", "WTH"
                    If aside = asideDefault Then
                        check = True
                    End If
                Case Else
                    b3 = False
            End Select
        End If


        Select Case inputType
            Case "side"
                ' An RT clash moves the component to the opposite side. If its side was 0, the
                ' opposite is taken from the last RT side computed in the loop.
                If bRtAside Then
                    If aside = 0 Then
                        If asideRT = 1 Then
                            aside = 2
                        Else
                            aside = 1
                        End If
                    Else
                        If aside = 1 Then
                            aside = 2
                        Else
                            aside = 1
                        End If
                    End If
                End If
                If bReset Then
                    If b3 And bRtAside = False Then
                        check = True
                        If aside = 1 Then
                            aside = 2
                        Else
                            aside = 1
                        End If
                    End If
                End If
                ' A side still at 0 falls back to the air direction's side.
                If aside = 0 Then aside = asideAC
                oArg.Command = "/OK"
                Return aside
            Case "test"
                oArg.Command = "/OK"
                Return check
            Case Else
                Return "ERROR"
        End Select

    End Function

    ''' <summary>
    ''' Class codes CH1 and CH3 share one seal calculation, CEE uses the electric one, and every
    ''' other class returns 0. The section's inner height, width and length are passed in that
    ''' order.
    ''' </summary>
    Public Function FA_GuarnizioneHT(ByVal oArg) As Integer
        Dim Guar As Integer = 0
        Dim classetra As Integer = 0
        Dim sch As Integer = 0
        Dim scl As Integer = 0
        Dim sclazz As String = String.Empty
        sclazz = O.GetValue("SE.CO1.OUT.classkz")
        classetra = O.GetValue("SE.OUT.intheight")
        sch = O.GetValue("SE.OUT.intwidth")
        scl = O.GetValue("SE.OUT.intlength")
        Select Case sclazz
            Case "CH1"
                Guar = Condivise_.CondiviseF.CalcolaGuarnizioneBatteriaSurriscaldataVapore(classetra, sch, scl)
            Case "CH3"
                Guar = Condivise_.CondiviseF.CalcolaGuarnizioneBatteriaSurriscaldataVapore(classetra, sch, scl)
            Case "CEE"
                Guar = Condivise_.CondiviseF.CalcolaGuarnizioneBatteriaElettrica(classetra, sch, scl)
            Case Else
                Guar = 0
        End Select

        Return Guar

    End Function

    ''' <summary>
    ''' Returns -1 unchanged, and any ID of 75 or less as it is. Larger IDs map into 75 to 149
    ''' through Mod 75 plus 75: for example, 160 becomes 85 and 150 becomes 75.
    ''' </summary>
    Function NumbAssForMSR(ByVal oArg) As Integer
        Dim isThere As Boolean = True
        Dim vartoCalc As Integer = O.ExecuteString("{MI:GETACTID;AC}")
        If vartoCalc = -1 Then
            Return vartoCalc
        End If
        If vartoCalc > 75 Then
            vartoCalc = vartoCalc Mod 75 + 75
            ' An unused slot ("?") is returned directly. Otherwise the value is increased until
            ' both the slot 75 above and the slot 150 above are "?"; because + binds tighter than
            ' &, the numbers are added before being joined into the key.
            If O.GetValue("AC." & vartoCalc) = "?" Then
            Else
                While isThere
                    If O.GetValue("AC." & vartoCalc + 75) = "?" And O.GetValue("AC." & vartoCalc + 150) = "?" Then
                        isThere = False
                    Else
                        vartoCalc = vartoCalc + 1
                    End If
                End While
            End If
        End If
        Return vartoCalc
    End Function
End Class
