' Runs the after-load step for a position and three small interactive helpers. AfterPositionLoad
' stops at once for production, otherwise acts only when GD.CT.ID is 1: it picks a casing model
' from FA_I_ModelBox or from the loaded profile and insulation material IDs, copies that model's
' texts from tblCasing, writes default thicknesses and materials when no model box exists, flags
' every unit of five types for recalculation and shows one message. FA_Msg shows a caller's
' message through the same AddError/ShowErrors pair. B_VanoTOptionFrm and B_UVSTICK open a
' CSelectorEx dialog preset from a stored string and store the result only when it is not empty.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices.Marshal
Imports DrakeUI.Framework

Imports VB = Microsoft.VisualBasic
Imports airCalcMacroWrapper

Partial Friend Class CCOMMON

#Region " After Position Load function "
    ''' <summary>
    ''' Sets oArg.Command to "/OK /END" and returns an empty string on both of its return paths;
    ''' problems are reported to the user through AddError/ShowErrors, not through the command
    ''' string.
    ''' </summary>
    Public Function AfterPositionLoad(ByVal oArg As Object) As String
        ' C>
        '   /OK / END All correct
        '   /KO / END    With error
        '     Error be message in the same function
        ' P>
        ' %

        Dim UnitToCalculate() As String = {"SE", "CO", "SC", "OP", "RT"}
        ' Read before GD.CT.ID is overwritten further down; CInt throws if the stored value is not
        ' numeric.
        Dim _ConstID As Integer = CInt(O.GetValue("GD.CT.ID"))
        Dim iCalcAll As Integer = 0
        Dim PMID As Integer = 0
        Dim bThkPoint As Boolean = False
        Dim PM As String = String.Empty
        Dim ThkStr As String = String.Empty
        Dim bCFMXOk As Boolean = False
        Dim Extra_Op_RL As Boolean = False
        Dim bMDBoxChange As String = String.Empty
        Dim bChlThk As Boolean = False
        Dim bChlThkDiff As Boolean = False
        ' In production the position is left untouched and the function ends at once.
        Extra_Op_RL = IsProduzione(oArg)

        If Extra_Op_RL Then
            oArg.Command = "/OK /END"
            Return ""
        End If

        ' The three thicknesses and four material IDs are kept as strings as loaded, so the
        ' comparisons further down are string comparisons.
        Dim Thk1 As String = O.GetValue("GD.CQ.thk1")
        Dim Thk2 As String = O.GetValue("GD.CQ.thk2")
        Dim Thk3 As String = O.GetValue("GD.CQ.thk3")
        Dim MatIDProf As String = O.GetValue("GD.CQ.matid5")
        Dim MatIDIso As String = O.GetValue("GD.CQ.matid7")
        Dim MatIDExt As String = O.GetValue("GD.CQ.matid1")
        Dim MatIDInt As String = O.GetValue("GD.CQ.matid2")
        Dim MatIDProfOld As String = String.Empty
        Dim MatIDExtOld As String = String.Empty
        Dim MatIDIntOld As String = String.Empty
        Dim MatIDIsoOld As String = String.Empty
        ' bChlThk marks insulation material 104 or 102 and bChlThkDiff marks profile 151, 153, 173
        ' or 174; the two flags together choose the fallback model when no model box is found.
        If MatIDIso = "104" Or MatIDIso = "102" Then bChlThk = True

        If MatIDProf = "151" Or MatIDProf = "153" Or MatIDProf = "173" Or MatIDProf = "174" Then bChlThkDiff = True

        ' If any loaded thickness uses a dot, the defaults written later use "0.6" instead of
        ' "0,6", so they keep the separator already in use.
        If Thk1.ToString.Contains(".") Then bThkPoint = True
        If Thk2.ToString.Contains(".") Then bThkPoint = True
        If Thk3.ToString.Contains(".") Then bThkPoint = True

        ' Only ID 1 triggers the reset; every branch then writes a PMID between 2 and 8 back to
        ' GD.CT.ID, so a later load of the same position skips this block.
        If _ConstID = 1 Then
            iCalcAll = 1
            O.SetCalcFlagToCalc("GD", 0)
            ' Any return other than "ERROR" counts as an existing model box.
            PM = FA_I_ModelBox("MODELBOX")

            If PM <> "ERROR" Then
                'Field exist
                bCFMXOk = True

                ' Known model names map to IDs 3 to 8, and PZP6 or any unknown name maps to 2.
                Select Case PM
                    Case "PZP6"
                        PMID = 2
                    Case "PZL10"
                        PMID = 3
                    Case "TPZP6"
                        PMID = 4
                    Case "TPZL10"
                        PMID = 5
                    Case "TXXL6"
                        PMID = 6
                    Case "ATTPGP"
                        PMID = 7
                    Case "TTPZL6"
                        PMID = 8
                    Case Else
                        PMID = 2
                End Select
            Else
                bCFMXOk = False
                ' Fallback from materials, e.g. profile 151 with insulation 104 gives 5, profile
                ' 151 with insulation 101 gives 4, profile 4 with insulation 102 gives 3 and
                ' profile 4 with insulation 101 gives 2.
                PMID = 2
                If bChlThkDiff Then
                    If bChlThk Then PMID = 5 Else PMID = 4
                Else
                    If bChlThk Then PMID = 3 Else PMID = 2
                End If
            End If

            O.SetValue("GD.CT.ID") = PMID
            ' PMID is an Integer, so the query string can only hold a number; only the first
            ' matching row is used.
            Dim sSql As String = "SELECT TOP 1 * FROM tblCasing WHERE GehID=" & PMID
            Dim rst As Object = O.Mkr.OpenRs(sSql, True)

            ' With no row the GD.CT texts stay as they were and ThkStr stays empty, which later
            ' selects the shorter message.
            If rst.EOF = True Then
                'Do nothing whait fro see what happen
            Else
                ' GehTextS is also kept in ThkStr so the final message can name the chosen model.
                ThkStr = rst.Fields("GehTextS").value
                O.SetValue("GD.CT.classco") = rst.Fields("GehTextS").value
                O.SetValue("GD.CT.classtx") = rst.Fields("GehTextL").value
                O.SetValue("GD.CT.instexts") = rst.Fields("GehInsTextS").value
                O.SetValue("GD.CT.instextl") = rst.Fields("GehInsTextL").value
                O.SetValue("GD.CT.class") = rst.Fields("GehClass").value
                O.SetValue("GD.CT.lec1") = rst.Fields("GehLec1").value
                O.SetValue("GD.CT.lec2") = rst.Fields("GehLec2").value
                O.SetValue("GD.CT.thm1") = rst.Fields("GehThm1").value
                O.SetValue("GD.CT.wbf1") = rst.Fields("GehWbf1").value
                O.SetValue("GD.CT.thm2") = rst.Fields("GehThm2").value
                O.SetValue("GD.CT.wbf2") = rst.Fields("GehWbf2").value
            End If
            ' Closed and released here, before any further writes, so the recordset is not held
            ' open during the rest of the method.
            rst.Close()
            rst = Nothing
            Dim strDefThk As String = "0,6"
            If bThkPoint Then strDefThk = "0.6"
            ' Defaults are written only when no model box was found; each *Old variable records
            ' the material ID just written so it can be compared with the ID loaded at the start.
            If bCFMXOk = False Then
                Select Case PMID
                    Case 2
                        'PZP6___
                        O.SetValue("GD.CQ.thk1") = strDefThk
                        O.SetValue("GD.CQ.thk2") = strDefThk
                        O.SetValue("GD.CQ.thk3") = strDefThk
                        O.SetValue("GD.CQ.matid1") = 42
                        MatIDExtOld = CStr(42)
                        O.SetValue("GD.CQ.matid2") = 1
                        MatIDIntOld = CStr(1)
                        O.SetValue("GD.CQ.matid3") = 1
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 4
                        MatIDProfOld = CStr(4)
                        O.SetValue("GD.CQ.matid6") = 1
                        O.SetValue("GD.CQ.matid7") = 101
                        MatIDIsoOld = CStr(101)
                    Case 3
                        'PZL10___
                        O.SetValue("GD.CQ.thk1") = 1
                        O.SetValue("GD.CQ.thk2") = 1
                        O.SetValue("GD.CQ.thk3") = 1
                        O.SetValue("GD.CQ.matid1") = 42
                        MatIDExtOld = CStr(42)
                        O.SetValue("GD.CQ.matid2") = 1
                        MatIDIntOld = CStr(1)
                        O.SetValue("GD.CQ.matid3") = 1
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 4
                        MatIDProfOld = CStr(4)
                        O.SetValue("GD.CQ.matid6") = 1
                        O.SetValue("GD.CQ.matid7") = 104
                        MatIDIsoOld = CStr(104)
                    Case 4
                        'TPZP63
                        O.SetValue("GD.CQ.thk1") = strDefThk
                        O.SetValue("GD.CQ.thk2") = strDefThk
                        O.SetValue("GD.CQ.thk3") = strDefThk
                        O.SetValue("GD.CQ.matid1") = 42
                        MatIDExtOld = CStr(42)
                        O.SetValue("GD.CQ.matid2") = 1
                        MatIDIntOld = CStr(1)
                        O.SetValue("GD.CQ.matid3") = 1
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 151
                        MatIDProfOld = CStr(151)
                        O.SetValue("GD.CQ.matid6") = 1
                        O.SetValue("GD.CQ.matid7") = 101
                        MatIDIsoOld = CStr(101)
                    Case 5
                        'TPZL10___
                        O.SetValue("GD.CQ.thk1") = 1
                        O.SetValue("GD.CQ.thk2") = 1
                        O.SetValue("GD.CQ.thk3") = 1
                        O.SetValue("GD.CQ.matid1") = 42
                        MatIDExtOld = CStr(42)
                        O.SetValue("GD.CQ.matid2") = 1
                        MatIDIntOld = CStr(1)
                        O.SetValue("GD.CQ.matid3") = 1
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 151
                        MatIDProfOld = CStr(151)
                        O.SetValue("GD.CQ.matid6") = 1
                        O.SetValue("GD.CQ.matid7") = 104
                        MatIDIsoOld = CStr(104)
                    Case 6
                        'CASSETTA STD
                        O.SetValue("GD.CQ.thk1") = strDefThk
                        O.SetValue("GD.CQ.thk2") = strDefThk
                        O.SetValue("GD.CQ.thk3") = strDefThk
                        O.SetValue("GD.CQ.matid1") = 2
                        MatIDExtOld = CStr(2)
                        O.SetValue("GD.CQ.matid2") = 2
                        MatIDIntOld = CStr(2)
                        O.SetValue("GD.CQ.matid3") = 2
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 151
                        MatIDProfOld = CStr(151)
                        O.SetValue("GD.CQ.matid6") = 2
                        O.SetValue("GD.CQ.matid7") = 104
                    Case 7
                        'CASSETTA ALLU ALLU
                        O.SetValue("GD.CQ.thk1") = strDefThk
                        O.SetValue("GD.CQ.thk2") = strDefThk
                        O.SetValue("GD.CQ.thk3") = strDefThk
                        O.SetValue("GD.CQ.matid1") = 42
                        MatIDExtOld = CStr(42)
                        O.SetValue("GD.CQ.matid2") = 1
                        MatIDIntOld = CStr(1)
                        O.SetValue("GD.CQ.matid3") = 2
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 151
                        MatIDProfOld = CStr(151)
                        O.SetValue("GD.CQ.matid6") = 2
                        O.SetValue("GD.CQ.matid7") = 101
                    Case 8
                        'CASSETTA ALLU ALLU WITH ISO
                        O.SetValue("GD.CQ.thk1") = strDefThk
                        O.SetValue("GD.CQ.thk2") = strDefThk
                        O.SetValue("GD.CQ.thk3") = strDefThk
                        O.SetValue("GD.CQ.matid1") = 42
                        MatIDExtOld = CStr(42)
                        O.SetValue("GD.CQ.matid2") = 1
                        MatIDIntOld = CStr(1)
                        O.SetValue("GD.CQ.matid3") = 2
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 151
                        MatIDProfOld = CStr(151)
                        O.SetValue("GD.CQ.matid6") = 2
                        O.SetValue("GD.CQ.matid7") = 104

                    Case Else
                        'PZP6___ DEFAULT
                        O.SetValue("GD.CQ.thk1") = strDefThk
                        O.SetValue("GD.CQ.thk2") = strDefThk
                        O.SetValue("GD.CQ.thk3") = strDefThk
                        O.SetValue("GD.CQ.matid1") = 42
                        MatIDExtOld = CStr(42)
                        O.SetValue("GD.CQ.matid2") = 1
                        MatIDIntOld = CStr(1)
                        O.SetValue("GD.CQ.matid3") = 1
                        O.SetValue("GD.CQ.matid4") = 9
                        O.SetValue("GD.CQ.matid5") = 4
                        MatIDProfOld = CStr(4)
                        O.SetValue("GD.CQ.matid6") = 1
                        O.SetValue("GD.CQ.matid7") = 101
                        MatIDIsoOld = CStr(101)
                End Select
                ' For CFM line

                If MatIDExtOld <> MatIDExt Then bMDBoxChange &= vbCrLf & "Extenal: " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDExt) & " > " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDExtOld) & " "

                ' Each material whose loaded ID differs from the default just written adds a line
                ' "Label: loaded text > default text", both texts taken from MatTextL in tblMat.
                If MatIDIntOld <> MatIDInt Then bMDBoxChange &= vbCrLf & "Internal: " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDInt) & " > " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDIntOld) & " "
                If MatIDProfOld <> MatIDProf Then bMDBoxChange &= vbCrLf & "Profile: " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDProf) & " > " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDProfOld) & " "
                If MatIDIsoOld <> MatIDIso Then bMDBoxChange &= vbCrLf & "Isolation: " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDIso) & " > " & O.Lookup("MatTextL", "tblMat", "MatID=" & MatIDIsoOld) & " "
            Else
                'Modelbox exist
            End If
        End If

        ' iCalcAll is set only inside the ID 1 branch, so recalculation and the message happen
        ' only after a reset.
        If iCalcAll = 1 Then
            Dim ECMess As String = String.Empty
            ' Each unit type yields a comma-separated ID list, e.g. "3,7" flags units 3 and 7; an
            ' empty list is skipped, and a non-numeric entry makes CInt throw.
            For Each strUnit As String In UnitToCalculate
                Dim utls As String = O.Mkr.Mtu.GetCollectionIDsEx(strUnit)
                If utls <> "" Then
                    Dim strsIDs() As String = StringEx.Split(utls, ",", False)
                    For i = 0 To strsIDs.Length - 1
                        O.SetCalcFlagToCalc(strUnit, CInt(strsIDs(i)))
                    Next
                End If
            Next
            ' The model name and the material change lines are added only when a tblCasing row was
            ' found.
            If ThkStr.Length > 0 Then
                ECMess = "Casing data have been changed - Setting MoldelBox " & ThkStr
                If bMDBoxChange.Trim.Length > 0 Then ECMess = ECMess & vbCrLf & "Change: " & bMDBoxChange
            Else
                ECMess = "Casing data have been changed"
            End If
            ' The message is queued and then shown at once; the second text tells the user a
            ' recalculation is needed.
            O.AddError("GD", 1, ECMess, "A unit recalculation is necessary")
            O.ShowErrors()
        End If


        oArg.Command = "/OK /END"
        Return ""
        ' Out>
        ' '/KO   / END    With error
    End Function
#End Region
#Region " FUNCTION - FA_Msg "
    ''' <summary>
    ''' Item(1) becomes the message and Item(2) is passed as AddError's fourth argument; the method
    ''' returns True on every path that returns.
    ''' </summary>
    Function FA_Msg(ByVal oArg As Object) As Boolean
        ' C>
        '   Show a message with title
        '   Item(1) message
        '   Item(2) title
        ' P>
        ' %
        Dim Message As String = oArg.Item(1)
        Dim Title As String = oArg.Item(2)
        O.AddError("GD", 1, Message, Title)
        O.ShowErrors()
        oArg.Command = "/OK /END"
        Return True
        ' Out>
        ' '/OK /END   =true
        ' '/KO / END   =false
    End Function
#End Region

#Region " Option dialog Vano tecnico "
    ''' <summary>
    ''' Returns an empty string on every path; its only lasting effect is on SE.CAD.xVTStore.
    ''' </summary>
    Function B_VanoTOptionFrm(ByVal oArg As Object) As String
        Dim bRet As String = ""
        Dim sStoredSel As String = ""
        Dim DataReturned As String = ""

        'retrieve stored selection
        If O.ListID("SE.AC", "OUT.Code", "VanoT") Then
            sStoredSel = CStr(O.GetValue("SE.CAD.xVTStore"))
        End If

        ' Each AddItem gives a key, a label, a type (NUM for numbers, LBX for a list), a default
        ' value and, for lists, choices written as value;text joined by |.
        Dim mrp As New AclMkrTools.CSelectorEx    'multi row prod selector
        With mrp
            .AddItem("dDepth", "Depth of VT", "NUM", "200", "")
            .AddItem("dLDif", "Length difference to section length  [mm]", "NUM", "0", "")
            .AddItem("dPosX", "Move in air direction [mm]", "NUM", "0", "")
            .AddItem("iBott", "With bottom", "LBX", "0", "0;No|1;Yes")
            .AddItem("iDPan", "Double skin panel", "LBX", "0", "0;No|1;Yes")
            .AddItem("iCool", "With cooling", "LBX", "1", "0;No|1;Yes")
            .AddItem("iHeat", "With heating", "LBX", "0", "0;No|1;Yes")
            ' The earlier result string is passed back as the preset, so the dialog reopens with
            ' the user's last choices.
            DataReturned = .SelectData(O, "Select your technical cabinet optional", sStoredSel)
        End With
        'if user press cancel then return str empty but data in O are not cleared
        'a new value is write only if selected string is not empty
        If DataReturned <> "" Then O.SetValue("SE.CAD.xVTStore") = DataReturned
        Return bRet
    End Function
#End Region

    ''' <summary>
    ''' Looks for UVSTICKL in CO.AC but reads and writes SE.CAD.xuvstick; returns an empty string on
    ''' every path.
    ''' </summary>
    Function B_UVSTICK(ByVal oArg As Object) As String
        Dim sActualCode As String = String.Empty
        Dim sNewCode As String = String.Empty
        Dim DataReturned As String = String.Empty


        'retrieve stored selection
        If O.ListID("CO.AC", "OUT.Code", "UVSTICKL") Then
            sActualCode = CStr(O.GetValue("SE.CAD.xuvstick"))
        End If

        Dim mrp As New AclMkrTools.CSelectorEx    'multi row prod selector
        With mrp
            ' Single list with levels 1 and 2, defaulting to 2.
            .AddItem("iLevel", "UV Intensity Level", "LBX", "2", "1;L1 - Very High|2;L2 - High")
            DataReturned = .SelectData(O, "Select UV Intensity Level:", sActualCode)
        End With
        'if user press cancel then return str empty but data in O are not cleared
        'a new value is write only if selected string is not empty
        If DataReturned <> "" Then O.SetValue("SE.CAD.xuvstick") = DataReturned

        Return ""
    End Function

End Class
