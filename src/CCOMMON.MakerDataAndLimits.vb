' Holds CCOMMON functions that each take an argument collection `oArg`, read its items from index
' 1 and read configuration values through `O.GetValue` with keys such as "SE<n>.OUT.classkz". They
' build a description string from a unit code and model, classify a model string, derive a
' pressure limit from values summed over units, count SC entries with a matching field, and remove
' AC entries tied to one rule condition. The removal path shares `O.Scrp`: `FA_RemoveAcWithMSR`
' clears it, `FA_AuxRemoveAC` queues removals, then the collected script is executed. Unit lists
' come from "UN1.se" and, when set, "UN2.se".
Imports System.Data
Imports DrakeUI.Framework

Partial Friend Class CCOMMON
    Inherits Object

    ''' <summary>
    ''' Reads the unit code, model and a selector from `oArg`. The unit code must have at least six
    ''' "-" parts, because the sixth part is the model key. Selector 6 returns one `HovalRotRec`
    ''' lookup. Any other selector joins lookups 2 and 3, so capacity "4" and fan speed "230" give
    ''' "Constant speed 4x230V".
    ''' </summary>
    Public Function FA_HovalDataTD(ByVal oArg) As Object
        Dim result As String = String.Empty
        Dim unit As String = CStr(oArg.Item(1))
        Dim AC_Model As String = CStr(oArg.Item(2))
        Dim CoolingLoad As Integer = CInt(oArg.Item(3))
        Dim modelN As String
        Dim CoolCap As String
        modelN = StringEx.Split(unit, "-", False)(5)
        ' "A, B" gives "B", while "A," and "A" give "A". `OrElse` stops the index-1 read when
        ' there is no comma.
        If Not AC_Model.Contains(",") OrElse StringEx.Split(AC_Model, ",", False)(1) = "" Then
            AC_Model = StringEx.Split(AC_Model, ",", False)(0)
        Else
            AC_Model = StringEx.Split(AC_Model, ",", False)(1).Trim
        End If
        ' Models starting with "N" keep only their first five characters before the lookup.
        If AC_Model.StartsWith("N") And AC_Model.Length > 5 Then
            AC_Model = AC_Model.Substring(0, 5)
        End If

        If CoolingLoad = 6 Then
            result = Condivise_.CondiviseF.HovalRotRec(modelN, AC_Model, CoolingLoad)
            If result = String.Empty Then
                result = "DATA NOT FOUND"
            End If
        Else
            CoolCap = Condivise_.CondiviseF.HovalRotRec(modelN, AC_Model, 2)
            Dim Fanspeed = Condivise_.CondiviseF.HovalRotRec(modelN, AC_Model, 3)
            ' Only units whose key starts with "V" get the model appended to the text.
            If modelN.StartsWith("V") Then
                result = "Variable speed " & CoolCap & "x" & Fanspeed & "V " & AC_Model
            Else
                result = "Constant speed " & CoolCap & "x" & Fanspeed & "V"
            End If
        End If
        Return result
    End Function


    ''' <summary>
    ''' Returns "I" for models containing "I-" and "C" for those containing "C-". "I-" is tested
    ''' first, so "XI-C-" gives "I". Anything else gives an empty string.
    ''' </summary>
    Public Function FA_ZiehlIorC(ByVal oArg) As Object
        Dim sAcModel As String
        Dim result As String = String.Empty

        sAcModel = CStr(oArg.item(1))
        If sAcModel.Contains("I-") Then
            result = "I"
        ElseIf sAcModel.Contains("C-") Then
            result = "C"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns a number picked by supply mode: "T", "V" or "L", with blank treated as "T". It is
    ''' based on `lWert`, the pressure from VF/VR units minus the summed `dpa` of the other units,
    ''' checked against a limit chosen by fab id.
    ''' </summary>
    Public Function FA_ControlDBLimit(ByVal oArg) As Object

        Dim sSupplyMode As String = CStr(oArg.item(1))
        Dim lDb As Integer = 0
        Dim fSumFlow As Boolean = False
        Dim lTmp As Integer = 0
        Dim lDbMax As Integer = 0
        Dim lWert As Integer = 0
        Dim sCoCode As String = String.Empty
        Dim iFabId As Integer = 0
        Dim iAcDb As Integer = 0
        Dim boolMech As Boolean = False
        Dim uns As String() = O.GetValue("UN1.se").split(",")
        If TypeOf sSupplyMode Is Object AndAlso sSupplyMode.Trim.Length = 0 Then
            sSupplyMode = "T"
        End If
        For i As Integer = 0 To uns.Length - 1
            'sumup installed DB
            If O.GetValue("SE" & uns(i) & ".OUT.classkz") = "DB" Then boolMech = True
            If Not boolMech Then
                iAcDb = iAcDb + O.GetValue("SE" & uns(i) & ".OUT.dpa")
                ' For these classes the component's `dpa1` share is swapped for its `initpa`, or
                ' its `dpat` for "WTK".
                If O.GetValue("SE" & uns(i) & ".OUT.classkz") = "F" Then
                    iAcDb = iAcDb - O.GetValue("SE" & uns(i) & ".CO1.OUT.dpa1")
                    iAcDb = iAcDb + O.GetValue("SE" & uns(i) & ".CO1.OUT.initpa")
                End If
                If O.GetValue("SE" & uns(i) & ".OUT.classkz") = "FTH" Then
                    iAcDb = iAcDb - O.GetValue("SE" & uns(i) & ".CO1.OUT.dpa1")
                    iAcDb = iAcDb + O.GetValue("SE" & uns(i) & ".CO1.OUT.initpa")
                    iAcDb = iAcDb - O.GetValue("SE" & uns(i) & ".CO2.OUT.dpa1")
                    iAcDb = iAcDb + O.GetValue("SE" & uns(i) & ".CO2.OUT.initpa")
                End If
                If O.GetValue("SE" & uns(i) & ".OUT.classkz") = "WTK" Then
                    iAcDb = iAcDb - O.GetValue("SE" & uns(i) & ".CO1.OUT.dpa1")
                    iAcDb = iAcDb + O.GetValue("SE" & uns(i) & ".CO1.OUT.dpat")
                End If
                If O.GetValue("SE" & uns(i) & ".OUT.classkz") = "PTDF" Or
                 O.GetValue("SE" & uns(i) & ".OUT.classkz") = "RTCF" Then
                    iAcDb = iAcDb - O.GetValue("SE" & uns(i) & ".CO2.OUT.dpa1")
                    iAcDb = iAcDb + O.GetValue("SE" & uns(i) & ".CO2.OUT.initpa")
                End If
            End If
            ' `lTmp` is overwritten, not summed, so only the last VF or VR unit in the list
            ' counts.
            If O.GetValue("SE" & uns(i) & ".OUT.classkz") = "VF" Then
                lTmp = O.GetValue("SE" & uns(i) & ".CO1.OUT.dpas")
                fSumFlow = True
            ElseIf O.GetValue("SE" & uns(i) & ".OUT.classkz") = "VR" Then
                lTmp = O.GetValue("SE" & uns(i) & ".CO1.OUT.dpas")
                fSumFlow = True
            End If
        Next
        iFabId = O.GetValue("CO.OUT.FAB.fabid")
        Select Case iFabId
            Case 102, 999
                sCoCode = O.GetValue("CO.OUT.code")
                If sCoCode.Trim.Length = 0 Then sCoCode = O.GetValue("CO.OUT.name")
                ' Codes longer than four characters are cut to five, so "UE0015X" matches as
                ' "UE001".
                If sCoCode.Length > 4 Then sCoCode = sCoCode.Substring(0, 5)
                Select Case sCoCode
                    Case "UE001", "UE003", "UR002", "UR004", "UR006", "UR010", "UR013"
                        lDbMax = 850
                    Case "UE005", "UE008"
                        lDbMax = 650
                    Case "UE009", "UE010", "UE015", "UE018"
                        lDbMax = 700
                    Case "UE025", "UE035", "UE045", "UE065", "UE090", "UE130", "UR020",
                    "UR027", "UR040", "UR053", "UR060", "UR080"
                        lDbMax = 1350
                    Case Else
                        lDbMax = 0
                End Select
            Case 224
                lDbMax = 1200
            Case 103
                lDbMax = 1500
            Case Else
                lDbMax = 1500
        End Select
        ' Example: `lTmp` 900 and `iAcDb` 300 give 600. With fab id 224 the limit is 1200, so "V"
        ' returns 600, "T" returns 0 and "L" returns 1200.
        lWert = lTmp - iAcDb

        ' In mode "T" with no VF or VR unit, the function returns the Boolean False, not a number.
        If fSumFlow = False And sSupplyMode = "T" Then
            Return False
        End If

        ' A zero limit, a value over the limit or a non-positive value count as out of range. "T"
        ' then signals 1, "V" gives 0 and "L" still gives the limit. Any other mode leaves 0.
        If lWert > lDbMax Or lDbMax <= 0 Or lWert <= 0 Then
            If sSupplyMode = "T" Then
                lDb = 1
            ElseIf sSupplyMode = "V" Then
                lDb = 0
            ElseIf sSupplyMode = "L" Then
                lDb = lDbMax
            End If
        Else
            If sSupplyMode = "T" Then
                lDb = 0
            ElseIf sSupplyMode = "V" Then
                lDb = lWert
            ElseIf sSupplyMode = "L" Then
                lDb = lDbMax
            End If
        End If
        Return lDb
    End Function

    ''' <summary>
    ''' Clears the script builder first, so the executed script holds only the removals queued here.
    ''' For each SE it collects the AC lists from the SE itself and from its CO, OP and RT entries.
    ''' It then runs the script and sets `oArg.Command` to "/OK".
    ''' </summary>
    Public Function FA_RemoveAcWithMSR(ByVal oArg) As Object
        O.Scrp.CPClear()
        Dim result As Boolean
        Dim acs(-1) As String
        Dim cos(-1) As String
        Dim ops(-1) As String
        Dim rts(-1) As String
        Dim ssplit() As String = Split(O.GetValue("UN1.se").ToString.Trim, ",")
        Dim script As String

        ' Pass 0 uses the "UN1.se" list already split above. Pass 1 switches to "UN2.se" only when
        ' that is neither empty nor "?".
        For u As Integer = 0 To 1
            If u = 0 Then

            ElseIf Not (O.GetValue("UN2.se") = "" Or O.GetValue("UN2.se") = "?") Then
                ssplit = Split(O.GetValue("UN2.se").ToString.Trim, ",")
            Else
                Exit For
            End If
            For i As Integer = 0 To ssplit.Length - 1
                acs = Split(O.GetValue("SE" & ssplit(i) & ".ac").ToString.Trim, ",")
                FA_AuxRemoveAC(acs)
                cos = Split(O.GetValue("SE" & ssplit(i) & ".co").ToString.Trim, ",")
                For j As Integer = 0 To cos.Length - 1
                    acs = Split(O.GetValue("CO" & cos(j) & ".ac").ToString.Trim, ",")
                    FA_AuxRemoveAC(acs)
                Next
                ops = Split(O.GetValue("SE" & ssplit(i) & ".OP").ToString.Trim, ",")
                For j As Integer = 0 To ops.Length - 1
                    acs = Split(O.GetValue("OP" & ops(j) & ".ac").ToString.Trim, ",")
                    FA_AuxRemoveAC(acs)
                Next
                rts = Split(O.GetValue("SE" & ssplit(i) & ".RT").ToString.Trim, ",")
                For j As Integer = 0 To rts.Length - 1
                    acs = Split(O.GetValue("RT" & rts(j) & ".ac").ToString.Trim, ",")
                    FA_AuxRemoveAC(acs)
                Next
            Next
        Next

        script = O.Scrp.CPGetScript
        result = O.ExecuteScript(script)

        oArg.Command = "/OK"
    End Function
    ''' <summary>
    ''' `Split` of an empty value yields one empty entry, so a first entry of "" or "?" skips the
    ''' whole vector.
    ''' </summary>
    Public Sub FA_AuxRemoveAC(ByVal _stringVector() As String)
        If _stringVector(0) = "" Or _stringVector(0) = "?" Then
            Exit Sub
        End If
        For i As Integer = 0 To _stringVector.Length - 1
            Dim Zb2tabelid As Integer = O.GetValue("AC" & _stringVector(i) & ".OUT.id2")
            Dim condZb2 As String = String.Empty
            ' A failed or empty rule lookup leaves `condZb2` empty, so that AC is kept, not
            ' removed.
            Try
                condZb2 = O.Lookup("Zb2Test", "tblZubRules", "Zb2ID=" & Zb2tabelid)
                If condZb2 = Nothing Then
                    condZb2 = String.Empty
                End If
            Catch ex As Exception

            End Try
            ' Removal is queued only when the rule text contains exactly "{GD.MSR.active}=0". It
            ' takes effect when the caller executes the script.
            If condZb2.Contains("{GD.MSR.active}=0") Then

                O.Scrp.ACRemove("AC" & _stringVector(i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts SC entries, across the SEs of UN1 and of UN2 when set, whose "OUT.&lt;field&gt;"
    ''' value trimmed equals the given value. `oArg` item 1 is the field and item 2 the value.
    ''' </summary>
    Public Function FA_NumberOfSCofSE(ByVal oArg) As Object

        Dim iNumofSc As Integer = 0
        Dim sFieldName As String = oArg.item(1)
        Dim sValue As String = oArg.item(2)
        Dim ssplit() As String = Split(O.GetValue("UN1.se").ToString.Trim, ",")
        Dim sSCs() As String = {}
        For u As Integer = 0 To 1
            If u = 0 Then

            ElseIf Not (O.GetValue("UN2.se") = "" Or O.GetValue("UN2.se") = "?") Then
                ssplit = Split(O.GetValue("UN2.se").ToString.Trim, ",")
            Else
                Exit For
            End If
            For i As Integer = 0 To ssplit.Length - 1
                sSCs = Split(O.GetValue("SE" & ssplit(i) & ".sc").ToString.Trim, ",")
                ' An SE with an empty "sc" value is skipped, not counted as one SC named "".
                If sSCs.Length > 0 And sSCs(0) = "" Then Continue For
                For j As Integer = 0 To sSCs.Length - 1

                    If O.GetValue("SC" & sSCs(j) & ".OUT." & sFieldName).ToString.Trim = sValue Then
                        iNumofSc = iNumofSc + 1
                    End If
                Next

            Next
        Next
        Return iNumofSc
    End Function

End Class
