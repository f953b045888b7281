' Reports manually shifted components and decides fan-related actions and values, reading every
' value as a keyed string through O. FA_ManualMove walks the sections listed in UN1.se and, if
' set, UN2.se. For each section it walks the section's CO, OP and SC lists and uses IsManualMove
' on the x, y and z offsets, adding one Italian line per moved axis. FA_FanGuard checks the one or
' two preceding sections and may build and run a script that adds an INLETVF item. FA_PTS_AfterFan
' tells whether a fan section comes before the current one. "?" marks an unset value throughout.
Imports System
Imports System.Windows.Forms
Imports System.Math
Imports Microsoft.VisualBasic
Imports ADODB
Imports airCalcMacroWrapper

Partial Class CCOMMON
''' <summary>
''' Returns the collected lines, or an empty string when no checked axis has an offset.
''' </summary>
Public Function FA_ManualMove(oArg As Object) As Object
  Dim sMsg As String = String.Empty
  Dim sTit As String = String.Empty
  Dim sTxt As String = String.Empty
  Dim sLft As String = String.Empty
  Dim sELV As String = String.Empty
  Dim sUni As String
  Dim vUni(-1) As String
  Dim vCO(-1) As String
  Dim vSC(-1) As String
  Dim vOP(-1) As String
  '-------------------------------------------------
  vUni = Split(O.GetValue("UN1.se"),",")
  ' The first pass uses the UN1.se list split above. The second pass swaps in UN2.se, unless it
  ' reads "?". In that case the loop ends, so only the first unit is reported.
  For nu = 1 To 2
    If nu = 2 Then
      If O.GetValue("UN2.se") <> "?" Then
        vUni = Split(O.GetValue("UN2.se"),",")
      Else
        Exit For
      End If
    End If
    '------------------------
    For Each sUni In vUni
      ' This prefix starts every line for the current section and is cleared after all of the
      ' section's components are done.
      sELV = " ◽ SEZIONE L" & O.GetValue("SE" & sUni & ".ds")
      sELV = sELV & " ▰▶ "
      ' SE
      If IsManualMove("SE",sUni,"x") Then sMsg = sMsg & sELV & "SE: " & O.Translate(O.GetValue("SE" & sUni & ".OUT.classtx")) & " ▰▶ campo X modificato manualmente di " & O.GetValue("SE" & sUni & ".INP.posx").ToString() & " mm" & vbNewLine
      If IsManualMove("SE",sUni,"y") Then sMsg = sMsg & sELV & "SE: " & O.Translate(O.GetValue("SE" & sUni & ".OUT.classtx")) & " ▰▶ campo Y modificato manualmente di " & O.GetValue("SE" & sUni & ".INP.posy").ToString() & " mm" & vbNewLine
      If IsManualMove("SE",sUni,"z") Then sMsg = sMsg & sELV & "SE: " & O.Translate(O.GetValue("SE" & sUni & ".OUT.classtx")) & " ▰▶ campo Z modificato manualmente di " & O.GetValue("SE" & sUni & ".INP.posz").ToString() & " mm" & vbNewLine
      'CO
      vCO = Split(O.GetValue("SE" & sUni & ".co"),",")
      ' Split of an empty string gives one empty element. A lone "" or "?" therefore means no
      ' components, and clearing the array stops lookups of keys such as "CO?.INP.posx".
      If vCO.Count = 1 AndAlso (vCO(0) = "" Or vCO(0) = "?") Then vCO = {}
      For Each sCO In vCO
        If IsManualMove("CO",sCO,"x") Then sMsg &= sELV & "CO: " & O.Translate(O.GetValue("CO" & sCO & ".OUT.classtx")) & " ▰▶ campo X modificato manualmente di " & O.GetValue("CO" & sCO & ".INP.posx") & " mm" & vbNewLine
        If IsManualMove("CO",sCO,"y") Then sMsg &= sELV & "CO: " & O.Translate(O.GetValue("CO" & sCO & ".OUT.classtx")) & " ▰▶ campo Y modificato manualmente di " & O.GetValue("CO" & sCO & ".INP.posy") & " mm" & vbNewLine
        If IsManualMove("CO",sCO,"z") Then sMsg &= sELV & "CO: " & O.Translate(O.GetValue("CO" & sCO & ".OUT.classtx")) & " ▰▶ campo Z modificato manualmente di " & O.GetValue("CO" & sCO & ".INP.posz") & " mm" & vbNewLine
          ' SC LINK CO
        vSC = Split(O.GetValue("CO" & sCO & ".sc"),",")
        If vSC.Count = 1 AndAlso (vSC(0) = "" Or vSC(0) = "?") Then vSC = {}
        ' SC items linked to each CO are checked inside the CO loop, so their lines follow that
        ' CO's own lines.
        For Each sSC In vSC
          If IsManualMove("SC",sSC,"x") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo X modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posx") & " mm" & vbNewLine
          If IsManualMove("SC",sSC,"y") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo Y modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posy") & " mm" & vbNewLine
          If IsManualMove("SC",sSC,"z") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo Z modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posz") & " mm" & vbNewLine
        Next
        ' Resetting here means a CO with no SC list never reuses the previous CO's items.
        vSC = {}
      Next
      'OP
      vOP = Split(O.GetValue("SE" & sUni & ".op"),",")
      If vOP.Count = 1 AndAlso (vOP(0) = "" Or vOP(0) = "?") Then vOP = {}
      For Each sOP In vOP
        ' OP lines are labelled with GetValueF of OUT.airtyp rather than a translated OUT.classtx.
        If IsManualMove("OP",sOP,"x") Then sMsg &= sELV & "OP: " & O.GetValueF("OP" & sOP & ".OUT.airtyp") & " ▰▶ campo X modificato manualmente di " & O.GetValue("OP" & sOP & ".INP.posx") & " mm" & vbNewLine
        If IsManualMove("OP",sOP,"y") Then sMsg &= sELV & "OP: " & O.GetValueF("OP" & sOP & ".OUT.airtyp") & " ▰▶ campo Y modificato manualmente di " & O.GetValue("OP" & sOP & ".INP.posy") & " mm" & vbNewLine
        If IsManualMove("OP",sOP,"z") Then sMsg &= sELV & "OP: " & O.GetValueF("OP" & sOP & ".OUT.airtyp") & " ▰▶ campo Z modificato manualmente di " & O.GetValue("OP" & sOP & ".INP.posz") & " mm" & vbNewLine
          ' SC LINK OP
        vSC = Split(O.GetValue("OP" & sOP & ".sc"),",")
        If vSC.Count = 1 AndAlso (vSC(0) = "" Or vSC(0) = "?") Then vSC = {}
        For Each sSC In vSC
          If IsManualMove("SC",sSC,"x") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo X modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posx") & " mm" & vbNewLine
          If IsManualMove("SC",sSC,"y") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo Y modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posy") & " mm" & vbNewLine
          If IsManualMove("SC",sSC,"z") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo Z modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posz") & " mm" & vbNewLine
        Next
        vSC = {}
      Next
      vOP = {}
      ' SC items tied directly to the section are checked last, after its CO and OP branches.
      vSC = Split(O.GetValue("SE" & sUni & ".sc"),",")
      If vSC.Count = 1 AndAlso (vSC(0) = "" Or vSC(0) = "?") Then vSC = {}
        ' SC LINK SE
      For Each sSC In vSC
        If IsManualMove("SC",sSC,"x") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo X modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posx") & " mm" & vbNewLine
        If IsManualMove("SC",sSC,"y") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo Y modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posy") & " mm" & vbNewLine
        If IsManualMove("SC",sSC,"z") Then sMsg &= sELV & "SC: " & O.Translate(O.GetValue("SC" & sSC & ".OUT.classtx")) & " ▰▶ campo Z modificato manualmente di " & O.GetValue("SC" & sSC & ".INP.posz") & " mm" & vbNewLine
      Next
      vSC = {}
      sELV = String.Empty
    Next
  Next nu
  ' FINISH
  Return sMsg
End Function
''' <summary>
''' Only the prefixes CO, SE, SC and OP are accepted. Any other returns False without reading a
''' value. The key is built as, for example, "SC12.INP.posz".
''' </summary>
Public Function IsManualMove(typeCO As String, numbCO As String, pos As String) As Boolean
  Dim blR As Boolean = False   
  Dim s As String = "CO"   
  Select Case typeCO   
    Case "CO"   
      s = "CO"   
    Case "SE"   
      s = "SE"   
    Case "SC"   
      s = "SC"   
    Case "OP"   
      s = "OP"   
    Case Else   
      Return blR   
  End Select   
  ' The test is on exact text. "?" and "0" mean not moved, while a value such as "0.0" or "-5"
  ' counts as moved.
  If O.GetValue(s & numbCO & ".INP.pos" & pos).ToString() <> "?" AndAlso O.GetValue(s & numbCO & ".INP.pos" & pos).ToString() <> "0" Then blR = True   
  Return blR   
End Function
''' <summary>
''' Always returns False. Its only effect is the script run at the end when a condition matched.
''' </summary>
Public Function FA_FanGuard(oArg As Object) As Object  
  Dim result As Boolean = False  
  Dim verNV As Boolean = False
  ' When this query returns "1", verNV blocks every later condition from setting result.
  If O.ExecuteString("{MI:LISTTEST;CO.AC;OUT.textext;INLETVF}") = "1" Then verNV = True
  ' Without a previous section there is nothing to inspect.
  If O.ExecuteString("{MI:PREVSE}") = "" Then Return result
  ' direct connection args command
  If O.GetValue("UN.SE-1.OUT.classkz") = "F" AndAlso O.GetValue("UN.SE-1.CO1.OUT.classkz") = "CFH" Then   
    If verNV = False Then result = True
  End If
  If O.GetValue("UN.SE-1.OUT.classkz") = "F" AndAlso O.GetValue("UN.SE-1.CO1.OUT.classkz") = "CFT" Then 
    If O.GetValue("UN.SE-1.CO1.OUT.fhnd") = "1" Then
      If verNV = False Then result = True
    End If
  End If
  If O.GetValue("UN.SE-1.OUT.classkz") = "FTH" Then 
    If O.GetValue("UN.SE-1.CO2.OUT.fhnd") = "1" Then
      If verNV = False Then result = True
    End If
  End If
  ' backward connection args command
  ' aggiunte condizioni SE-2 = F/FTH
  If O.GetValue("UN.SE-2.OUT.classkz") <> "?" Then
    If O.GetValue("UN.SE-2.OUT.classkz") = "F" AndAlso O.GetValue("UN.SE-2.CO1.OUT.classkz") = "CFH" Then   
      Select Case O.GetValue("UN.SE-1.OUT.classkz")  
        Case "L","UM"  
        If verNV = False Then result = True
      End Select  
    End If 
    If O.GetValue("UN.SE-2.OUT.classkz") = "F" AndAlso O.GetValue("UN.SE-2.CO1.OUT.classkz") = "CFT" Then   
      Select Case O.GetValue("UN.SE-1.OUT.classkz")  
        Case "L","UM"  
          If O.GetValue("UN.SE-2.CO1.OUT.fhnd") = "1" Then
            If verNV = False Then result = True
          End If
      End Select  
    End If  
    If O.GetValue("UN.SE-2.OUT.classkz") = "FTH" Then  
      Select Case O.GetValue("UN.SE-1.OUT.classkz")  
        Case "L","UM"  
          If O.GetValue("UN.SE-2.CO2.OUT.fhnd") = "1" Then
            If verNV = False Then result = True
          End If
      End Select  
    End If  
  End If
  ' add FANGUARD CO active
  If result = True Then
    ' The script buffer is cleared first, so the run script holds only this single add on the CO
    ' number returned by GETACTID.
    O.Scrp.CPClear()
    O.Scrp.ACAdd("CO" & O.ExecuteString("{MI:GETACTID;CO}"),1167,1,"INLETVF","")
    Dim scr As String = O.Scrp.CPGetScript()
    O.ExecuteScript(scr)
  End If
  Return False  
End Function
''' <summary>
''' The first argument item is a mode flag that selects the kind of return value.
''' </summary>
Public Function FA_PTS_AfterFan(oArg As Object) As Object
Dim value As Integer = 0
Dim sFlag As String = string.Empty
Dim sVar As String = string.Empty
Dim sSEZ As String = string.Empty
Dim bIsFan As Boolean = False
  
sFlag = oArg.Item(1)
sSEZ = O.GetValue("SE.OUT.classkz")
sVar = O.GetValue("UN.SE-1.OUT.classkz")
' A fan counts if SE-1 is VF or VR, or if SE-1 is L, UM or UL and SE-2 is VF or VR.
Select Case sVar
  Case "VF","VR"
    bIsFan = True
  Case "L", "UM", "UL"
    sVar = O.GetValue("UN.SE-2.OUT.classkz")
    Select Case sVar
      Case "VF","VR"
        bIsFan = True
      Case Else
        bIsFan = False
    End Select
  Case "?" 
    bIsFan = False
  Case Else
    bIsFan = False
End Select
' These classes of the current section cancel the result, whatever precedes it.
Select Case sSEZ
  Case "S","DB","WTE","FR","PTD","PTDF","RT","RTCF","RTC"
    bIsFan = False
End Select
' With no fan, a Boolean False is returned in every mode.
If bIsFan = False Then
  Return bIsFan
End If
' The flag is lower-cased, so matching ignores case. For example, SE-1 "L", SE-2 "VR", current "X"
' and flag "Value" return 7. The flag "test" returns True, and any other flag returns 0.
Select Case sFlag.ToLower
  Case "test"
    Return True
  Case "value"
    value = 7
  Case Else
    value = 0
End Select
Return value
End Function
End Class
