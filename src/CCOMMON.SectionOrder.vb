' Macro functions on CCOMMON that read configuration values through O.GetValue with dotted keys
' built from ids, and return a derived value. Each one takes its inputs from oArg.Item starting at
' index 1 and reports status by setting oArg.Command. The counting functions walk the
' comma-separated UN.SE list and the child lists stored under each entry, in order. They return
' the 1-based rank of the item named by O.GETACTID among the items whose classkz matches. The
' other functions either locate the first PTD/PTDF and VF/VR sections to decide an orientation, or
' reformat fields of a semicolon list into comma-decimal lines.
Imports airCalcMacroWrapper
Imports DrakeUI.Framework
Imports SaaUI

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Builds a CRLF-joined text from one semicolon-separated debug value, keeping the part after
    ''' "=" of selected fields with "." turned into ",". Modes 1 and 3 take the even fields 2..20,
    ''' and modes 2 and 4 take odd fields. For example, a field "k=12.5" yields the line "12,5".
    ''' </summary>
    Function FA_Split_EURO(oArg)
        Dim SP_EU As String = String.Empty
        Dim sTmp As String = String.Empty
        Dim aArg() As String = {}
        ' The mode is compared as a string, so a numeric 1 passed in must still render as "1"; any
        ' other mode returns an empty string.
        Dim sMod As String = oArg.Item(1)
        Try
            Select Case sMod
                Case "1" 'Station EST
                    sTmp = O.GetValue("GD.NRG.dbg")
                    ' An empty or blank source value leaves SP_EU empty rather than failing on the
                    ' field indexes below.
                    If sTmp.Trim.Length = 0 Then Exit Select
                    aArg = StringEx.Split(sTmp, ";", False)
                    ' Each field is split on "=" and element 1 is taken, so a field without "=" or
                    ' a list shorter than 21 entries throws and ends the build early.
                    SP_EU = SP_EU & StringEx.Split(aArg(2), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(4), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(6), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(8), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(10), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(12), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(14), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(16), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(18), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(20), "=", False)(1).Replace(".", ",") & vbCrLf
                Case "2" 'Station OUT
                    sTmp = O.GetValue("GD.NRG.dbg")
                    If sTmp.Trim.Length = 0 Then Exit Select
                    aArg = StringEx.Split(sTmp, ";", False)
                    ' The OUT modes read the odd-numbered fields, which sit beside the even ones
                    ' used by the EST modes.
                    SP_EU = SP_EU & StringEx.Split(aArg(3), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(5), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(7), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(9), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(11), "=", False)(1).Replace(".", ",") & vbCrLf
                    ' An empty line stands in for field 13, so field 15 still lands on the seventh
                    ' output line.
                    SP_EU = SP_EU & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(15), "=", False)(1).Replace(".", ",") & vbCrLf
                Case "3" 'SMD EST
                    sTmp = O.GetValue("GD.NRG.SMD.dbg")
                    If sTmp.Trim.Length = 0 Then Exit Select
                    aArg = StringEx.Split(sTmp, ";", False)
                    SP_EU = SP_EU & StringEx.Split(aArg(2), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(4), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(6), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(8), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(10), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(12), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(14), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(16), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(18), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(20), "=", False)(1).Replace(".", ",") & vbCrLf
                Case "4" 'SMD OUT
                    sTmp = O.GetValue("GD.NRG.SMD.dbg")
                    If sTmp.Trim.Length = 0 Then Exit Select
                    aArg = StringEx.Split(sTmp, ";", False)
                    SP_EU = SP_EU & StringEx.Split(aArg(3), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(5), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(7), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(9), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(11), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & vbCrLf
                    SP_EU = SP_EU & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(17), "=", False)(1).Replace(".", ",") & vbCrLf
                    SP_EU = SP_EU & StringEx.Split(aArg(19), "=", False)(1).Replace(".", ",") & vbCrLf
                Case Else
                    SP_EU = ""
            End Select
        Catch ex As Exception
        End Try
        ' Exceptions are swallowed, so a malformed list returns the lines built up to the failing
        ' field and the caller cannot tell it was cut short.
        Return SP_EU
    End Function

    ''' <summary>
    ''' Returns the rank of the active SE, CO or SC among the entries whose classkz appears in the
    ''' class string. It returns 0 when the active entry is not reached through a match.
    ''' </summary>
    Function FA_SECOUNT(ByVal oArg)
        Dim out As Object
        Dim iCnt As Integer = 0
        Dim sFun As String = String.Empty
        Dim sClassFun As String = String.Empty
        Dim sClass As String = String.Empty
        Dim iClassCnt As Integer = 0
        Dim sUn As String = String.Empty
        Dim aUn() As String
        Dim iUn As Integer = 0
        Dim sStg As String = String.Empty
        Dim aStg() As String

        Dim iStg As Integer = 0
        Dim sCmp As String = String.Empty
        Dim aCmp() As String
        Dim iCmp As Integer = 0
        Dim sOp As String = String.Empty
        Dim aOp() As String
        Dim iOp As Integer = 0
        Dim sSc As String = String.Empty
        Dim iSc As Integer = 0

        Dim bProm As Boolean = False
        Dim sProm As String = String.Empty
        Dim iAirtyp As Integer = 0
        Dim ioOnly As Object = oArg.Item(1)
        Dim oFun As Object = oArg.Item(2)
        Dim oClass As Object = oArg.Item(3)
        ' Item(1) chooses the level to count and Item(2) is the class string searched with
        ' IndexOf. Item(3) is only used for the PROM test and the JS airtyp test.
        sFun = ioOnly.ToString
        sClassFun = oFun.ToString

        Select Case sFun
            Case "SE"
                sUn = O.GetValue("UN.SE")
                aUn = Split(sUn, ",")
                iUn = UBound(aUn)
                For i = 0 To iUn
                    sClass = O.GetValue("SE" & aUn(i) & ".OUT.classkz")
                    ' This is a substring test, so "PTDF" in the class string also matches a
                    ' classkz of "PTD". An empty classkz always counts, because IndexOf of an
                    ' empty string returns 0.
                    If sClassFun.IndexOf(sClass) >= 0 Then
                        iClassCnt = iClassCnt + 1
                        ' Compares the 1-based position in UN.SE, not the SE id itself, with the
                        ' active id. With UN.SE "4,7" and active 2, the entry for SE7 is the one
                        ' ranked.
                        If (i + 1) = O.GETACTID("SE") Then
                            iCnt = iClassCnt
                            Exit For
                        End If
                    End If
                Next
            Case "CO"
                sUn = O.GetValue("UN.SE")
                aUn = Split(sUn, ",")
                iUn = UBound(aUn)
                For i = 0 To iUn
                    sStg = O.GetValue("SE" & aUn(i) & ".CO")
                    aStg = Split(sStg, ",")
                    iStg = UBound(aStg)
                    ' Split of an empty string gives one empty element, so this skip keeps a
                    ' section with no CO list from looking up "CO.OUT.classkz".
                    If sStg = "" Then Continue For
                    For k = 0 To iStg
                        bProm = False
                        sClass = O.GetValue("CO" & aStg(k) & ".OUT.classkz")
                        ' With class "PROM", a CK1 or CK2 entry whose MOD2.active is "1" counts
                        ' even if its classkz is missing from the class string. bProm is reset per
                        ' entry so the flag does not carry over.
                        If oClass = "PROM" Then
                            If sClass = "CK1" Or sClass = "CK2" Then
                                sProm = O.GetValue("CO" & aStg(k) & ".INP.MOD2.active")
                                If sProm = "1" Then
                                    bProm = True
                                End If

                            End If
                        End If
                        If sClassFun.IndexOf(sClass) >= 0 Or bProm = True Then
                            iClassCnt = iClassCnt + 1
                            If aStg(k) = O.GETACTID("CO") Then
                                iCnt = iClassCnt
                                ' Exit For leaves only the inner loop, and the outer loop keeps
                                ' scanning. iCnt changes again only if the active id appears under
                                ' another section.
                                Exit For
                            End If
                        End If
                    Next
                Next
            Case "JS"
                sUn = O.GetValue("UN.SE")
                aUn = Split(sUn, ",")
                iUn = UBound(aUn)
                For i = 0 To iUn
                    sCmp = O.GetValue("SE" & aUn(i) & ".OP")
                    aCmp = Split(sCmp, ",")
                    iCmp = UBound(aCmp)
                    If sCmp = "" Then Continue For
                    For k = 0 To iCmp
                        sOp = O.GetValue("OP" & aCmp(k) & ".SC")
                        aOp = Split(sOp, ",")
                        iOp = UBound(aOp)
                        ' airtyp is converted to Integer on assignment, so a non-numeric value
                        ' throws and this function has no Try to catch it.
                        iAirtyp = O.GetValue("OP" & aCmp(k) & ".OUT.airtyp")
                        If sOp = "" Then Continue For
                        For j = 0 To iOp
                            sClass = O.GetValue("SC" & aOp(j) & ".OUT.classkz")
                            ' An SC counts only when its class matches and its parent OP's airtyp
                            ' equals Item(3), compared late-bound.
                            If sClassFun.IndexOf(sClass) >= 0 And iAirtyp = oClass Then
                                iClassCnt = iClassCnt + 1
                                If aOp(j) = O.GETACTID("SC") Then
                                    iCnt = iClassCnt
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                Next
        End Select

        ' The rank is an Integer, so 0 is returned when nothing matched or the active entry was
        ' not found.
        out = iCnt
        If out.ToString = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
        Return out
    End Function

    ''' <summary>
    ''' Works like FA_SECOUNT but can count across two section lists, and it handles PROM entries
    ''' differently.
    ''' </summary>
    Function FA_SECOUNTABS(ByVal oArg)
        Dim out As Object
        Dim iCnt As Integer = 0
        Dim sFun As String = String.Empty
        Dim sClassFun As String = String.Empty
        Dim sClass As String = String.Empty
        Dim iClassCnt As Integer = 0
        Dim sUn As String = String.Empty
        Dim aUn() As String
        Dim iUn As Integer = 0
        Dim sStg As String = String.Empty
        Dim aStg() As String

        Dim iStg As Integer = 0
        Dim sCmp As String = String.Empty
        Dim aCmp() As String
        Dim iCmp As Integer = 0
        Dim sOp As String = String.Empty
        Dim aOp() As String
        Dim iOp As Integer = 0
        Dim sSc As String = String.Empty
        Dim iSc As Integer = 0
        Dim sTmp As String = String.Empty
        Dim bDue As Boolean = False
        Dim sProm As String = String.Empty
        Dim iAirtyp As Integer = 0
        Dim ioOnly As Object = oArg.Item(1)
        Dim oFun As Object = oArg.Item(2)
        Dim oClass As Object = oArg.Item(3)
        sFun = ioOnly.ToString
        sClassFun = oFun.ToString

        sTmp = O.GetValue("UN2.SE")
        ' Any UN2.SE other than "?", including a blank value, switches all three branches to the
        ' combined UN1.SE + UN2.SE list.
        If sTmp.Trim <> "?" Then bDue = True

        Select Case sFun
            Case "SE"
                sUn = O.GetValue("UN.SE")
                If bDue Then
                    ' The combined list keeps UN1 entries first, so in the SE branch positions in
                    ' UN2 continue after UN1. With UN1 "1,2" and UN2 "3", the SE at position 3 is
                    ' SE3.
                    sUn = O.GetValue("UN1.SE") & "," & O.GetValue("UN2.SE")
                End If

                aUn = Split(sUn, ",")
                iUn = UBound(aUn)
                For i = 0 To iUn
                    sClass = O.GetValue("SE" & aUn(i) & ".OUT.classkz")
                    If sClassFun.IndexOf(sClass) >= 0 Then
                        iClassCnt = iClassCnt + 1
                        If (i + 1) = O.GETACTID("SE") Then
                            iCnt = iClassCnt
                            Exit For
                        End If
                    End If
                Next
            Case "CO"
                sUn = O.GetValue("UN.SE")
                If bDue Then
                    sUn = O.GetValue("UN1.SE") & "," & O.GetValue("UN2.SE")
                End If

                aUn = Split(sUn, ",")
                iUn = UBound(aUn)
                For i = 0 To iUn
                    sStg = O.GetValue("SE" & aUn(i) & ".CO")
                    aStg = Split(sStg, ",")
                    iStg = UBound(aStg)
                    If sStg = "" Then Continue For
                    For k = 0 To iStg
                        sClass = O.GetValue("CO" & aStg(k) & ".OUT.classkz")
                        ' For a CK1 or CK2 entry with a non-empty mod2.tle, this adds one to the
                        ' count on its own. If the classkz also matches below, the same entry adds
                        ' one more. For example, class string "CK1" with mod2.tle set moves the
                        ' count up by 2.
                        If oClass = "PROM" Then
                            If sClass = "CK1" Or sClass = "CK2" Then
                                sProm = O.GetValue("CO" & aStg(k) & ".mod2.tle")
                                If sProm <> "" Then
                                    iClassCnt = iClassCnt + 1
                                End If
                            End If
                        End If

                        ' The active-id check sits only inside the class match, so a PROM entry
                        ' counted only through mod2.tle can shift later ranks but never receives a
                        ' rank itself.
                        If sClassFun.IndexOf(sClass) >= 0 Then
                            iClassCnt = iClassCnt + 1
                            If aStg(k) = O.GETACTID("CO") Then
                                iCnt = iClassCnt
                                Exit For
                            End If
                        End If
                    Next
                Next
            Case "JS"
                sUn = O.GetValue("UN.SE")
                If bDue Then
                    sUn = O.GetValue("UN1.SE") & "," & O.GetValue("UN2.SE")
                End If
                aUn = Split(sUn, ",")
                iUn = UBound(aUn)
                For i = 0 To iUn
                    sCmp = O.GetValue("SE" & aUn(i) & ".OP")
                    aCmp = Split(sCmp, ",")
                    iCmp = UBound(aCmp)
                    If sCmp = "" Then Continue For
                    For k = 0 To iCmp
                        sOp = O.GetValue("OP" & aCmp(k) & ".SC")
                        aOp = Split(sOp, ",")
                        iOp = UBound(aOp)
                        iAirtyp = O.GetValue("OP" & aCmp(k) & ".OUT.airtyp")
                        If sOp = "" Then Continue For
                        For j = 0 To iOp
                            sClass = O.GetValue("SC" & aOp(j) & ".OUT.classkz")
                            ' As in FA_SECOUNT, an SC counts only if its OP's airtyp equals
                            ' Item(3).
                            If sClassFun.IndexOf(sClass) >= 0 And iAirtyp = oClass Then
                                iClassCnt = iClassCnt + 1
                                If aOp(j) = O.GETACTID("SC") Then
                                    iCnt = iClassCnt
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                Next
        End Select

        out = iCnt
        If out.ToString = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
        Return out
    End Function

    ''' <summary>
    ''' Returns 1 when the active SE lies outside the stretch between the first PTD/PTDF section and
    ''' the first VF/VR section, or on the PTD end of it. Otherwise it returns 0.
    ''' </summary>
    Function FA_PrimaRec(oArg)
        Dim DIS As Object
        Dim iCnt As Integer = 0
        Dim sClass As String = String.Empty
        Dim iPTD As Integer = -1
        Dim iVF As Integer = -1
        Dim sActID As String = String.Empty
        Dim iSec As Integer = 0
        Try
            Dim sUn As String = O.GetValue("UN.SE")
            Dim aUn() As String = Split(sUn, ",")
            Dim iUn As Integer = UBound(aUn)
            Dim i As Integer
            For i = 0 To iUn
                sClass = O.GetValue("SE" & aUn(i) & ".OUT.classkz").ToString.Trim
                ' Only the first PTD or PTDF and the first VF or VR in list order matter; later
                ' ones are ignored.
                If sClass = "PTD" Or sClass = "PTDF" Then
                    iPTD = i
                    Exit For
                End If
            Next
            For i = 0 To iUn
                sClass = O.GetValue("SE" & aUn(i) & ".OUT.classkz").ToString.Trim
                If sClass = "VF" Or sClass = "VR" Then
                    iVF = i
                    Exit For
                End If
            Next
            If iPTD >= 0 And iVF >= 0 Then
                sActID = O.GETACTID("SE")
                ' The active id is looked up by string in UN.SE, and FindIndex returns -1 when it
                ' is absent.
                iSec = Array.FindIndex(aUn, Function(s) s = sActID)
                ' VF comes before PTD here. With VF at 1 and PTD at 3, positions 0, 3 and 4 give
                ' 1, and positions 1 and 2 give 0. An absent id (-1) also gives 1.
                If iVF < iPTD Then
                    If iSec >= iPTD Then iCnt = 1
                    If iSec < iVF Then iCnt = 1
                Else
                    ' PTD comes before VF here. With PTD at 1 and VF at 3, positions 0, 1 and 4
                    ' give 1, and positions 2 and 3 give 0.
                    If iSec <= iPTD Then iCnt = 1
                    If iSec > iVF Then iCnt = 1
                End If
            End If
            ' When either section type is missing, the order test cannot apply, and the result is
            ' 1.
            If iPTD = -1 Or iVF = -1 Then iCnt = 1
        Catch ex As Exception
            ' Any failure reading the values or lists yields 0, the same as "inside the stretch".
            iCnt = 0
        End Try

        DIS = iCnt
        If DIS.ToString = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
        Return DIS
    End Function

    ''' <summary>
    ''' Wraps Item(1) in an orientation code from the order of the first VF/VR and first PTD/PTDF
    ''' sections. With Item(1) = 2, VF at 0 and PTD at 3 give "V2R", and the reverse order gives
    ''' "R2V".
    ''' </summary>
    Function FA_SeqByEsterno(oArg)
        Dim iSeq As Object = oArg.Item(1)
        Dim DIS As String = String.Empty
        Dim sClass As String = String.Empty
        Dim iPTD As Integer = -1
        Dim iVF As Integer = -1
        Dim sActID As String = String.Empty
        Dim iSec As Integer = 0
        Try
            Dim sUn As String = O.GetValue("UN.SE")
            Dim aUn() As String = Split(sUn, ",")
            Dim iUn As Integer = UBound(aUn)
            Dim i As Integer
            For i = 0 To iUn
                sClass = O.GetValue("SE" & aUn(i) & ".OUT.classkz").ToString.Trim
                If sClass = "PTD" Or sClass = "PTDF" Then
                    iPTD = i
                    Exit For
                End If
            Next
            For i = 0 To iUn
                sClass = O.GetValue("SE" & aUn(i) & ".OUT.classkz").ToString.Trim
                If sClass = "VF" Or sClass = "VR" Then
                    iVF = i
                    Exit For
                End If
            Next
            ' If either section type is missing, DIS stays empty and the caller gets "/ERRORE".
            If iPTD >= 0 And iVF >= 0 Then
                sActID = O.GETACTID("SE")
                iSec = Array.FindIndex(aUn, Function(s) s = sActID)
                If iVF < iPTD Then
                    DIS = "V" & iSeq & "R"
                Else
                    DIS = "R" & iSeq & "V"
                End If
            End If
        Catch ex As Exception
            ' Errors also give an empty result and the "/ERRORE" command.
            DIS = ""
        End Try

        If DIS.ToString = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
        Return DIS
    End Function

    ''' <summary>
    ''' Returns a fixed image path and "/OK" whatever arguments are passed.
    ''' </summary>
    Function FA_PEI(oArg)
        Dim sPath As String
        sPath = "C:\configurator\aircalc2\DAT10041\LTEXT\ITA\PEI\C6.jpg"
        oArg.Command = "/OK"
        Return sPath
    End Function

End Class
