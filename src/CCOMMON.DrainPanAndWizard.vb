' Macro functions that each take an argument collection, read configuration values through O by
' dotted path names, and return their result as a string. TWANPOS and TWLEN walk a chain of TW
' sections: they start from the section with no JoinPrv, follow JoinNxt, and resolve each next
' section with O.ListID. PANINFO and GETOP parse the same '|'-separated lists of comma-field
' openings. Other functions derive thicknesses, weights, size bands, valve codes and snapped
' wizard sizes from thresholds and rounding. asX, d and dKg are not local to any of these methods,
' so each call overwrites them.
Imports airCalcMacroWrapper

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Reads the Op field of the utility recordset, where each '|'-separated opening has comma
    ''' fields. Field 0 is not used, and entries in the output are joined with ' - '. An empty Op
    ''' returns an empty string.
    ''' </summary>
    Public Function PANINFO(ByVal oArg As Object) As Object '= PAN.INFO ritorna le info sulle PAni
        Dim rs As Object = O.GetUtilRecordset
        Dim pnt As Integer = rs.Fields("Pnt").Value
        Dim kz As String = "" & rs.Fields("Kz").Value
        Dim ops As String = "" & rs.Fields("Op").Value
        Dim res As String = ""
        If ops <> "" Then
            asX = Split(ops, "|")
            For i = 0 To UBound(asX)
                Dim parts() As String = Split(asX(i), ",")
                If res <> "" Then res = res & " - "
                ' Because / binds tighter than -, fields 3 and 4 are each reduced by half of field
                ' 1 and field 2. For example '_,400,200,1000,500' gives '400x200 (800/400) ', with
                ' a trailing space.
                res = res & O.ToVal(parts(1)) & "x" & O.ToVal(parts(2)) & " (" & O.ToVal(parts(3)) - O.ToVal(parts(1)) / 2 & "/" & O.ToVal(parts(4)) - O.ToVal(parts(2)) / 2 & ") "
            Next
        End If
        PANINFO = res
    End Function

    ''' <summary>
    ''' Returns '0' unless this section starts a chain (JoinPrv is 0). Otherwise it lists drain
    ''' positions along the chain, joined by ';', with one position for each section whose WoDrn is
    ''' 0. The first section sits at its IntLength minus 50. The walk stops at the first JoinNxt of
    ''' 0, or when no TW section is found at the next offset.
    ''' </summary>
    Public Function TWANPOS(ByVal oArg As Object) As Object '= TWAN.POS ritorna la posizione del TW
        Dim prevJoin As Object = O.GetValue("SC.INP.JoinPrv")
        Dim nxtJoin As Object = O.GetValue("SC.INP.JoinNxt")
        Dim woDrn As Object = O.GetValue("SC.INP.WoDrn")
        If prevJoin <> 0 Then
            TWANPOS = "0"
            Exit Function
        End If
        Dim intLen As Object = O.GetValue("SE.OUT.IntLength")
        Dim startPos As Object = intLen
        Dim res As String = ""
        If O.GetValue("SC.INP.WoDrn") = 0 Then
            If res <> "" Then res = res & ";"
            res = res & O.ToStr(startPos - 50)
        End If
        Dim idx As Integer = 1
        Dim scId As Object
        Do While nxtJoin <> 0
            scId = O.ListID("UN.SE+" & idx & ".SC", "OUT.ClassKz", "TW")
            If scId <> 0 Then
                intLen = O.GetValue("UN.SE+" & idx & ".OUT.IntLength")
                If O.GetValue("SC" & scId & ".INP.WoDrn") = 0 Then
                    If res <> "" Then res = res & ";"
                    ' startPos is the summed IntLength of the sections before this one. For
                    ' example, lengths of 1000 then 600 give
                    ' "950;1300".
                    res = res & O.ToStr(startPos + intLen / 2)
                End If
                startPos = startPos + intLen
                nxtJoin = O.GetValue("SC" & scId & ".INP.JoinNxt")
                idx = idx + 1
            Else
                nxtJoin = 0
            End If
        Loop
        ' An empty list, which happens when every section in the chain has WoDrn set, becomes '0'.
        If res = "" Then res = "0"
        ' With one argument n, returns the nth entry, counting from 1. n of 0 keeps the whole
        ' list, and n past the end gives '0', e.g. '950;1300' with n=3.
        If oArg.Count = 1 Then
            scId = O.ToVal(oArg.Item(1))
            If scId <> 0 Then
                asX = Split(res, ";")
                If UBound(asX) >= scId - 1 Then
                    res = asX(scId - 1)
                Else
                    res = "0"
                End If
            End If
        End If
        TWANPOS = res
    End Function

    ''' <summary>
    ''' Places a single drain at the middle of the current section, e.g. IntLength 1000 gives '500'.
    ''' A section with WoDrn set gives '0', and chain joins are not considered.
    ''' </summary>
    Public Function TWANPOSSE(ByVal oArg As Object) As Object '= TWAN_POSSE ritorna il BW pr Retrofix della stazione
        Dim PrevJoin As Object = O.GetValue("SC.INP.JoinPrv")
        Dim NxtJoin As Object = O.GetValue("SC.INP.JoinNxt")
        Dim woDrn As Object = O.GetValue("SC.INP.WoDrn")
        If woDrn <> 0 Then
            TWANPOSSE = "0"
            Exit Function
        End If
        Dim var As Object = O.GetValue("SE.OUT.IntLength")
        var = var / 2
        TWANPOSSE = O.ToStr(var)
    End Function

    ''' <summary>
    ''' When BiSide is set, the code is 1 for an argument of 1, 2 for any other argument and 3 with
    ''' no argument. Otherwise it starts from the SECONDIR result, and ASideC swaps 1 and 2 through
    ''' 3 - var. An argument of 2 then overrides the result with 0.
    ''' </summary>
    Public Function TWANRI(ByVal oArg As Object) As Object '= TWAN_RI  ritorna il Rialzo BW pr Retrofix della stazione
        Dim secDir As Object = O.ExecuteIntern("SECONDIR")
        Dim aSideC As Object = O.GetValue("SC.INP.ASideC")
        Dim BiSideK As Object = O.GetValue("SC.INP.BiSide")
        Dim var As Object
        If BiSideK <> 0 Then
            If oArg.Count > 0 Then
                If oArg.Item(1) = 1 Then '+/+zero type
                    var = 1
                Else
                    var = 2
                End If
            Else
                var = 3
            End If
        Else
            var = secDir
            If aSideC <> 0 Then var = 3 - var
            If oArg.Count > 0 Then
                If oArg.Item(1) = 2 Then
                    var = 0 'LIBERA
                End If
            End If
        End If
        TWANRI = O.ToStr(var)
    End Function

    ''' <summary>
    ''' Sums IntLength over the same chain TWANPOS walks, including this section, e.g. 1000 and 600
    ''' give '1600'. A section joined to a previous one returns '0', so the total is reported only
    ''' once per chain.
    ''' </summary>
    Public Function TWLEN(ByVal oArg As Object) As Object '= TW_LENGHT ritorna la lunghezza progressiva assieme agli adiacenti
        Dim PrevJoin As Object = O.GetValue("SC.INP.JoinPrv")
        Dim NxtJoin As Object = O.GetValue("SC.INP.JoinNxt")
        Dim woDrn As Object = O.GetValue("SC.INP.WoDrn")
        If PrevJoin <> 0 Then
            TWLEN = "0"
            Exit Function
        End If
        Dim var As Object = O.GetValue("SE.OUT.IntLength")
        Dim idx As Integer = 1
        Do While NxtJoin <> 0
            Dim scId As Object = O.ListID("UN.SE+" & idx & ".SC", "OUT.ClassKz", "TW")
            If scId <> 0 Then
                var = var + O.GetValue("UN.SE+" & idx & ".OUT.IntLength")
                NxtJoin = O.GetValue("SC" & scId & ".INP.JoinNxt")
                idx = idx + 1
            Else
                NxtJoin = 0
            End If
        Loop
        TWLEN = O.ToStr(var)
    End Function

    ''' <summary>
    ''' Needs at least two arguments. The optional third is a line run through O.ExecuteSingleLine.
    ''' If it yields 0, or is absent, the first length is returned unchanged; otherwise the larger
    ''' length is returned, e.g. 800 and 950 give '950'.
    ''' </summary>
    Public Function UseOptLen(ByVal oArg As Object) As Object '= USEOPTLEN
        Dim var As Object
        Dim len1 As Double = O.ToVal(oArg.Item(1))
        Dim len2 As Double = O.ToVal(oArg.Item(2))
        Dim DaCEXE As Object, result As Object
        If oArg.Count > 2 Then
            DaCEXE = oArg.Item(3)
            result = O.ExecuteSingleLine(DaCEXE)
        Else
            result = 0
        End If
        If result = 0 Then
            var = O.ToStr(len1)
        Else
            If len1 < len2 Then
                var = O.ToStr(len2)
            Else
                var = O.ToStr(len1)
            End If
        End If
        oArg.Command = "/OK"
        UseOptLen = var
    End Function

    ''' <summary>
    ''' Bands SE.CO1.OUT.SizeD with inclusive upper limits: up to 280 gives thickness 2 and 10.0 kg,
    ''' up to 450 gives 2 and 17.5, up to 630 gives 2 and 22.5, and above that 3 and 40.0. A first
    ''' argument other than KG, MAT or THK returns an empty string.
    ''' </summary>
    Public Function VFDATA(ByVal oArg As Object) As Object '= VF_DATA
        Dim var As Object = ""
        Dim SizeD As Object = O.GetValue("SE.CO1.OUT.SizeD")
        Dim BoxCount As Integer = 0 'DIP IN BOX
        Dim thk As Object
        If SizeD <= 280 Then
            thk = 2
            dKg = 10.0
        ElseIf SizeD <= 450 Then
            thk = 2
            dKg = 17.5
        ElseIf SizeD <= 630 Then
            thk = 2
            dKg = 22.5
        Else
            thk = 3
            dKg = 40.0
        End If
        If oArg.Item(1) = "KG" Then
            var = O.ToStr(dKg)
        ElseIf oArg.Item(1) = "MAT" Then
            ' Thickness is written in hundredths with three digits, so 2 becomes '200' and 3
            ' becomes '300'.
            var = "SH-" & i_MATCOD(1) & "-" & O.ToFormat(thk * 100, "000")
        ElseIf oArg.Item("1") = "THK" Then
            var = O.ToStr(thk)
        End If
        oArg.Command = "/OK"
        VFDATA = var
    End Function

    ''' <summary>
    ''' Uses UN1.US.SizeH when the tested value is '?'. It then maps the height to band 1 to 4, with
    ''' inclusive limits of 930, 1550 and 2170 spaced 620 apart, e.g. 1550 gives 2 and 1551 gives 3.
    ''' </summary>
    Private Function i_TINDEX() As Object
        If O.GetValue("UN.US.SIzeH") = "?" Then
            d = O.GetValue("UN1.US.SizeH")
        Else
            d = O.GetValue("UN.US.SizeH")
        End If
        Dim var As Integer
        If d <= 930 Then
            var = 1
        ElseIf d <= 1550 Then
            var = 2
        ElseIf d <= 2170 Then
            var = 3
        Else
            var = 4
        End If
        i_TINDEX = var
    End Function

    ''' <summary>
    ''' The first argument is an opening list in the PANINFO format and the second a 1-based index.
    ''' An empty list or an index past the end returns '0||||'. Otherwise the comma fields are
    ''' reordered as 5|1|2|4|3, so the selected entry needs at least six fields, e.g.
    ''' '_,400,200,1000,500,7' gives '7|400|200|500|1000'.
    ''' </summary>
    Public Function GETOP(ByVal oArg As Object) As Object '=GET_OP  RITORNA UNA SINGOLA OPENING
        Dim k As Object = oArg.Item(1)
        Dim idx As Double = O.ToVal(oArg.Item(2))
        Dim result As String
        If k = "" Then
            result = "0||||"
        Else
            Dim indices As Object = Split(k, "|")
            If UBound(indices) < idx - 1 Then
                result = "0||||"
            Else
                asX = Split(indices(idx - 1), ",")
                result = asX(5) & "|" & asX(1) & "|" & asX(2) & "|" & asX(4) & "|" & asX(3)
            End If
        End If
        GETOP = result
    End Function

    Public Function WIZ00_FormAfterSave(ByVal oArg As Object) As Object '=WIZ00FA_FORM_AFTER_SAVE
        Select Case O.GetValue("GD.CT.ID")
            Case 1
                d = 160
            Case 2
                d = 165
            Case 3
                d = 172.5
            Case Else
                d = 160
        End Select
        ' Resets 165 and 172.5 back to 160, so GD.SER.RsL is written as 160 whatever GD.CT.ID
        ' holds.
        If d <> 160 Then d = 160
        O.SetValue("GD.SER.RsL") = d
        WIZ00_FormAfterSave = "OK"
    End Function

    Public Function SetDrainPan(ByVal oArg As Object) As Object '= SetDrainPan
        SetDrainPan = "0"
    End Function

    ''' <summary>
    ''' Keeps only the second character of OP.CAD.RePos behind a fixed '5', e.g. '32' and '321' both
    ''' give '52'. A one-character value gives '5', because Mid past the end returns an empty
    ''' string.
    ''' </summary>
    Public Function GetM2Pos(ByVal oArg As Object) As Object '= getm2pos
        Dim var As Object
        Dim op As Object = O.GetValue("OP.CAD.RePos")
        op = "5" & Mid(op, 2, 1)
        var = op
        oArg.Command = "/OK"
        GetM2Pos = var
    End Function

    ''' <summary>
    ''' A field whose name contains '.us.sizeb' or '.us.sizeh' is rounded up, written back through
    ''' O.SetValue and reported as 'CHANGE'. Any other field returns 'OK'.
    ''' </summary>
    Public Function WIZ00E_FieldValidate(ByVal oArg As Object) As Object '= WIZ00E_FIELD_VALIDATE
        Dim fieldName As String = ""
        fieldName = oArg.Item(1)
        Dim newSize As Double
        If InStr(fieldName, ".us.sizeb") Then
            d = O.ToVal(oArg.Item(2))
            ' Fix((d + 179) / 160) rounds d + 20 up to a multiple of 160 for non-negative d. So
            ' 1000 gives 1100 (1120 - 20), while 1100 stays 1100 but still returns 'CHANGE'.
            newSize = Fix((d + 20 + 159) / 160) * 160 - 20
            O.SetValue(fieldName) = newSize
            WIZ00E_FieldValidate = "CHANGE"
            Exit Function
        End If
        If InStr(fieldName, ".us.sizeh") Then
            d = O.ToVal(oArg.Item(2))
            ' Applies the same rounding with an offset of 70, so 1000 gives 1050 (1120 - 70).
            newSize = Fix((d + 70 + 159) / 160) * 160 - 70
            O.SetValue(fieldName) = newSize
            WIZ00E_FieldValidate = "CHANGE"
            Exit Function
        End If
        WIZ00E_FieldValidate = "OK"
    End Function

    ''' <summary>
    ''' A first argument of 'W' stores the third argument in the singleton slot numbered by the
    ''' second; any other first argument reads that slot back. Val ignores trailing non-numeric
    ''' text, so '3a' addresses slot 3.
    ''' </summary>
    Public Function TESTSingleTon(ByVal oArg As Object) As String
        'sINGLETON TEST
        If oArg.Item(1) = "W" Then
            Singleton.GetInstance()(CInt(Val(oArg.Item(2)))) = oArg.Item(3)
            TESTSingleTon = "OK"
        Else
            TESTSingleTon = Singleton.GetInstance()(CInt(Val(oArg.Item(2))))
        End If
    End Function

    ''' <summary>
    ''' Only the key 'F01' is handled: it builds a code from a prefix chosen by CO.OUT.name plus
    ''' leading characters of CO.OUT.sized. Another key returns a 'Non gestito' message, and no
    ''' argument leaves 'Err_FA_VE_F'. An exception returns 'ERR_FA_VE_F_' followed by its message.
    ''' </summary>
    Public Function FA_VE_F(ByVal oArg As Object) As String
        'ritorna le valvole F01
        Dim result As String
        result = "Err_FA_VE_F"
        Try
            If oArg.count > 0 Then
                Dim valveKey As String = oArg.Item(1)
                Select Case valveKey
                    Case "F01"
                        Dim sizeD As String = O.GetValue("CO.OUT.sized").ToString.Trim
                        Dim coName As String = O.GetValue("CO.OUT.name").ToString.Trim
                        ' Branches are tested in order and Contains is case-sensitive, so a name
                        ' containing both 'ER' and 'GR' gets 'ZZ'. The size is cut to three
                        ' characters, or two for COPRA, and a name matching no branch returns the
                        ' size alone.
                        If coName.Contains("ER") Then
                            result = "ZZ"
                            sizeD = Mid(sizeD, 1, 3)
                        ElseIf coName.Contains("NPA") Or coName.Contains("NPL") Or coName.Contains("TE") Then
                            result = "NL"
                            sizeD = Mid(sizeD, 1, 3)
                        ElseIf coName.Contains("GR") Then
                            If coName.Contains("GQ") Then result = "ZQ" Else result = "ZE"
                            sizeD = Mid(sizeD, 1, 3)
                        ElseIf coName.Contains("K3G") Then
                            result = "K"
                            sizeD = Mid(sizeD, 1, 3)
                        ElseIf coName.Contains("RLM") Then
                            If coName.StartsWith("RLM G6") Then
                                result = "RG"
                            ElseIf coName.StartsWith("RLM E6") Then
                                result = "R6"
                                ' For names starting with 'RLM E6', the size comes from characters
                                ' 8 to 10 of the name instead, e.g. 'RLM E6 125' gives 'R6125'.
                                sizeD = Mid(coName, 8, 3)
                            Else
                                result = "RL"
                            End If

                            sizeD = Mid(sizeD, 1, 3)
                        ElseIf coName.Contains("RLE") Then
                            result = "RE"
                            sizeD = Mid(sizeD, 1, 3)
                        ElseIf coName.Contains("VBH") Then
                            result = "VH"
                            sizeD = Mid(sizeD, 1, 3)
                        ElseIf coName.Contains("COPRA") Then
                            result = "CC"
                            sizeD = Mid(sizeD, 1, 2)
                        Else
                            result = ""
                        End If
                        result = result & sizeD
                    Case Else
                        result = "Err_FA_VE_F->" & valveKey & "<-Non gestito"
                End Select
            End If
        Catch ex As Exception
            result = "ERR_" & System.Reflection.MethodBase.GetCurrentMethod.Name & "_" & ex.Message
        End Try
        FA_VE_F = result
    End Function
End Class
