' Provides host-callable functions on CCOMMON that take strings from O.GetValue, O.ExecuteString
' and O.Lookup, test them, and return small results such as 0/1, True/False or a single text
' field. The MSR functions share one parsing pattern: the GD.MSR.parts or GD.MSR.opts string is
' split into records on "§" and each record into fields on "|". Records are scanned from index 1,
' and the first match ends the scan. Most of these functions set oArg.Command to "/OK" before
' returning, while the library and structure hooks only return an empty string. The remaining
' functions check user level, the HDR.SLC.slcid value, a modification date, power data or a
' database query.
Imports DrakeUI.Framework

Partial Class CCOMMON
    ''' <summary>
    ''' Returns 1 when the current row's record begins a new group in the list, and 0 otherwise. It
    ''' also returns 0 when the Ref field does not start with "SE" or the list is empty. Mode "O"
    ''' matches Srt against field 1 of each record in GD.MSR.opts and uses field 2 as the group.
    ''' Mode "P" matches ID against field 0 of each record in GD.MSR.parts and uses field 1 as the
    ''' group. Both results set oArg.Command to "/OK".
    ''' </summary>
    Function FA_MSR_PrimoSE(ByVal oArg) As Object
        Dim TFa As String = oArg.Item(1)
        Dim blnPrimo = False
        Dim arp1() As String = Nothing
        Dim arp2() As String = Nothing
        Dim arp() As String = Nothing
        Dim pID As String = Nothing
        Dim pRefCompID As String = Nothing
        Select Case TFa
            Case "O"
                pID = O.ExecuteString("{MI:GetRsField;Srt;NONE}")
                pRefCompID = O.ExecuteString("{MI:GetRsField;Ref;NONE}")
                Dim sValues As String = O.GetValue("GD.MSR.opts")
                Dim ubs As Integer = 0
                Dim i As Integer = 1
                If sValues.Length > 0 And pRefCompID.StartsWith("SE") Then
                    arp1 = StringEx.Split(sValues, "§", False)
                    ubs = UBound(arp1)
                    For i = 1 To ubs
                        arp2 = StringEx.Split(arp1(i), "|", False)
                        If arp2(1).Trim = pID Then
                            ' The first record counts as a group start without a comparison,
                            ' because there is no record i-1 to read. Example: if records 1..3
                            ' have group fields g1, g1, g2, an id in record 3 returns 1 (g2
                            ' differs from g1), while an id in record 2 returns 0.
                            If i = 1 Then
                                blnPrimo = True
                                Exit For
                            Else
                                arp = StringEx.Split(arp1(i - 1), "|", False)
                                ' Only the previous record's group is compared, so a group that
                                ' appears again after a different one counts as a new start.
                                If arp2(2).Trim <> arp(2).Trim Then
                                    blnPrimo = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next i
                End If
            Case "P"
                pID = O.ExecuteString("{MI:GetRsField;ID;NONE}")
                pRefCompID = O.ExecuteString("{MI:GetRsField;Ref;NONE}")
                Dim sValues As String = O.GetValue("GD.MSR.parts")
                Dim ubs As Integer = 0
                Dim i As Integer = 1
                If sValues.Length > 0 And pRefCompID.StartsWith("SE") Then
                    arp1 = StringEx.Split(sValues, "§", False)
                    ubs = UBound(arp1)
                    For i = 1 To ubs
                        arp2 = StringEx.Split(arp1(i), "|", False)
                        If arp2(0).Trim = pID Then
                            If i = 1 Then
                                blnPrimo = True
                                Exit For
                            Else
                                arp = StringEx.Split(arp1(i - 1), "|", False)
                                If arp2(1).Trim <> arp(1).Trim Then
                                    blnPrimo = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next i
                End If
        End Select

        If blnPrimo Then
            FA_MSR_PrimoSE = 1
            oArg.Command = "/OK"
        Else
            FA_MSR_PrimoSE = 0
            oArg.Command = "/OK"
        End If
    End Function

    ''' <summary>
    ''' Returns trimmed field 4 of the first GD.MSR.parts record whose field 4 contains "MsrVer".
    ''' The match is case-sensitive. If no record matches or the list is empty, it returns an empty
    ''' string.
    ''' </summary>
    Function FA_MSR_CercaVer(ByVal oArg) As Object
        Dim pFind As String = String.Empty
        Dim sValues As String = O.GetValue("GD.MSR.parts")
        Dim arp1() As String = Nothing
        Dim arp2() As String = Nothing
        Dim pStr As String = Nothing
        Dim py As String = Nothing
        Dim ubs As Integer = 0
        Dim i As Integer = 1
        If sValues.Length > 0 Then
            arp1 = StringEx.Split(sValues, "§", False)
            ubs = UBound(arp1)
            For i = 1 To ubs
                arp2 = StringEx.Split(arp1(i), "|", False)
                py = arp2(4).Trim
                If py.Contains("MsrVer") Then
                    pFind = py
                    Exit For
                End If
            Next i
        End If
        FA_MSR_CercaVer = pFind
        oArg.Command = "/OK"
    End Function

    ''' <summary>
    ''' Finds the first GD.MSR.parts record whose trimmed field 29 is exactly "4" and stops there,
    ''' so any later records with "4" are ignored. Mode "A" returns trimmed field 4, and any other
    ''' mode returns trimmed field 5. With no such record, the result is an empty string.
    ''' </summary>
    Function FA_MSR_PEI(ByVal oArg) As Object
        Dim TFa As String = oArg.Item(1)
        Dim pFdesc As String = String.Empty
        Dim arp1() As String = Nothing
        Dim arp2() As String = Nothing
        Dim pStr() As String = Nothing
        Dim py As String = Nothing
        Dim pStr2 As String = Nothing
        Dim sValues As String = O.GetValue("GD.MSR.parts")
        Dim ubs As Integer = 0
        Dim i As Integer = 1
        If sValues.Length > 0 Then
            arp1 = StringEx.Split(sValues, "§", False)
            ubs = UBound(arp1)
            For i = 1 To ubs
                arp2 = StringEx.Split(arp1(i), "|", False)
                If arp2(29).Trim = "4" Then
                    pStr2 = arp2(5).Trim
                    py = arp2(4).Trim
                    Select Case TFa
                        Case "A"
                            ' Since py is already trimmed, an all-blank field 4 yields an empty
                            ' string in the same way as an empty one.
                            If py.Trim.Length > 0 Then
                                pFdesc = py
                            Else
                                pFdesc = String.Empty
                            End If
                        Case Else
                            pFdesc = pStr2
                    End Select
                    Exit For
                End If
            Next i
        End If
        FA_MSR_PEI = pFdesc
        oArg.Command = "/OK"
    End Function


    ''' <summary>
    ''' Returns 1 when field iPos of any GD.MSR.parts record contains TFa, and 0 otherwise. iPos is
    ''' a string that is converted implicitly when used as an index, so a non-numeric or
    ''' out-of-range position raises an error. That error is swallowed and the result is 0. An empty
    ''' TFa matches the first record, because Contains("") is always true.
    ''' </summary>
    Function FA_MSR_CercaP(ByVal oArg) As Object
        Dim TFa As String = oArg.Item(1)
        Dim iPos As String = oArg.Item(2)
        Dim pFind As Integer = 0
        Dim sValues As String = O.GetValue("GD.MSR.parts")
        Dim arp1() As String = Nothing
        Dim arp2() As String = Nothing
        Dim pStr As String = Nothing
        Dim py As String = Nothing
        Dim ubs As Integer = 0
        Dim i As Integer = 1
        Try
            If sValues.Length > 0 Then
                arp1 = StringEx.Split(sValues, "§", False)
                ubs = UBound(arp1)
                For i = 1 To ubs
                    arp2 = StringEx.Split(arp1(i), "|", False)
                    py = arp2(iPos).Trim
                    If py.Contains(TFa) Then
                        pFind = 1
                        Exit For
                    End If
                Next i
            End If
        Catch ex As Exception
        End Try
        FA_MSR_CercaP = pFind
        oArg.Command = "/OK"
    End Function

    ''' <summary>
    ''' Works like FA_MSR_CercaP on GD.MSR.opts, but a record also needs field 4 equal to 1. Because
    ''' "And" does not short-circuit, field 4 is converted to a number for every scanned record. The
    ''' first record whose field 4 is non-numeric throws, and the Catch then returns 0 even if a
    ''' later record would have matched.
    ''' </summary>
    Function FA_MSR_CercaO(ByVal oArg) As Object
        Dim TFa As String = oArg.Item(1)
        Dim iPos As String = oArg.Item(2)
        Dim pFind As Integer = 0
        Dim sValues As String = O.GetValue("GD.MSR.opts")
        Dim arp1() As String = Nothing
        Dim arp2() As String = Nothing
        Dim pStr As String = Nothing
        Dim py As String = Nothing
        Dim ubs As Integer = 0
        Dim i As Integer = 1
        Dim n = 0
        Try
            If sValues.Length > 0 Then
                arp1 = StringEx.Split(sValues, "§", False)
                ubs = UBound(arp1)
                For i = 1 To ubs
                    arp2 = StringEx.Split(arp1(i), "|", False)
                    py = arp2(iPos).Trim
                    If py.Contains(TFa) And arp2(4) = 1 Then
                        pFind = 1
                        Exit For
                    End If
                Next i
            End If
        Catch ex As Exception
        End Try
        FA_MSR_CercaO = pFind
        oArg.Command = "/OK"
    End Function

    ''' <summary>
    ''' Returns an empty string in every case and does not set oArg.Command. It reads oArg.Item(1),
    ''' so a missing item raises an error to the caller. The hooks that follow have the same shape.
    ''' </summary>
    Function Lib_BeforeLoadLibACD(ByVal oArg) As String
        Dim pBCfg As String = O.GetValue("GD.SER.BCfg")
        Dim pCfg As String = O.GetValue("GD.SER.Config")
        Dim TFa As String = oArg.Item(1)
        Lib_BeforeLoadLibACD = ""

    End Function

    Function Lib_AfterLoadLibACD(ByVal oArg) As String
        Dim pBCfg As String = O.GetValue("GD.SER.BCfg")
        Dim pCfg As String = O.GetValue("GD.SER.Config")
        Dim TFa As String = oArg.Item(1)
        Lib_AfterLoadLibACD = ""

    End Function

    Function Lib_AfterLoadLibACDCalc(ByVal oArg) As String
        Dim pBCfg As String = O.GetValue("GD.SER.BCfg")
        Dim pCfg As String = O.GetValue("GD.SER.Config")
        Dim TFa As String = oArg.Item(1)
        Lib_AfterLoadLibACDCalc = ""

    End Function

    Function CADFromLibConfirmConfig(ByVal oArg) As String
        Dim pBCfg As String = O.GetValue("GD.SER.BCfg")
        Dim pCfg As String = O.GetValue("GD.SER.Config")
        Dim TFa As String = oArg.Item(1)
        CADFromLibConfirmConfig = ""


    End Function

    Function CADFromLibBeforeCreateStructure(ByVal oArg) As String
        Dim pBCfg As String = O.GetValue("GD.SER.BCfg")
        Dim pCfg As String = O.GetValue("GD.SER.Config")
        Dim TFa As String = oArg.Item(1)
        CADFromLibBeforeCreateStructure = ""


    End Function

    Function CADFromLibAfterCreateStructure(ByVal oArg) As String
        Dim pBCfg As String = O.GetValue("GD.SER.BCfg")
        Dim pCfg As String = O.GetValue("GD.SER.Config")
        Dim TFa As String = oArg.Item(1)
        CADFromLibAfterCreateStructure = ""


    End Function

    Function FastLUConfirmConfig(ByVal oArg) As String
        Dim pBCfg As String = O.GetValue("GD.SER.BCfg")
        Dim pCfg As String = O.GetValue("GD.SER.Config")
        Dim TFa As String = oArg.Item(1)
        FastLUConfirmConfig = ""

    End Function

    ''' <summary>
    ''' Unlike the hooks above, this one and the next do not read oArg.Item(1), so they cannot raise
    ''' an error over a missing argument.
    ''' </summary>
    Function FastLUBeforeCreateStructure(ByVal oArg) As String
        FastLUBeforeCreateStructure = ""
    End Function

    Function FastLUAfterCreateStructure(ByVal oArg) As String
        FastLUAfterCreateStructure = ""
    End Function

    ''' <summary>
    ''' Writes a "StartUp" entry through AC_LOG_WriteCloudLog with the current time as both
    ''' timestamps, then reports "OK".
    ''' </summary>
    Function OnLogin(oArg) As String
        ' Prefixing "" turns a Nothing result from the lookup into an empty string, so the "Admin"
        ' fallback below also covers users without a tblUsersC row.
        Dim pUser As String = "" & O.Lookup("UsrLogin", "tblUsersC", "UsrRID=" & O.UserRID)
        If pUser = "" Then pUser = "Admin"
        Dim er As String = O.Execute("AC_LOG_WriteCloudLog", "StartUp", pUser, O.UserRID, "", "", "", "", Date.Now, Date.Now)
        oArg.Command = "/OK"
        OnLogin = "OK"
    End Function

    ''' <summary>
    ''' Returns 1 by default. It returns 2 when the MENU_PROD2 row in tblOtherRules has the column
    ''' for the user's level set to true. It returns 3 for user id 11111. Later checks overwrite
    ''' earlier ones, so the user id check takes precedence. Example: at level 3, the filter tests
    ''' column RoU3.
    ''' </summary>
    Function IsProd2(ByVal oArg)
        IsProd2 = 1
        Dim sReturn As String = String.Empty
        Dim sValue As String = String.Empty
        Dim pLev As Integer = 0
        Dim pUser As String = String.Empty
        pUser = O.ExecuteString("{MI:GETUSERID}")
        pLev = O.ExecuteString("{MI:GETUSERLEVEL}")
        sValue = O.Lookup("RoKey", "tblOtherRules", "RoKey=" & Chr(34) & "MENU_PROD" & Chr(34) & " AND RoU" & pLev & "=true")
        If sValue = "MENU_PROD" Then
            IsProd2 = 1
        End If
        sValue = O.Lookup("RoKey", "tblOtherRules", "RoKey=" & Chr(34) & "MENU_PROD2" & Chr(34) & " AND RoU" & pLev & "=true")
        If sValue = "MENU_PROD2" Then
            IsProd2 = 2
        End If

        If pUser = "11111" Then
            IsProd2 = 3
        End If
    End Function

    ''' <summary>
    ''' Copies the {PRVerU} result into HDR.POS.fld2s unless slcid is 10000, 11000 or 12000, and
    ''' only when that result is not blank. It returns False on every path.
    ''' </summary>
    Function SetAircalcVersion(ByVal oArg)
        Dim sReturn As Boolean = False
        Dim pValA As String = String.Empty
        Dim pValT As String = String.Empty
        pValA = O.ExecuteString("{PRVerU}")
        pValT = O.GetValue("HDR.SLC.slcid")
        If pValT <> "11000" And pValT <> "12000" And pValT <> "10000" Then
            If pValA.Trim.Length > 0 Then
                O.SetValue("HDR.POS.fld2s") = pValA
            End If
        End If
        oArg.Command = "/OK"
        SetAircalcVersion = sReturn
    End Function

    ''' <summary>
    ''' Returns True only when polid has no "-", is not "8", power is above 7.5 and ieclass is below
    ''' 3. No Try block is present, so non-numeric power or ieclass raises an error to the caller.
    ''' </summary>
    Function IsErp2015(ByVal oArg)
        Dim sReturn As Boolean = False
        Dim pPolid As String = String.Empty
        Dim pPWR As String = String.Empty
        Dim pEff As String = String.Empty
        pPolid = O.GetValueF("SE.CO2.OUT.polid")
        pPWR = O.GetValue("SE.CO2.OUT.STP1.Power")
        pEff = O.GetValue("SE.CO2.OUT.ieclass")
        If Not pPolid.Contains("-") Then
            If pPolid <> "8" Then
                ' CInt rounds before the comparison, and it rounds halves to even. A power of 7.5
                ' becomes 8 and passes, while 7.4 becomes 7 and fails.
                If CInt(pPWR) > 7.5 Then
                    If CInt(pEff) < 3 Then
                        sReturn = True
                    End If
                End If
            End If
        End If
        IsErp2015 = sReturn
    End Function

    ''' <summary>
    ''' Takes position n from oArg.Item(1) and tries "VR" in "UN&lt;n&gt;.SE", then "VF" if that
    ''' gives 0. When it gets a non-zero result k, it reads "SE&lt;k&gt;.CO" and keeps the text
    ''' before the first comma.
    ''' </summary>
    Function GETFANID(ByVal oArg)
        Dim iPos As Integer = 0
        Dim iVR As Integer = 0
        iPos = O.ToVal(oArg.Item(1))
        iVR = O.ListID("UN" & iPos & ".SE", "OUT.ClassKz", "VR")
        If iVR = 0 Then iVR = O.ListID("UN" & iPos & ".SE", "OUT.ClassKz", "VF")
        If iVR <> 0 Then
            ' The text before the comma is converted implicitly to Integer. Example: a value of
            ' "12,5" gives 12, while a non-numeric first part raises an error.
            iVR = Split(O.GetValue("SE" & iVR & ".CO"), ",")(0) 'id_pos 
        End If
        GETFANID = O.ToStr(iVR)
    End Function

    ''' <summary>
    ''' Returns True when HDR.POS.moddta, parsed as dd/MM/yyyy, is more than TFa days before today.
    ''' Example: with TFa "30", a date 31 days back gives True and one exactly 30 days back gives
    ''' False. A parse failure or a non-numeric TFa leaves the result False.
    ''' </summary>
    Function IsToOld(oArg)
        IsToOld = False
        Dim TFa As String = oArg.Item(1)
        Dim Gsd As Date
        Gsd = Today
        Dim pModDate As String = String.Empty
        Dim pstring As String = String.Empty
        pModDate = O.ExecuteString("{HDR.POS.moddta,NF}")
        Try
            Dim dDate As Date = Date.ParseExact(pModDate, "dd/MM/yyyy", System.Globalization.CultureInfo.CurrentCulture)
            If DateDiff(DateInterval.Day, dDate, Gsd) > CInt(TFa) Then IsToOld = True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns True only when slcid is 10000, 11000 or 12000. This is the same set of values that
    ''' SetAircalcVersion skips.
    ''' </summary>
    Function IsProduzione(oArg)
        IsProduzione = False
        Dim slcId As String = String.Empty
        slcId = O.GetValue("HDR.SLC.slcid")
        If slcId = "10000" OrElse slcId = "11000" OrElse slcId = "12000" Then
        Else
            Exit Function
        End If
        IsProduzione = True
    End Function


    ' TF -  Test su VAL
    Function TF(oArg)
        ' A name containing "." is read as a key, and anything else is used as the literal value.
        Dim TFa As String = oArg.Item(1)
        Dim VAL As String = oArg.Item(2)
        Dim pRet As Boolean = False
        Dim pVal As String = String.Empty
        Dim pCfr As Double = 0
        Dim pOPer As String = String.Empty
        Dim pVal2 As String = String.Empty
        Try
            If TFa.Contains(".") Then
                pVal = O.GetValue(TFa)
            Else
                pVal = TFa
                If O.GetValue("HDR.SLC.slcid") = 10000 Then MsgBox("Uso TF con le Graffe! > " & TFa)
            End If
            ' "?" always yields False, even when VAL is empty.
            If pVal = "?" Then Return pRet
            ' An empty condition means the value only has to exist, so any value other than "?"
            ' returns True.
            If VAL.Trim.Length = 0 Then
                If pVal <> "?" Then
                    pRet = True
                End If
                Return pRet
            End If
            If VAL.StartsWith("=") Then pOPer = "="
            If VAL.StartsWith("&") Then pOPer = "&"
            ' The two-character operators "<>" and "<=" are checked before "<", and ">=" before
            ' ">". Otherwise "<=5" would be read as "<" applied to "=5".
            If VAL.StartsWith("<") Then
                If VAL.StartsWith("<>") Then
                    pOPer = "<>"
                ElseIf VAL.StartsWith("<=") Then
                    pOPer = "<="
                Else
                    pOPer = "<"
                End If
            End If
            If VAL.StartsWith(">") Then
                If VAL.StartsWith(">=") Then
                    pOPer = ">="
                Else
                    pOPer = ">"
                End If
            End If
            ' A VAL with no recognised leading operator leaves pOPer empty, so TF returns False.
            If pOPer.Length > 0 Then
                If pOPer = "&" Then
                    pVal2 = VAL.Substring(pOPer.Length)
                Else
                    ' The remainder is converted to Double, so a non-numeric operand such as
                    ' "=abc" raises an error. That error lands in the Catch, which shows a message
                    ' and returns False.
                    pCfr = VAL.Substring(pOPer.Length)
                End If
                Select Case pOPer
                    Case "="
                        ' Comparing the string pVal with the Double pCfr converts pVal to a
                        ' number. Example: pVal "12" with ">=5" gives True, whereas a text
                        ' comparison would have put "12" before "5".
                        If pVal = pCfr Then pRet = True
                    Case "<>"
                        If pVal <> pCfr Then pRet = True
                    Case ">"
                        If pVal > pCfr Then pRet = True
                    Case ">="
                        If pVal >= pCfr Then pRet = True
                    Case "<"
                        If pVal < pCfr Then pRet = True
                    Case "<="
                        If pVal <= pCfr Then pRet = True
                    Case "&"
                        ' A blank value returns False without calling FA_I_InSt.
                        If pVal.Trim.Length > 0 Then
                            pRet = FA_I_InSt(pVal, pVal2)
                        Else
                            pRet = False
                        End If
                    Case Else
                        pRet = False
                End Select
            End If

            TF = pRet
        Catch ex As Exception
            MsgBox(ex.Message)
            TF = pRet
        End Try
    End Function

    ' CASO S7-1200 > cella 490x287
    Function cella490x287(oArg)
        ' Both Select branches set the filter type to 2.
        Dim TFa As String = oArg.Item(1)
        Dim pRet As Boolean = False
        Dim pFs As Integer = 0
        Dim pUnitID As Integer = O.GetValue("UN.US.unitid")
        Dim pSql As String = String.Empty
        Try
            Select Case TFa
                Case "CFT" : pFs = 2
                Case Else : pFs = 2
            End Select
            ' Accepts a 287 by 490 size in either orientation for the current unit and filter type
            ' 2. The query only needs to know whether a row exists.
            pSql = "SELECT TOP 1 FqID FROM tblFilQta where U01ID=" & pUnitID & " and FilSTID=" & pFs & " and ((FqSizeA=287 and FqSizeB=490) or (FqSizeA=490 and FqSizeB=287))"
            With O.Mkr.OpenRs(pSql, True)
                ' An empty result (EOF) leaves pRet False, while any returned row sets it True. An
                ' error while opening the query also yields False.
                If .EOF = True Then
                Else
                    pRet = True
                End If
                .Close()
            End With
        Catch ex As Exception
            pRet = False
        End Try

        cella490x287 = pRet
    End Function

End Class
