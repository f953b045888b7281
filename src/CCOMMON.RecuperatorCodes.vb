' Functions here are called with an argument object `oArg`, whose positions 1 to 3 hold the
' inputs. Each one sets `oArg.Command` to "/OK" or "/ERRORE" and returns its result as a value
' rather than raising errors. They read their working data through `O.GetValue` and
' `O.ExecuteString` with keys such as "DS<n>.OUT.length" or "CO.INP.byopst". `FA_TP` works out a
' side from lengths that fit a 160 step with offset 94 or 30. `FA_ReplaceREC` rewrites a code
' string by `fabid` and `classkz`, and for `fabid` 225 hands the rest to `CorreggiSiglaERI`.
Imports System.Windows.Forms

Partial Friend Class CCOMMON


    ''' <summary>
    ''' Returns, as a string, either a side (0 or 1), a subtype (0, 15 or 47) or -1, chosen by
    ''' `TPList` in `oArg(1)`. `oArg(2)` and `oArg(3)` may give the current and previous DS ids;
    ''' when both are Nothing, the ids come from `O` instead.
    ''' </summary>
    Public Function FA_TP(ByVal oArg) As String
        Dim TPList As String = oArg(1)
        Dim dDSOut As String = oArg(2)
        Dim dDSMat As String = oArg(3)
        Dim RetVal As Integer = 0
        Dim iLatoPM As Integer = -1
        Dim iLatoBPM As Integer = -1
        Dim KB As Integer = 0
        Dim Prev As String = String.Empty
        Dim Curr As String = String.Empty
        Dim H As String = CStr(O.GetValue("UN.SE-1.OUT.length"))
        Dim iDSCurr As Integer = 0
        Dim iDSMat As Integer = 0
        Dim iDSUN As Integer = 0
        Dim subtp As String = String.Empty
        Dim iSubTipoPM As Integer = 0
        Dim iSubTipoBPM As Integer = 0
        Dim pmType As String = String.Empty
        Dim bpmType As String = String.Empty
        Dim bDiff As Boolean = False
        Dim sLatoPieg As String = O.ExecuteString("{MI:SESPLITLR}")

        If dDSOut Is Nothing And dDSMat Is Nothing Then
            Curr = O.GETACTID("DS")
            Prev = O.ExecuteString("{MI:DSNext}")
        Else
            Curr = dDSOut
            Prev = dDSMat
        End If

        ' A current id of 0 ends the call with "0" and "/OK" for any `TPList`, before any length
        ' is read.
        If CDbl(Curr) = 0 Then
            RetVal = 0
            oArg.Command = "/OK"
            Return CStr(RetVal)
        End If

        iDSCurr = O.GetValue("DS" & Curr & ".OUT.length")

        ' Lengths of the form 94 + k*160 mean side 0 and 30 + k*160 mean side 1. For example, 254
        ' gives 254-94=160 and 160 Mod 160 = 0, so both sides are 0. Only this first test sets
        ' both sides equal. Every fallback below sets them opposite.
        If (iDSCurr - 94) Mod 160 = 0 Then
            iLatoPM = 0
            iLatoBPM = 0
        ElseIf (iDSCurr - 30) Mod 160 = 0 Then
            iLatoPM = 1
            iLatoBPM = 1
        Else
            ' When the current length fits neither form, the previous DS length is tested next,
            ' with the meaning swapped: 94-form gives PM side 1 and BPM side 0.
            If CDbl(Prev) <> 0 Then
                iDSMat = O.GetValue("DS" & Prev & ".OUT.length")
                If (iDSMat - 94) Mod 160 = 0 Then
                    iLatoPM = 1
                    iLatoBPM = 0
                ElseIf (iDSMat - 30) Mod 160 = 0 Then
                    iLatoPM = 0
                    iLatoBPM = 1
                Else
                    ' `H` is "?" when "UN.SE-1.OUT.length" has no value. In that case the UN
                    ' fallback is skipped and PM 0 / BPM 1 is used.
                    If H <> "?" Then
                        iDSUN = O.GetValue("UN.SE-1.OUT.length")
                        If (iDSUN - 94) Mod 160 = 0 Then
                            iLatoPM = 0
                            iLatoBPM = 1
                        ElseIf (iDSUN - 30) Mod 160 = 0 Then
                            iLatoPM = 1
                            iLatoBPM = 0
                        Else
                            ' When the UN length fits neither form either, the current DS and UN
                            ' are compared on length, width and height. Any difference gives PM 0
                            ' / BPM 1, and identical sizes give PM 1 / BPM 0.
                            bDiff = False
                            If O.GetValue("DS" & Curr & ".OUT.length") <> iDSUN Then bDiff = True
                            If O.GetValue("DS" & Curr & ".OUT.width") <> O.GetValue("UN.SE-1.OUT.width") Then bDiff = True
                            If O.GetValue("DS" & Curr & ".OUT.height") <> O.GetValue("UN.SE-1.OUT.height") Then bDiff = True
                            If bDiff Then
                                iLatoPM = 0
                                iLatoBPM = 1
                            Else
                                iLatoPM = 1
                                iLatoBPM = 0
                            End If
                        End If
                    Else
                        iLatoPM = 0
                        iLatoBPM = 1
                    End If
                End If
            Else
                ' A previous id of 0 means there is no previous DS to test, so PM side 1 / BPM
                ' side 0 is used directly.
                iLatoPM = 1
                iLatoBPM = 0
            End If
        End If

        ' GESTIONE DEI SUBTIPI / TIPI (il tipo PM deve corrispondere al lato PM)
        Select Case TPList
            Case "PM" ' 47 = 0,V,A   15 = 0,W,B
                KB = 0
                If iLatoPM = 0 Then
                    ' `sLatoPieg` is a string compared with integers, so VB converts it for the
                    ' test. The values 1 or 3 enable the PM subtype and 2 or 3 enable the DM
                    ' subtype, so 3 enables both.
                    If sLatoPieg = 1 Or sLatoPieg = 3 Then
                        KB = 47
                    Else
                        KB = 0
                    End If
                ElseIf iLatoPM = 1 Then
                    If sLatoPieg = 1 Or sLatoPieg = 3 Then
                        KB = 15
                    Else
                        KB = 0
                    End If
                End If
            Case "DM" ' 47 = 0,V,A   15 = 0,W,B
                If iLatoBPM = 0 Then
                    If sLatoPieg = 2 Or sLatoPieg = 3 Then
                        KB = 47
                    Else
                        KB = 0
                    End If
                ElseIf iLatoBPM = 1 Then
                    If sLatoPieg = 2 Or sLatoPieg = 3 Then
                        KB = 15
                    Else
                        KB = 0
                    End If
                End If
            ' This -1 is always overwritten by the second `Select`, which alone decides the
            ' returned value.
            Case Else
                RetVal = -1
        End Select

        ' Example: `TPList` "DM", BPM side 1 and `sLatoPieg` "2" give `KB` 15, so "15" is
        ' returned.
        Select Case TPList
            Case "P"
                RetVal = iLatoPM
            Case "D"
                RetVal = iLatoBPM
            Case "PM", "DM"
                RetVal = KB ' get subtipo
            Case Else
                RetVal = -1
        End Select
        oArg.Command = "/OK"
        Return CStr(RetVal)

    End Function

    ''' <summary>
    ''' Replaces `oArg(2)` with `oArg(3)` inside `oArg(1)` and returns the result; an empty result
    ''' is flagged "/ERRORE".
    ''' </summary>
    Public Function FA_ReplaceTxt(ByVal oArg)
        Dim MyVal
        Dim OLD As String = oArg(1)
        Dim MyOLD As String = oArg(2)
        Dim MyNEW As String = oArg(3)

        ' An old token of "0" with a trimmed input longer than one character returns the trimmed
        ' input and does no replacement. A one-character input still goes through `Replace`.
        If MyOLD = "0" And OLD.Trim.Length > 1 Then
            MyVal = OLD.Trim
        Else
            MyVal = Replace(OLD, MyOLD, MyNEW)
        End If

        If MyVal = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If

        Return MyVal

    End Function


    ''' <summary>
    ''' Rewrites the code string in `oArg(1)` according to the `fabid` and `classkz` values read
    ''' from `O`. A `fabid` with no `Case` passes the string through unchanged.
    ''' </summary>
    Public Function FA_ReplaceREC(ByVal oArg)
        Dim MyVal
        Dim RecIN As String = oArg(1)

        Dim fabid As Integer = O.GetValue("CO.OUT.FAB.fabid")
        Dim myClasskz As String = O.GetValue("CO.OUT.classkz")
        Dim myCpyName As String = O.GetValue("CO.OUT.name")
        Dim myDir As Double = O.ToVal(O.ExecuteString("{MI:SECONDIR}"))
        If myClasskz = "CPT" Then
            Dim byout As Integer = O.GetValue("CO.INP.byout")
            Dim withBY As Integer = O.GetValue("CO.INP.withby")
            Dim byopst As Integer = O.GetValue("CO.INP.byopst")
            Dim AirDir As String = O.ExecuteString("{MI:SEAIRDIR}")
            Dim matID3 As Integer = O.GetValue("CO.INP.matid3")
            Dim SEdir As String = O.ExecuteString("{MI:SECONDIR}")
            Dim Rside As Integer = O.GetValue("SE.INP.rside")
            Select Case fabid
                Case 23
                    ' These replacements run in sequence on the same string. When `byopst` is 0,
                    ' "BT" becomes "BR" and then "BI", and any "BR" already in the input also
                    ' becomes "BI".
                    If byout = 0 Then RecIN = Replace(RecIN, "BD", "BP")
                    If withBY = 3 Then
                        RecIN = Replace(RecIN, "BT", "BR")
                        If byopst = 0 Then RecIN = Replace(RecIN, "BR", "BI")
                    End If
                Case 111
                    If RecIN.StartsWith("G") Then
                        If withBY = 1 Then
                            'BSK-YSK
                            If (CDbl(AirDir) = 1 And byopst = 0 And Rside = 0) Or (CDbl(AirDir) = 2 And byopst = 1 And Rside = 0) Or (byopst = 0 And Rside = 1) Or (byopst = 1 And Rside = 2) Then
                                RecIN = Replace(RecIN, "BSK", "XSK")
                            ElseIf (CDbl(AirDir) = 1 And byopst = 1 And Rside = 0) Or (CDbl(AirDir) = 2 And byopst = 0 And Rside = 0) Or (byopst = 0 And Rside = 2) Or (byopst = 1 And Rside = 1) Then
                                RecIN = Replace(RecIN, "XSK", "BSK")
                            End If
                        End If

                        If withBY = 3 Then
                            'USK-VSK
                            If (CDbl(AirDir) = 1 And byopst = 0 And Rside = 0) Or (CDbl(AirDir) = 2 And byopst = 1 And Rside = 0) Or (byopst = 0 And Rside = 1) Or (byopst = 1 And Rside = 2) Then
                                RecIN = Replace(RecIN, "USK", "ZSK")
                            ElseIf (CDbl(AirDir) = 1 And byopst = 1 And Rside = 0) Or (CDbl(AirDir) = 2 And byopst = 0 And Rside = 0) Or (byopst = 0 And Rside = 2) Or (byopst = 1 And Rside = 1) Then
                                RecIN = Replace(RecIN, "ZSK", "USK")
                            End If
                            ' This runs after the `USK`/`ZSK` swap, so with `byopst` 2 any "ZSK"
                            ' in the input ends as "UMK".
                            If byopst = 2 Then RecIN = Replace(RecIN, "ZSK", "UMK")
                        End If
                    End If
                    ' Strings not starting with "G" only get the `USK` to `YSK` change, and only
                    ' for bypass 3 with air direction "2".
                    If Not RecIN.StartsWith("G") Then
                        If withBY = 3 And AirDir = "2" Then RecIN = Replace(RecIN, "USK", "YSK")
                    End If

                Case 225
                    RecIN = myCpyName ' attenzione questa dopo sotto si deve gestire il nome ERI
                    ' `myDir` (a Double) is passed as `LatoAttacchi` and the `AirDir` string as an
                    ' Integer, so VB converts both on the call.
                    RecIN = CorreggiSiglaERI(RecIN, myDir, withBY, AirDir)
            End Select
        Else
            Dim dH_mm As Integer = O.GetValue("CO.OUT.height")
            Dim wpurge As String = O.GetValue("CO.INP.wpurge")
            Select Case fabid
                Case 23
                    ' A `wpurge` of "0" folds the V10..V19 family into two codes. A height up to
                    ' 2400 maps V10..V14 to V20 and V15..V19 to V29, while XL maps them to V10 and
                    ' V19. The replacements run in ascending order, so the V2x codes they produce
                    ' are never touched again.
                    If wpurge = "0" Then
                        If dH_mm <= 2400 Then
                            'NORMALE
                            RecIN = Replace(RecIN, "V10", "V20")
                            RecIN = Replace(RecIN, "V11", "V20")
                            RecIN = Replace(RecIN, "V12", "V20")
                            RecIN = Replace(RecIN, "V13", "V20")
                            RecIN = Replace(RecIN, "V14", "V20")
                            RecIN = Replace(RecIN, "V15", "V29")
                            RecIN = Replace(RecIN, "V16", "V29")
                            RecIN = Replace(RecIN, "V17", "V29")
                            RecIN = Replace(RecIN, "V18", "V29")
                            RecIN = Replace(RecIN, "V19", "V29")
                        Else
                            'XL
                            RecIN = Replace(RecIN, "V10", "V10")
                            RecIN = Replace(RecIN, "V11", "V10")
                            RecIN = Replace(RecIN, "V12", "V10")
                            RecIN = Replace(RecIN, "V13", "V10")
                            RecIN = Replace(RecIN, "V14", "V10")
                            RecIN = Replace(RecIN, "V15", "V19")
                            RecIN = Replace(RecIN, "V16", "V19")
                            RecIN = Replace(RecIN, "V17", "V19")
                            RecIN = Replace(RecIN, "V18", "V19")
                            RecIN = Replace(RecIN, "V19", "V19")
                        End If
                    Else
                        ' With purge, each V1x code maps one-to-one to V2x (V11 to V21 ... V19 to
                        ' V29) for a height up to 2400. XL does the reverse from V2x to V1x.
                        If dH_mm <= 2400 Then
                            'NORMALE
                            RecIN = Replace(RecIN, "V11", "V21") '11 WID
                            RecIN = Replace(RecIN, "V12", "V22") '12 BAG
                            RecIN = Replace(RecIN, "V13", "V23") '13 LCF
                            RecIN = Replace(RecIN, "V14", "V24") '14 LCP
                            RecIN = Replace(RecIN, "V15", "V25") '15 LCH
                            RecIN = Replace(RecIN, "V16", "V26") '16 LCM
                            RecIN = Replace(RecIN, "V17", "V27") '17 LCI
                            RecIN = Replace(RecIN, "V18", "V28") '18 LCA
                            RecIN = Replace(RecIN, "V19", "V29") '19 LCB
                        Else
                            'XL
                            RecIN = Replace(RecIN, "V20", "V10") '10-20
                            RecIN = Replace(RecIN, "V21", "V11")
                            RecIN = Replace(RecIN, "V22", "V12")
                            RecIN = Replace(RecIN, "V23", "V13")
                            RecIN = Replace(RecIN, "V24", "V14")
                            RecIN = Replace(RecIN, "V25", "V15") '15-25
                            RecIN = Replace(RecIN, "V26", "V16") '16-26
                            RecIN = Replace(RecIN, "V27", "V17") '17-27
                            RecIN = Replace(RecIN, "V28", "V18") '18-28
                            RecIN = Replace(RecIN, "V29", "V19") '19
                        End If
                    End If
                Case 111
                    ' The "1" in the middle block becomes "4" only for the listed letters. The
                    ' dashes on both sides keep the match from hitting digits elsewhere in the
                    ' code.
                    RecIN = Replace(RecIN, "-A1-", "-A4-")
                    RecIN = Replace(RecIN, "-B1-", "-B4-")
                    RecIN = Replace(RecIN, "-C1-", "-C4-")
                    RecIN = Replace(RecIN, "-D1-", "-D4-")
                    RecIN = Replace(RecIN, "-E1-", "-E4-")
                    RecIN = Replace(RecIN, "-F1-", "-F4-")
                    RecIN = Replace(RecIN, "-G1-", "-G4-")
                    RecIN = Replace(RecIN, "-H1-", "-H4-")
                    RecIN = Replace(RecIN, "-J1-", "-J4-")
                    RecIN = Replace(RecIN, "-M1-", "-M4-")
                    RecIN = Replace(RecIN, "-N1-", "-N4-")
                    RecIN = Replace(RecIN, "-O1-", "-O4-")
                    RecIN = Replace(RecIN, "-P1-", "-P4-")
                    ' Only when `wpurge` is not "0" is a "-0,W" group renumbered to "-5,W".
                    If wpurge = "0" Then
                    Else
                        If RecIN.Contains("-0,W") Then
                            RecIN = RecIN.Replace("-0,W", "-5,W")
                        End If
                    End If

            End Select
        End If

        MyVal = RecIN



        ' An empty rewritten code, for example from an empty company name under `fabid` 225, is
        ' reported as "/ERRORE".
        If MyVal = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If


        Return MyVal

    End Function

    ''' <summary>
    ''' Rewrites the side token ("SL"/"SR") of a dash-separated code and the letter just before it,
    ''' based on the two air directions read from `O`, the attachment side, the bypass mode and
    ''' `byopst`. It then may cut the code at "-C-" when `ptul` is over 2500.
    ''' </summary>
    Private Function CorreggiSiglaERI(ByVal sSisla As String, ByVal LatoAttacchi As String, ByVal dByPassAttivo As Integer, ByVal dAirDirection As Integer) As String
        Dim iDirEsOrigine As Integer = O.ExecuteString("{MI:SEAIRDIR;1}")
        Dim iDirEsContropart As Integer = O.ExecuteString("{MI:SEAIRDIR;2}")
        Dim bParLat As Boolean = False
        If iDirEsOrigine = iDirEsContropart Then
            If O.GetValue("CO.CAD.pos1") = "1" Or O.GetValue("CO.CAD.pos1") = "4" Then
                bParLat = True 'I = 4
            End If
        End If
        ' As a result, `bParLat` is true when `pos1` is "1", or when `pos1` is "4" and both air
        ' directions match.
        If O.GetValue("CO.CAD.pos1") = "1" Then bParLat = True 'I = 4
        CorreggiSiglaERI = sSisla
        Dim NumC As Integer = -1
        ' The side rewrite only runs for bypass modes 1 and 3 and only on codes that contain a
        ' dash. All other codes go straight to the `ptul` check.
        If dByPassAttivo = 1 Or dByPassAttivo = 3 Then
            If sSisla.Contains("-") Then

                Dim arrC() As String = Split(sSisla, "-")
                If arrC.Count > 0 Then
                    For y = 0 To arrC.Count - 1
                        ' Only the first "SL"/"SR" segment is changed, because the loop exits
                        ' after it. With matching directions, the side comes from direction and
                        ' `bParLat` and is then flipped when `LatoAttacchi` is not 1. Otherwise it
                        ' follows `LatoAttacchi` alone.
                        If arrC(y) = "SL" Or arrC(y) = "SR" Then
                            If iDirEsOrigine = iDirEsContropart Then
                                If iDirEsOrigine = "1" Then
                                    If bParLat Then
                                        arrC(y) = "SL"
                                    Else
                                        arrC(y) = "SR"
                                    End If
                                ElseIf iDirEsContropart = "2" Then
                                    If bParLat Then
                                        arrC(y) = "SR"
                                    Else
                                        arrC(y) = "SL"
                                    End If
                                End If

                                If LatoAttacchi <> 1 Then
                                    If arrC(y) = "SR" Then
                                        arrC(y) = "SL"
                                    ElseIf arrC(y) = "SL" Then
                                        arrC(y) = "SR"
                                    End If
                                End If
                            Else
                                If LatoAttacchi = 1 Then
                                    arrC(y) = "SR"
                                Else
                                    arrC(y) = "SL"
                                End If
                            End If
                            NumC = y
                            Exit For
                        End If
                    Next
                    ' The letter before the side token is rewritten only when such a segment
                    ' exists, because `NumC` 0 means the token is first. Example: "K-X-SR" with
                    ' different directions, `dAirDirection` 1 and `byopst` 0 becomes "K-B-SR".
                    If NumC > 0 Then
                        Dim byopst As Integer = O.GetValue("CO.INP.byopst")
                        If iDirEsOrigine = iDirEsContropart Then
                            If bParLat Then
                                If byopst = 0 Then arrC(NumC - 1) = "A"
                                If byopst = 1 Then arrC(NumC - 1) = "B"
                            Else
                                If byopst = 0 Then arrC(NumC - 1) = "B"
                                If byopst = 1 Then arrC(NumC - 1) = "A"
                            End If
                            ' With direction 2, any value other than "A" becomes "A", including a
                            ' letter left unchanged because `byopst` was neither 0 nor 1.
                            If dAirDirection = 2 Then
                                If arrC(NumC - 1) = "A" Then
                                    arrC(NumC - 1) = "B"
                                Else
                                    arrC(NumC - 1) = "A"
                                End If
                            End If
                        Else

                            If dAirDirection = 1 Then
                                If byopst = 0 Then arrC(NumC - 1) = "B" ' ByPassSeAttivo
                                If byopst = 1 Then arrC(NumC - 1) = "A" ' ByPassSeAttivo
                            ElseIf dAirDirection = 2 Then
                                If byopst = 0 Then arrC(NumC - 1) = "A" ' ByPassSeAttivo
                                If byopst = 1 Then arrC(NumC - 1) = "B" ' ByPassSeAttivo
                            End If

                        End If
                        ' Re-joining adds a trailing dash that `Trim("-"c)` then removes. This
                        ' also strips any dashes that were at either end of the input.
                        sSisla = ""
                        For i = 0 To arrC.Count - 1
                            sSisla = sSisla + arrC(i) + "-"
                        Next
                        sSisla = sSisla.Trim("-"c)
                    End If
                End If
            End If
        End If

        Dim PtUL As Double = O.GetValue("CO.OUT.ptul")
        If PtUL > 2500 Then 'controllo contrale
            If sSisla.Contains("-C-") Then
                ' Keeps everything up to and including "-C-" and appends "CM". Example:
                ' "AB-C-SL-9" has "-C-" at index 2, so `Remove(5)` leaves "AB-C-" and the result
                ' is "AB-C-CM".
                Dim posC_ As Integer = sSisla.IndexOf("-C-") + 3
                sSisla = sSisla.Remove(posC_)
                sSisla = sSisla + "CM"
            End If
        End If

        CorreggiSiglaERI = sSisla

    End Function

    ''' <summary>
    ''' Returns the trimmed `oArg(1)`, or "0" when it is Nothing or blank. Only a failure while
    ''' reading or trimming gives "" and "/ERRORE".
    ''' </summary>
    Public Function FA_IsNUll(ByVal oArg)
        Dim Rval As String
        Try
            Rval = ""
            Rval = oArg(1)
            If Rval Is Nothing Then
                Rval = "0"
            Else
                If Rval.Trim.Length > 0 Then
                    Rval = Rval.Trim
                Else
                    Rval = "0"
                End If
            End If

        Catch ex As Exception
            Rval = ""
        End Try
        If Rval = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
        Return Rval

    End Function

    ''' <summary>
    ''' Maps "CO.OUT.ptuk" to a factor by upper bounds that include the limit: up to 750 gives 1, up
    ''' to 1100 gives 1.15 (for example 900), and up to 9999 gives 1.5. Larger values give
    ''' 999999999. "/OK" is always set.
    ''' </summary>
    Public Function FA_PercIncRec(ByVal oArg)

        Dim retVal As Object
        Dim ptukid As Double = O.GetValue("CO.OUT.ptuk")

        If ptukid <= 750 Then
            retVal = 1
        ElseIf ptukid <= 1100 Then
            retVal = 1.15
        ElseIf ptukid <= 9999 Then
            retVal = 1.5
        Else
            retVal = 999999999
        End If

        oArg.Command = "/OK"
        Return retVal
    End Function


End Class
