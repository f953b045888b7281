' Helper functions for the configurator, each called with an argument collection whose items are
' read from index 1, returning a string, number or flag. They read and write configuration values
' through O using key paths such as "UN1.SE", "SE<id>.OUT.classkz" or "{MI:LISTTEST;...}"
' expressions. The groups are: a date offset, list position and membership tests, a conditional
' pick, the air-expulsion distance summed over the section lists of two units, size checks,
' calc-flag marking followed by recalculation, and a maximum-dimension check against transport
' limits held in VarGlobali_. The functions share no fields, and many set oArg.Command to "/OK"
' before returning.
Imports System.Globalization

Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Returns the position date read from "{HDR.POS.moddta,NF}", shifted by oArg.Item(1) days, in
    ''' dd/MM/yyyy format. AddDays carries the shift across month and year ends.
    ''' </summary>
    Public Function getValidData(oArg)
        Dim strResult As String = String.Empty
        Dim intggGiorniDiDifferenza As String = oArg.Item(1)
        Dim strData As String = String.Empty


        strData = CStr(O.ExecuteString("{HDR.POS.moddta,NF}"))

        Try
            ' A date not in exact dd/MM/yyyy form, or a day count that CInt cannot convert, raises
            ' here and the empty string is returned.
            strResult = DateTime.ParseExact(strData, "dd/MM/yyyy", CultureInfo.CurrentCulture).AddDays(CInt(intggGiorniDiDifferenza)).ToString("dd/MM/yyyy", CultureInfo.CurrentCulture)
        Catch ex As Exception
            'Do Nothing in catch statement
        End Try

        Return strResult
    End Function

    ''' <summary>
    ''' Returns the 1-based position of oArg.Item(1) among the comma-separated values in
    ''' oArg.Item(2), or 0 when it is absent.
    ''' </summary>
    Public Function FA_Position(oArg)
        Dim strLookFor As String = oArg.Item(1)
        Dim strStringValues As String = oArg.Item(2)
        Dim strSplitString() As String
        Dim intResult As Integer = 0

        strSplitString = StringEx.Split(strStringValues, ",", False)

        For i As Integer = 0 To strSplitString.Length - 1
            If strSplitString(i) = strLookFor Then
                ' The loop never exits early, so a later match overwrites an earlier one: pieces
                ' A,B,C,B with look-up B give 4, not 2.
                intResult = i + 1
            End If
        Next

        Return intResult
    End Function

    ''' <summary>
    ''' Returns oArg.Item(3) when the condition's value equals the key oArg.Item(2), and
    ''' oArg.Item(4) otherwise.
    ''' </summary>
    Function FA_IF(ByVal oArg) As Object

        Dim strCondizione As String = oArg.Item(1)
        Dim strChiave As String = oArg.Item(2)
        Dim strThen As String = oArg.Item(3)
        Dim strElse As String = oArg.Item(4)
        Dim strResult As String = String.Empty
        Dim strAck As String = String.Empty
        Try
            ' A condition containing a dot is treated as a key path, wrapped in braces and
            ' resolved through O.GetValue. Any other condition is compared as literal text.
            If strCondizione.Contains(".") Then
                strAck = O.GetValue("{" & strCondizione & "}")
            Else
                strAck = strCondizione
            End If
            If strAck = strChiave Then
                strResult = strThen
            Else
                strResult = strElse
            End If
        Catch ex As Exception
            ' If the lookup or comparison throws, the else value is returned, so a failing path
            ' behaves like a non-match.
            strResult = strElse
        End Try

        Return strResult
    End Function

    Function FA_InSt(ByVal oArg) As Object

        'il formato della stringa deve example_1,example_2,example_n
        Dim strRic As String = oArg.Item(1)
        Dim strSource As String = oArg.Item(2)
        Dim blnIsIn As Boolean = False

        ' Delegates to FA_I_InSt, so the "$" wrapping and the "£" negation described there apply
        ' here too.
        blnIsIn = FA_I_InSt(strRic, strSource)

        Return blnIsIn

    End Function

    ''' <summary>
    ''' Tests whole-entry membership by wrapping both strings in "$" and doing a substring search. A
    ''' match therefore needs the entry bounded by "$" on both sides: source "A$B$C" becomes
    ''' "$A$B$C$", and "B" becomes "$B$", which is found, while "AB" is not found.
    ''' </summary>
    Public Function FA_I_InSt(_Ric As String, _Stringa As String) As Boolean
        Dim strRic As String = _Ric
        Dim strSource As String = _Stringa
        Dim blnConditionToReturn As Boolean = False
        Dim blnTestResult As Boolean = False

        ' A leading "£" is stripped and inverts the final result: "£A$B" tested for "C" returns
        ' True.
        If strSource.StartsWith("£") = True Then
            blnConditionToReturn = True
            strSource = strSource.Remove(0, 1)
        End If

        ' The delimiters are added only when missing, so input that is already wrapped is not
        ' doubled to "$$".
        If strSource.StartsWith("$") = False Then
            strSource = "$" & strSource
        End If

        If strSource.EndsWith("$") = False Then
            strSource = strSource & "$"
        End If

        If strRic.StartsWith("$") = False Then
            strRic = "$" & strRic
        End If

        If strRic.EndsWith("$") = False Then
            strRic = strRic & "$"
        End If

        If strSource.Contains(strRic) Then
            blnTestResult = True
        End If

        If blnConditionToReturn = True Then
            blnTestResult = Not blnTestResult
        End If

        Return blnTestResult

    End Function

    '*****************************
    '* Return distanza in mm     *
    '* di espulsione aria        *
    '*****************************
    Public Function FA_QE_Dist(ByVal oArg) As Object
        ' Returns the distance for section oArg.Item(1) as the sum of section OUT.length values
        ' from that section to the end of its unit's list. Sections of unit 2 also add unit 1's
        ' height and a unit 1 length.
        Dim strSE As String = oArg.Item(1)
        Dim strElencoSE() As String = New String() {}
        Dim intOut As Integer = 0
        Dim blnControlla2 As Boolean = False
        Dim blnTrovato2 As Boolean = False
        Dim intSr As Integer = -1
        Dim intAnt As Integer = -1
        Dim intRec As Integer = -1
        Dim intDx As Integer = 0
        ' These reads sit outside the Try. A height or length that CInt cannot convert therefore
        ' raises to the caller instead of giving 0.
        Dim intUHeight As Integer = CInt(O.GetValue("UN1.height"))
        Dim intULength As Integer = CInt(O.GetValue("UN1.length"))
        Dim sELSE1 As String = CStr(O.GetValue("UN1.SE"))
        Dim sELSE2 As String = CStr(O.GetValue("UN2.SE"))

        Dim seUN1() As String = Split(sELSE1, ",")
        Dim seUn2() As String
        Dim seUN1Length() As Integer
        Dim seUN1ClassKz() As String
        Dim seUN2Length() As Integer
        Dim seUN2ClassKz() As String

        Try
            ' A UN2.SE value of "?" means unit 2 has no section list, and only unit 1 is searched.
            If sELSE2.Trim <> "?" Then
                seUn2 = Split(sELSE2, ",")
                blnControlla2 = True
            End If

            ReDim seUN1Length(seUN1.Count)
            ReDim seUN1ClassKz(seUN1.Count)

            For intDx = 0 To seUN1.Count - 1
                seUN1Length(intDx) = O.GetValue("SE" & seUN1(intDx) & ".OUT.length")
                seUN1ClassKz(intDx) = O.GetValue("SE" & seUN1(intDx) & ".OUT.classkz")

                Select Case seUN1ClassKz(intDx)
                    ' The last unit 1 section with one of these classes becomes the start of the
                    ' unit 1 length sum (intRec). Its id (intAnt) is skipped when unit 2 lengths
                    ' are summed.
                    Case "PTD", "PTDF", "RTC", "RTCF"
                        intRec = intDx
                        intAnt = CInt(seUN1(intDx))
                    Case Else
                End Select

                If seUN1(intDx) = strSE Then
                    intSr = intDx
                End If
            Next


            If blnControlla2 Then
                ReDim seUN2Length(seUn2.Count)
                ReDim seUN2ClassKz(seUn2.Count)

                For intDx = 0 To seUn2.Count - 1
                    seUN2Length(intDx) = O.GetValue("SE" & seUn2(intDx) & ".OUT.length")
                    seUN2ClassKz(intDx) = O.GetValue("SE" & seUn2(intDx) & ".OUT.classkz")

                    ' A match in unit 2 overwrites any unit 1 index in intSr, so unit 2 takes
                    ' precedence.
                    If seUn2(intDx) = strSE Then
                        blnTrovato2 = True
                        intSr = intDx
                    End If
                Next
            End If

            ' When such a section exists, intULength stops being UN1.length and becomes the sum of
            ' the unit 1 lengths from that section to the end.
            If intRec > -1 Then
                intULength = 0

                For intDx = intRec To seUN1.Count - 1
                    intULength += seUN1Length(intDx)
                Next
            End If

            ' Example: unit 1 sections 1,2,3 with lengths 500,800,600, section 2 of class RTC,
            ' unit 1 height 2000, and unit 2 sections 4,5 with lengths 700,900. For section "4"
            ' the result is 700+900+2000+(800+600)=5000. For section "2" alone it is 800+600=1400.
            If blnTrovato2 Then
                For intDx = intSr To seUn2.Count - 1
                    If intAnt <> seUn2(intDx) Then intOut += seUN2Length(intDx)
                Next
                intOut += intUHeight
                intOut += intULength
            Else
                ' If the section is in neither list, intSr stays -1 and the first index access
                ' throws. The exception is caught before anything is added, so the result is 0.
                For intDx = intSr To seUN1.Count - 1
                    intOut += seUN1Length(intDx)
                Next
            End If


        Catch ex As Exception

        End Try

        Return intOut
    End Function

    ''' <summary>
    ''' Returns False only when family mode is 4 and the sizeb values of the two units together
    ''' exceed 5720. Command is set to "/OK" in every case, so the return value alone carries the
    ''' verdict.
    ''' </summary>
    Public Function BeforeAddSEBase_RTC(oArg) As Boolean
        Dim blnResult As Boolean = True
        Dim sFamily As String = ""
        Dim dblSizeb1 As Double = 0
        Dim dblSizeb2 As Double = 0

        sFamily = CStr(O.GetValue("GD.DES.fmode"))
        dblSizeb1 = CDbl(O.GetValue("UN1.US.sizeb"))
        dblSizeb2 = CDbl(O.GetValue("UN2.US.sizeb"))

        '**********************************
        '* verifica solo per famiglia RP5 *
        '**********************************
        If CDbl(sFamily) = 4 Then
            If dblSizeb1 + dblSizeb2 > 5720 Then

                blnResult = False
            End If
        End If

        oArg.Command = "/OK"

        Return blnResult
    End Function

    ''' <summary>
    ''' Same check as BeforeAddSEBase_RTC, applied when adding an RTCF base.
    ''' </summary>
    Public Function BeforeAddSEBase_RTCF(oArg) As Boolean
        Dim blnResult As Boolean = True
        Dim sFamily As String = ""
        Dim dblSizeb1 As Double = 0
        Dim dblSizeb2 As Double = 0

        sFamily = CStr(O.GetValue("GD.DES.fmode"))
        dblSizeb1 = CDbl(O.GetValue("UN1.US.sizeb"))
        dblSizeb2 = CDbl(O.GetValue("UN2.US.sizeb"))

        '**********************************
        '* verifica solo per famiglia RP5 *
        '**********************************
        If CDbl(sFamily) = 4 Then
            If dblSizeb1 + dblSizeb2 > 5720 Then

                blnResult = False
            End If
        End If

        oArg.Command = "/OK"

        Return blnResult
    End Function
    ''' <summary>
    ''' Sets GD.NRES.INP.exclr to 1 unless the current user's LngID in tblUsersC is "2".
    ''' </summary>
    Function WIZ00_FormOnLoad(ByVal oArg) As Object
        Dim sTemp As String = ""
        Dim sLang As String = ""
        Dim sLang_Text As String = ""

        sTemp = CStr(O.GetValue("HDR.USR.usrid"))


        If sTemp.Trim.Length > 0 Then

            If IsNumeric(sTemp) Then
                sLang = CStr(O.Lookup("LngID", "tblUsersC", "UsrID=" & CLng(sTemp).ToString(CultureInfo.InvariantCulture)))
            End If

            ' A non-empty but non-numeric user id skips the lookup and leaves sLang empty, so the
            ' flag is set as well. An empty id sets nothing.
            If sLang <> "2" Then
                O.SetValue("GD.NRES.INP.exclr") = 1
            End If
        End If

        oArg.Command = "/OK"

        Return ""
    End Function
    ''' <summary>
    ''' Marks for recalculation each CO item whose class is in arrBbox, and always returns 1.
    ''' </summary>
    Public Function SetBBOXCalcFlag(oArg) As Integer
        'setta calcflag delle Cooling Coil da ricalcolare in vista del PROD OUT DATA SETUP per generare dati di BBOX"
        'elenco macro
        Dim strCois As String = O.Mkr.Mtu.GetCollectionIDsEx("CO")
        Dim arrBbox() As String = {"CH1", "CH2", "CH3", "CK1", "CK2", "CKV", "CPT", "CRT", "CFA", "CFT", "CFANF"}

        If strCois <> "" Then
            Dim arrCois() As String = StringEx.Split(strCois, ",", False)

            For intC As Integer = 0 To arrCois.Length - 1
                ' The id-list variable is reused to hold each item's class. The split array keeps
                ' the ids, so the loop is unaffected.
                strCois = CStr(O.GetValue("CO" & arrCois(intC) & ".OUT.ClassKz"))
                If arrBbox.Contains(strCois) Then
                    ' Val and CInt turn the id text into the number that SetCalcFlagToCalc takes.
                    O.SetCalcFlagToCalc("CO", CInt(Val(arrCois(intC))))
                End If
            Next
        End If
        Return 1
    End Function
    ''' <summary>
    ''' Marks for recalculation each SC item whose class is exactly "LI", and always returns 1.
    ''' </summary>
    Public Function SetLampCalcFlag(oArg) As Integer
        'setta calcflag delle QE Lamp da ricalcolare in vista del PROD OUT DATA SETUP per generare dati di BBOX"
        'elenco macro
        Dim strSc As String = O.Mkr.Mtu.GetCollectionIDsEx("SC")

        If strSc <> "" Then
            Dim arrSc() As String = StringEx.Split(strSc, ",", False)

            For intC As Integer = 0 To arrSc.Length - 1
                strSc = CStr(O.GetValue("SC" & arrSc(intC) & ".OUT.ClassKz"))
                If strSc = "LI" Then
                    O.SetCalcFlagToCalc("SC", CInt(Val(arrSc(intC))))
                End If
            Next
        End If
        Return 1
    End Function
    ''' <summary>
    ''' For each CFANF cooling coil whose section has an SC item of class FU, queues an AC addition
    ''' with cgrp FUCONF when the coil has none yet. All additions run together as one script after
    ''' the loop.
    ''' </summary>
    Public Function SetFuConf(oArg) As Integer
        'settaggio di FUCONF per Macro CO con CLASSKZ CFANF
        Dim strCois As String = O.Mkr.Mtu.GetCollectionIDsEx("CO")
        Dim blnOk As Boolean = False
        Dim kzGruppo As String = String.Empty
        Dim strSeClKz As String = String.Empty
        Dim intQNT As Integer = 0
        Dim intTest As Integer = 0

        If strCois <> "" Then
            Dim arrCois() As String = StringEx.Split(strCois, ",", False)
            ' The script buffer is cleared first, so the executed script holds only the additions
            ' from this call.
            O.Scrp.CPClear()
            Dim strError As String

            For intC As Integer = 0 To arrCois.Length - 1
                kzGruppo = O.GetValue("CO" & arrCois(intC) & ".OUT.classkz")
                If kzGruppo = "CFANF" Then
                    strSeClKz = O.GetValue("CO" & arrCois(intC) & ".SE")
                    intTest = O.ExecuteString("{MI:LISTTEST;SE" & strSeClKz & ".SC;OUT.classkz;FU}")
                    If intTest <> 0 Then
                        intQNT = O.ExecuteString("{MI:LISTTEST;CO" & arrCois(intC) & ".AC;OUT.Cgrp;FUCONF}")
                        If intQNT = 0 Then O.Scrp.ACAdd("CO" & arrCois(intC), 309, 1, "FUCONF3", "")
                    End If
                End If
            Next
            strError = O.Scrp.CPGetScript()
            blnOk = O.ExecuteScript(strError)
        End If
        ' With no CO items, no script runs and blnOk stays False, so the function returns -1.
        ' Otherwise the result of ExecuteScript decides between 1 and -1.
        If blnOk Then
            Return 1
        Else
            Return -1
        End If
    End Function


    ''' <summary>
    ''' Does nothing but acknowledge: it sets "/OK" and returns "OK" without reading any data.
    ''' </summary>
    Function GetERPDataNRG_PTBYPASS(ByVal oArg) As Object


        oArg.Command = "/OK"

        Return "OK"

    End Function
    ''' <summary>
    ''' Chooses a code from 11 to 18 using the first and last characters of the air-position layout
    ''' for the active SE. For family mode 3, a layout starting with "5" and ending with "4" gives
    ''' 11. For other families, one starting with "2" and ending with "3" gives 18.
    ''' </summary>
    Public Function FA_SetRecuperatorRTCode(ByVal oArg) As Object
        Dim i As Integer = O.GETACTID("SE")
        Dim sLayOut1 As String = Mtu.Helper.RetrieveRTAirPos(i, True)
        Dim sLayOut2 As String = Mtu.Helper.RetrieveRTAirPos(i, False)
        Dim iRes As Integer = 0

        If O.GetValue("GD.DES.Fmode") = 3 Then
            If Right(sLayOut1, 1) = "4" Then
                If Left(sLayOut1, 1) = "5" Then
                    iRes = 11
                Else
                    iRes = 14
                End If
            Else
                If Left(sLayOut1, 1) = "5" Then
                    iRes = 12
                Else
                    iRes = 13
                End If
            End If
        Else
            If Right(sLayOut1, 1) = "1" Then
                If Left(sLayOut1, 1) = "5" Then
                    iRes = 16
                Else
                    iRes = 17
                End If
            Else
                If Left(sLayOut1, 1) = "5" Then
                    iRes = 15
                Else
                    iRes = 18
                End If
            End If

        End If

        oArg.Command = "/OK"


        Return iRes

    End Function
    ''' <summary>
    ''' Returns 1 when any of the four class lookups in the UN1.SE list gives a value above zero,
    ''' and 0 otherwise.
    ''' </summary>
    Public Function Fa_RecFind(ByVal oArg) As Integer
        Dim intCode As Integer = 0
        Dim intPTD As Integer = O.ListID("UN1.SE", "OUT.ClassKz", "PTD")
        Dim intPTDF As Integer = O.ListID("UN1.SE", "OUT.ClassKz", "PTDF")
        Dim intRTC As Integer = O.ListID("UN1.SE", "OUT.ClassKz", "RTC")
        Dim intRTCF As Integer = O.ListID("UN1.SE", "OUT.ClassKz", "RTCF")

        If intPTD > 0 Or intPTDF > 0 Or intRTC > 0 Or intRTCF > 0 Then
            intCode = 1
        End If

        oArg.Command = "/OK"

        Return intCode
    End Function
    ''' <summary>
    ''' Recalculates after flagging each PTD and PTDF section found in unit 1. When CalculateEx
    ''' returns True, errors are shown and cleared and False is returned.
    ''' </summary>
    Public Function Fa_setSENoCalc(ByVal oArg) As Boolean
        Dim blnError As Boolean = False
        Dim intPTD As Integer = O.ListID("UN1.SE", "OUT.ClassKz", "PTD")
        Dim intPTDF As Integer = O.ListID("UN1.SE", "OUT.ClassKz", "PTDF")

        If intPTD > 0 Then
            O.SetCalcFlagToCalc("SE", intPTD)
            blnError = O.CalculateEx("GD", 0, "B")
        End If
        If intPTDF > 0 Then
            O.SetCalcFlagToCalc("SE", intPTDF)
            ' This assignment overwrites the result of the PTD recalculation, so only the last
            ' CalculateEx run decides the return value.
            blnError = O.CalculateEx("GD", 0, "B")
        End If
        If blnError = True Then
            O.ShowErrors()
            O.ClearErrors()
            Return False
        Else
            Return True

        End If

    End Function

    ''' <summary>
    ''' Flags the SC item whose id is given in oArg.Item(1) and recalculates. A non-numeric id, or
    ''' one of zero or less, does nothing and returns True.
    ''' </summary>
    Public Function Fa_setSCNoCalc(ByVal oArg) As Boolean
        Dim blnError As Boolean = False
        Dim strSC As String = oArg.Item(1)

        Dim intSC As Integer = 0
        'verifica se è un numero
        If IsNumeric(strSC) Then
            intSC = CInt(strSC)

        End If
        If intSC > 0 Then
            O.SetCalcFlagToCalc("SC", intSC)
            blnError = O.CalculateEx("GD", 0, "B")
        End If

        If blnError = True Then
            O.ShowErrors()
            O.ClearErrors()
            Return False
        Else
            Return True

        End If

    End Function
    ''' <summary>
    ''' Returns a maximum dimension from the transport limits: "A" gives height, "P" the depth used
    ''' for calculation, and "L" the limiting length; any other code gives 0. "R" is treated as "A"
    ''' but uses the SE item's length and width instead of the DS item's.
    ''' </summary>
    Public Function FA_MisureMax(ByVal oArg As Object) As Object


        Dim strMisura As String = oArg.Item(1)
        Dim iAltezza As Integer = 0
        Dim iProfondita As Integer = 0
        Dim intLunghezza As Integer = 0
        Dim intControl As Integer = 0
        Dim strClassKz As String = String.Empty
        Dim strClassKzDS As String = String.Empty
        Dim blnTrasportoAutoCarro As Boolean = False
        Dim blnTrasportoCasseMaritima As Boolean = False
        Dim blnQE_M_B As Boolean = False

        Dim blnQE_M_TE As Boolean = False
        Dim blnQD_T_RC As Boolean = False
        Dim blnQD_T_WC As Boolean = False
        Dim blnQF_AN As Boolean = False

        Dim intGrTelaioAutocarro As Integer = 0
        Dim intGrTelaioMaritimo As Integer = 0
        Dim intGrPack3 As Integer = 0
        Dim intGrPack4 As Integer = 0
        Dim intGrSSP As Integer = 0
        Dim intGrBasefrane As Integer = 0
        Dim intGrRoof As Integer = 0
        Dim intGrRoofSoffitto As Integer = 0

        Dim intQTYAddHeightBF As Integer = 0


        Dim intProfCalc As Integer = 0
        Dim intLarghezza As Integer = 0
        Dim intFamily As Integer = 0


        strClassKz = O.GetValue("SE.OUT.classkz")
        strClassKzDS = O.GetValue("DS.OUT.seids")
        intFamily = O.GetValue("GD.DES.fmode")
        If strMisura = "R" Then
            strMisura = "A"
            intLunghezza = O.GetValue("SE.OUT.length")
            intLarghezza = O.GetValue("SE.OUT.width")
        Else

            intLunghezza = O.GetValue("DS.OUT.length")
            intLarghezza = O.GetValue("DS.OUT.width")
        End If

        Select Case strClassKz
            Case "PTD", "PTDF", "RTD", "RTDF"
                blnQE_M_TE = True
            Case Else
                blnQE_M_TE = False
        End Select

        If blnQE_M_TE = False Then
            ' These are substring tests on the DS section-id text, so a code also matches when it
            ' is part of a longer entry.
            If strClassKzDS.Contains("PTD") Then blnQE_M_TE = True
            If strClassKzDS.Contains("PTDF") Then blnQE_M_TE = True
            If strClassKzDS.Contains("RTD") Then blnQE_M_TE = True
            If strClassKzDS.Contains("RTDF") Then blnQE_M_TE = True
        End If

        If strClassKzDS.Contains("ERC") Then blnQF_AN = True
        If strClassKzDS.Contains("ERH") Then blnQF_AN = True
        If strClassKzDS.Contains("WTH") Then blnQF_AN = True
        If strClassKzDS.Contains("WTK") Then blnQF_AN = True
        If strClassKzDS.Contains("DB") Then blnQF_AN = True
        'Define GD Transpotr
        intGrTelaioAutocarro = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CAMION}")
        intGrTelaioMaritimo = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;CONTAINER}")
        intGrSSP = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.classkz;SSP}")
        If intGrTelaioAutocarro = 1 Then blnTrasportoAutoCarro = True
        If intGrTelaioMaritimo = 1 Then blnTrasportoCasseMaritima = True
        ' With neither truck nor container chosen, truck limits are used. With both chosen, both
        ' sets of limits are added together.
        If blnTrasportoAutoCarro = False And blnTrasportoCasseMaritima = False Then blnTrasportoAutoCarro = True

        ' Define Pack e Roof Apertura
        intGrPack3 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK3}")
        intGrPack4 = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.textext;PACK4}")
        If intGrPack3 = 1 Or intGrPack4 = 1 Then blnQE_M_B = True
        intGrRoof = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;ROOF}")
        intGrRoofSoffitto = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;ROOFS}")
        If intGrRoof = 1 Then blnQD_T_RC = True
        If intGrRoofSoffitto = 1 Then blnQD_T_WC = True
        Dim intPosBF As Integer = 0
        intGrBasefrane = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;BFRAME}")
        If intGrBasefrane = 1 Then
            intPosBF = O.ListID("GD.AC", "OUT.cgrp", "BFRAME")
            intQTYAddHeightBF = O.GetValue("AC" & intPosBF & ".SC.INP.Height")
        End If


        'Definisce HeightOffset
        Dim intOffSet As Integer = intLarghezza

        If blnQE_M_B Then
            intOffSet += 300
        ElseIf blnQF_AN Then
            intOffSet += 120
        End If

        If blnTrasportoAutoCarro Then
            iAltezza += VarGlobali_.VarGlob.Camion.Altezza
            If intLunghezza < intOffSet Then
                iProfondita += VarGlobali_.VarGlob.Camion.Profondità
                intProfCalc += VarGlobali_.VarGlob.Camion.Lunghezza
            Else
                iProfondita += VarGlobali_.VarGlob.Camion.Lunghezza
                intProfCalc += VarGlobali_.VarGlob.Camion.Profondità
            End If

        End If

        If blnTrasportoCasseMaritima Then
            iAltezza += VarGlobali_.VarGlob.Container.Altezza
            If intLunghezza < intOffSet Then
                iProfondita += VarGlobali_.VarGlob.Container.Profondità
                intProfCalc += VarGlobali_.VarGlob.Container.Lunghezza
            Else
                iProfondita += VarGlobali_.VarGlob.Container.Lunghezza
                intProfCalc += VarGlobali_.VarGlob.Container.Profondità
            End If
        End If

        ' Imposta Profonfita Effettiva
        If blnQE_M_B Then
            ' The same allowance added to the offset (300 or 120) is taken back from the
            ' calculation depth.
            intProfCalc -= 300
        ElseIf blnQF_AN Then
            intProfCalc -= 120
        End If

        ' Imposta Altezza Effettiva
        'Define HeightOffset
        iAltezza -= 40
        ' Height loses 40 always, 40 more with ROOF, 80 more with ROOFS, and then 120 in either
        ' branch below. With both roof groups, the truck height therefore drops by 280.
        If blnQD_T_RC Then iAltezza -= 40
        If blnQD_T_WC Then iAltezza -= 80

        If blnQE_M_B Then
            iAltezza -= 120
        Else
            iAltezza -= 120
        End If

        ' Adeguta Altezza a Larghezza Base Frame
        If intQTYAddHeightBF > 0 Then
            iAltezza -= intQTYAddHeightBF
            If blnQE_M_TE Then
                If intGrSSP = 0 Then
                    If intFamily <> 4 Then iAltezza -= 44
                End If
            End If
        End If

        'Select Tipo Di Lunghezza
        Select Case strMisura
            Case "A"
                intControl = iAltezza
            Case "P"
                intControl = intProfCalc
            Case "L"
                intControl = iProfondita
            Case Else
                intControl = 0
        End Select

        oArg.Command = "/OK"

        Return intControl

    End Function

End Class
