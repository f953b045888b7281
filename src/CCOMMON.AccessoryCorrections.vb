' Holds handlers on CCOMMON that take a late-bound argument object, look up values by dotted
' string keys such as "SC12.Out.height", and either return a status code or string or queue
' accessory and room changes. The check handlers read the first argument item as an id and set
' oArg.Command to "/OK" or "/OK /END" before returning. The handlers that change accessories or
' rooms first call CPClear, then queue ACAdd, ACRemove or RTAdd calls. They then build a script
' with CPGetScript and run it once with ExecuteScript, returning 1 for True and -1 otherwise.
' Option Strict Off is needed because oArg is Object, its Item and Command members are late-bound,
' and several String values are compared with or stored into Integers.
Option Strict Off
Imports System.Net.Mail
Imports DrakeUI.Framework
Imports MControl
Imports ADODB
Imports System.Math
Imports DA_Titlebar.Titlebar

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Returns a code for the element whose id is in item 1: 1 by default, 0 or 2 for "recircle" or
    ''' "Bypass" elements under a PTD/PTDF parent, and 3 for "Fail-Safe" elements under any parent
    ''' type. A non-numeric or zero id skips every check and returns 1.
    ''' </summary>
    Public Function FA_checkJSRic(ByVal oArg As Object) As Object
        Dim sicArg As String
        Dim sID As Integer = 0
        Dim sicKz As String = String.Empty
        Dim typeKz As String = String.Empty
        Dim Ok As Integer = 1
        sicArg = oArg.Item(1)
        If IsNumeric(sicArg) Then
            sID = CInt(sicArg)
        End If

        If sID > 0 Then
            typeKz = O.GetValue("SE.OUT.classkz")
            sicKz = O.GetValue("SC" & sID & ".Out.classtx")

            If typeKz = "PTD" Or typeKz = "PTDF" Then
                ' Under PTD/PTDF, a "recircle" element gets 2 only when its ptag is exactly
                ' "/PTU=1" after trimming and fmode is not FABA_oiL_echt. Any other combination
                ' gives 0.
                If sicKz.Trim.StartsWith("recircle") Then
                    If (O.GetValue("SC" & sID & ".ptag").ToString.Trim = "/PTU=1") And O.GetValue("GD.DES.fmode") <> ListDat.FMode.FABA_oiL_echt Then
                        Ok = 2
                        oArg.Command() = "/OK"
                        Return Ok
                    Else
                        Ok = 0
                        oArg.Command() = "/OK"
                        Return Ok
                    End If
                End If

                ' A "Bypass" element depends only on fmode: 2 outside FABA_oiL_echt, 0 inside it.
                If sicKz.Trim.StartsWith("Bypass") Then
                    If O.GetValue("GD.DES.fmode") <> ListDat.FMode.FABA_oiL_echt Then
                        Ok = 2
                        oArg.Command() = "/OK"
                        Return Ok
                    Else
                        Ok = 0
                        oArg.Command() = "/OK"
                        Return Ok
                    End If
                End If
            End If
            ' Reached for every parent type, but under PTD/PTDF a "recircle" or "Bypass" text has
            ' already returned, so those never reach the Fail-Safe test.
            If sicKz.Trim.StartsWith("Fail-Safe") Then
                Ok = 3
                oArg.Command() = "/OK"
                Return Ok
            End If
        End If


        oArg.Command() = "/OK"
        Return Ok

    End Function

    ''' <summary>
    ''' Checks that an element's width and height fit a 160-unit grid and returns 0 if either
    ''' misses, else 1. Several early exits return 1 without any grid check: recircle under
    ''' PTD/PTDF, Bypass under RTC/RTCF, an OP class of "L", or a nonzero OP icon size.
    ''' </summary>
    Public Function FA_checkJS(ByVal oArg As Object) As Object
        Dim sicArg As String
        Dim sID As Integer = 0
        Dim Ok As Integer = 1
        Dim height As Integer = 0
        Dim width As Integer = 0
        Dim Icon_Height As Integer = 0
        Dim Icon_Width As Integer = 0
        Dim sicKz As String = String.Empty
        Dim typeKz As String = String.Empty
        Dim opType As String = String.Empty
        Dim lmq As Integer = 0
        Dim Rest As Integer = 0

        sicArg = oArg.Item(1)
        If IsNumeric(sicArg) Then
            sID = CInt(sicArg)
        End If

        If sID > 0 Then
            height = O.GetValue("SC" & sID & ".Out.height")
            width = O.GetValue("SC" & sID & ".Out.width")
            lmq = O.GetValue("SC" & sID & ".inp.lmq")
            typeKz = O.GetValue("SE.OUT.classkz")
            sicKz = O.GetValue("SC" & sID & ".Out.classtx")
            If typeKz = "PTD" Or typeKz = "PTDF" Then
                If sicKz.Trim.StartsWith("recircle") Then
                    oArg.Command() = "/OK"
                    Return Ok
                End If
            End If
            If typeKz = "RTC" Or typeKz = "RTCF" Then
                If sicKz.Trim.StartsWith("Bypass") Then
                    oArg.Command() = "/OK"
                    Return Ok
                End If
            End If

            ' An exception while reading the OP values is treated as no OP: empty class and zero
            ' icon size, so the grid check still runs.
            Try
                opType = O.GetValue("OP.Out.classkz")
                Icon_Width = O.GetValue("OP.INP.width")
                Icon_Height = O.GetValue("OP.INP.height")
            Catch ex As Exception
                opType = ""
                Icon_Width = 0
                Icon_Height = 0
            Finally
            End Try
            If opType = "L" Then
                oArg.Command() = "/OK"
                Return Ok
            End If
            If (Icon_Width <> 0) Or (Icon_Height <> 0) Then
                oArg.Command() = "/OK"
                Return Ok
            End If

            ' With lmq = 1 the width must satisfy (width + 20) mod 160 = 0 and the height (height
            ' + 40) mod 160 = 0. For example, width 310 becomes 300 and 300 - 10 + 30 = 320
            ' passes, while height 290 gives 330 mod 160 = 10, so the result is 0.
            If lmq = 1 Then
                ' 310 is the one value mapped down to 300 before the test. Without this step, 310
                ' - 10 + 30 = 330 would fail.
                If width = 310 Then
                    width = 300
                End If
                Rest = (width - 10 + 30) Mod 160
                If Rest <> 0 Then
                    Ok = 0
                End If
                Rest = (height + 10 + 30) Mod 160
                If Rest <> 0 Then
                    Ok = 0
                End If

            Else
                Rest = (width + 10 + 30) Mod 160
                If Rest <> 0 Then
                    Ok = 0
                End If
                If height = 310 Then
                    height = 300
                End If
                Rest = (height - 10 + 30) Mod 160
                If Rest <> 0 Then
                    Ok = 0
                End If

            End If
        End If

        oArg.Command() = "/OK"
        Return Ok

    End Function

    ''' <summary>
    ''' Adjusts microwave accessories on every RT in the collection from GD.MSR.active. The queued
    ''' changes run as one script, and the result is 1 only when that script returns True. An empty
    ''' collection gives -1 because con stays False.
    ''' </summary>
    Public Function SetMicroCorrect(ByVal oArg As Object) As Integer

        Dim actRT As String = CStr(O.Mkr.Mtu.GetCollectionIDsEx("RT"))
        Dim actGD As Integer = O.GetValue("GD.MSR.active")
        Dim con As Boolean = False
        If actRT <> "" Then
            Dim RTID() As String = StringEx.Split(actRT, ",")
            O.Scrp.CPClear()

            For i As Integer = 0 To RTID.Length - 1
                ' ListID results are compared with 0 below, with 0 meaning the accessory is
                ' absent.
                Dim actMicro_ID As Integer = O.ListID("RT" & RTID(i) & ".AC", "OUT.ID2", AC_Eigenschaften_IDS.Mikrowellengerät)
                Dim actMicro_WID As Integer = O.ListID("RT" & RTID(i) & ".AC", "OUT.ID2", AC_Eigenschaften_IDS.Mikr_in_Wand_integr)
                Dim AufID As Integer = O.GetValue("RT" & RTID(i) & ".OUT.revid")
                ' For Umluftgerät rooms with GD.MSR.active = 0, a Mikrowellengerät is added only
                ' when neither variant exists. With any other value, a plain one is removed and a
                ' wall-integrated one is added if missing.
                If AufID = ClsEigenschaftssatz.Eigenschaftssatz_IDs.Umluftgerät Then
                    If actGD = 0 Then
                        If actMicro_WID = 0 And actMicro_ID = 0 Then
                            O.Scrp.ACAdd("RT" & RTID(i), ListDat.AC_Eigenschaften_IDS.Mikrowellengerät, 1, "MICRO")
                        End If
                    Else
                        If actMicro_ID <> 0 Then O.Scrp.ACRemove("AC" & actMicro_ID)
                        If actMicro_WID = 0 Then
                            O.Scrp.ACAdd("RT" & RTID(i), ListDat.AC_Eigenschaften_IDS.Mikr_in_Wand_integr, 1, "MICROW")
                        End If
                    End If
                Else
                    ' Other rooms change only when GD.MSR.active is 1 and a plain Mikrowellengerät
                    ' is present. It is swapped for the wall-integrated variant, which is added
                    ' only if not already there.
                    If actGD = 1 Then

                        If actMicro_ID <> 0 Then
                            O.Scrp.ACRemove("AC" & actMicro_ID)
                            If actMicro_WID = 0 Then
                                O.Scrp.ACAdd("RT" & RTID(i), ListDat.AC_Eigenschaften_IDS.Mikr_in_Wand_integr, 1, "MICROW")
                            End If
                        End If
                    End If
                End If
            Next

            Dim sd As String = O.Scrp.CPGetScript
            con = O.ExecuteScript(sd)
        End If
        If con Then
            Return 1
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Copies the second RT id into the incdoor of the last "SG" element when it shares incdoor
    ''' with the first "SG" element. It returns 1 on every path, including exceptions, so callers
    ''' cannot tell whether anything changed.
    ''' </summary>
    Public Function SetObloCorrect(ByVal oArg As Object) As Integer
        Dim Res As Integer = 1
        Try
            Dim sc As String = O.GetValue("SE.SC")
            Dim sc_ID() As String = StringEx.Split(sc, ",")
            Dim RT As String = O.GetValue("SE.RT")
            Dim RT_ID() As String = StringEx.Split(RT, ",")
            Dim Tuer_id As Integer = 0
            Dim Oblo_ID As Integer = 0
            Dim left As Integer
            Dim right As Integer
            If RT = "" Or sc = "" Then
                Return Res
            End If
            ' At least two RT ids are needed, because the new incdoor value is taken from the
            ' second entry.
            If RT_ID.Count = 1 Then
                Return Res
            End If

            left = RT_ID(0)
            right = RT_ID(1)
            For i As Integer = 0 To sc_ID.Length - 1
                If O.GetValue("SC" & sc_ID(i) & ".OUT.classkz") = "SG" Then
                    ' The first SG element found is kept in Tuer_id. Each later SG overwrites
                    ' Oblo_ID, so with three SG elements the third one is the one changed.
                    If Tuer_id = 0 Then
                        Tuer_id = sc_ID(i)
                    Else
                        Oblo_ID = sc_ID(i)
                    End If
                End If
            Next
            If Tuer_id = 0 Or Oblo_ID = 0 Then
                Return Res
            End If
            ' When the two incdoor values already differ, nothing is written.
            If O.GetValue("SC" & Tuer_id & ".CAD.incdoor") <> O.GetValue("SC" & Oblo_ID & ".CAD.incdoor") Then
                Return Res
            End If
            O.SetValue("SC" & Oblo_ID & ".CAD.incdoor") = right
        Catch ex As Exception
            Res = 1
        End Try

        Return Res

    End Function
    ''' <summary>
    ''' Adds one microwave accessory to the active RT when a VF or VR neighbour is found, and
    ''' returns -1 when one already exists, the SE class is excluded, or no such neighbour exists.
    ''' </summary>
    Public Function SetMicroNearFan(ByVal oArg As Object) As Integer
        Dim con As Boolean = False
        Dim succesid As Integer = 0
        Dim PRL_kz As String = String.Empty
        Dim PRR_kz As String = String.Empty
        Dim Right As Boolean = False
        Dim Left As Boolean = False
        Dim Aufbautyp As String = String.Empty

        Dim rtid As Integer = O.GETACTID("RT")
        Dim MicroEig As Integer = O.ListID("RT" & rtid & ".AC", "OUT.ID2", AC_Eigenschaften_IDS.Mikrowellengerät)
        Dim MicroWEig As Integer = O.ListID("RT" & rtid & ".AC", "OUT.ID2", AC_Eigenschaften_IDS.Mikr_in_Wand_integr)
        If MicroEig <> 0 Or MicroWEig <> 0 Then
            Return -1
        End If
        ' Neighbours are read at offsets +1 and -1. A "+1" match sets Right and a "-1" match sets
        ' Left.
        PRL_kz = O.GetValue("UN.SE+1.OUT.classkz")
        PRR_kz = O.GetValue("UN.SE-1.OUT.classkz")
        Aufbautyp = O.GetValue("SE.OUT.classkz")
        If Aufbautyp = "PTD" OrElse Aufbautyp = "PTDF" OrElse Aufbautyp = "RT" OrElse Aufbautyp = "RTC" OrElse Aufbautyp = "RTCF" Then
            Return -1
        End If


        ' An "L" or "UM" neighbour is looked past once: the element two positions away is tested
        ' instead. Any other class, including "?", counts as no fan on that side.
        If PRL_kz = "VF" OrElse PRL_kz = "VR" Then
            Right = True
        ElseIf PRL_kz = "L" OrElse PRL_kz = "UM" Then
            PRL_kz = O.GetValue("UN.SE+2.OUT.classkz")
            If PRL_kz = "VF" OrElse PRL_kz = "VR" Then
                Right = True
            Else
                Right = False
            End If
        ElseIf PRL_kz = "?" Then
            Right = False
        Else
            Right = False
        End If
        If PRR_kz = "VF" OrElse PRR_kz = "VR" Then
            Left = True
        ElseIf PRR_kz = "L" OrElse PRR_kz = "UM" Then
            PRR_kz = O.GetValue("UN.SE-2.OUT.classkz")
            If PRR_kz = "VF" OrElse PRR_kz = "VR" Then
                Left = True
            Else
                Left = False
            End If
        ElseIf PRR_kz = "?" Then
            Left = False
        Else
            Left = False
        End If
        If (Right = False) And (Left = False) Then
            Return -1
        End If
        O.Scrp.CPClear()
        ' GD.MSR.active = 1 selects the wall-integrated variant. Any other value adds the plain
        ' Mikrowellengerät.
        If O.GetValue("GD.MSR.active") = 1 Then
            O.Scrp.ACAdd("RT" & rtid, ListDat.AC_Eigenschaften_IDS.Mikr_in_Wand_integr, 1, "MICROW")
        Else
            O.Scrp.ACAdd("RT" & rtid, ListDat.AC_Eigenschaften_IDS.Mikrowellengerät, 1, "MICRO")
        End If
        Dim sd As String = O.Scrp.CPGetScript
        con = O.ExecuteScript(sd)
        If con Then
            Return 1
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Adds a second RT of kind "B" to the active SE when exactly one exists. It then sets onside
    ''' and edge on the new RT.
    ''' </summary>
    Public Function AddDoorBackSide(ByVal oArg As Object) As Integer

        Dim rt As String = O.GetValue("SE.RT")
        Dim actGD As Integer = O.GetValue("GD.MSR.active")
        Dim aktSE As Integer = O.GETACTID("SE")
        Dim Con As Boolean = False
        Dim RT_ID() As String = StringEx.Split(rt, ",")
        Dim onside As String

        ' The air direction is read before the script runs, so the side is chosen from the state
        ' before the new RT exists.
        onside = O.ExecuteString("{MI:SEAIRDIR}")
        Dim left_right As Integer = 0

        ' An empty RT list or two or more RTs leave everything unchanged and return 1.
        If rt = "" Then Return 1
        If RT_ID.Count >= 2 Then Return 1

        left_right = RT_ID(0)
        O.Scrp.CPClear()
        O.Scrp.RTAdd("SE" & aktSE, "RT", "B", GD_Programm_ID.Rauminnenansicht_hell)
        Dim sd As String = O.Scrp.CPGetScript
        Con = O.ExecuteScript(sd)


        ' The RT list is re-read after the script so the new id can be found. It is the first id
        ' that differs from the original single one.
        rt = O.GetValue("SE.RT")
        RT_ID = StringEx.Split(rt, ",")
        For i As Integer = 0 To RT_ID.Length - 1
            If RT_ID(i) = left_right Then
                Continue For
            End If
            ' "R" maps onside to 1. "L" and any other value map it to 2.
            Select Case onside
                Case "L"
                    O.SetValue("RT" & RT_ID(i) & ".INP.onside") = 2
                Case "R"
                    O.SetValue("RT" & RT_ID(i) & ".INP.onside") = 1
                Case Else
                    O.SetValue("RT" & RT_ID(i) & ".INP.onside") = 2
            End Select
            O.SetValue("RT" & RT_ID(i) & ".INP.edge") = 1
            ' Only the first new RT is changed, then the loop stops.
            Exit For
        Next
        ' The onside and edge writes happen whether or not the script succeeded. Only the return
        ' value reflects ExecuteScript.
        If Con Then
            Return 1
        End If
        Return -1


    End Function
    ''' <summary>
    ''' Removes every Schlauchlänge_inkl_* accessory (75, 100, 125, 150 and 200 mm) from each CO in
    ''' the collection, then runs all removals as one script. It returns -1 when the collection is
    ''' empty or the script returns False.
    ''' </summary>
    Public Function SetExtendedCoil(ByVal oArg As Object) As Integer
        Dim actRT As String = CStr(O.Mkr.Mtu.GetCollectionIDsEx("CO"))
        Dim con As Boolean = False
        If actRT <> "" Then
            Dim RTID() As String = StringEx.Split(actRT, ",")
            O.Scrp.CPClear()

            For i As Integer = 0 To RTID.Length - 1
                Dim ID75 As Integer = O.ListID("CO" & RTID(i) & ".AC", "OUT.ID2", ListDat.AC_Eigenschaften_IDS.Schlauchlänge_inkl_75_mm)
                Dim ID100 As Integer = O.ListID("CO" & RTID(i) & ".AC", "OUT.ID2", ListDat.AC_Eigenschaften_IDS.Schlauchlänge_inkl_100_mm)
                Dim ID125 As Integer = O.ListID("CO" & RTID(i) & ".AC", "OUT.ID2", ListDat.AC_Eigenschaften_IDS.Schlauchlänge_inkl_125_mm)
                Dim ID150 As Integer = O.ListID("CO" & RTID(i) & ".AC", "OUT.ID2", ListDat.AC_Eigenschaften_IDS.Schlauchlänge_inkl_150_mm)
                Dim ID200 As Integer = O.ListID("CO" & RTID(i) & ".AC", "OUT.ID2", ListDat.AC_Eigenschaften_IDS.Schlauchlänge_inkl_200_mm)

                If ID75 <> 0 Then
                    O.Scrp.ACRemove("AC" & ID75)

                End If

                If ID100 <> 0 Then
                    O.Scrp.ACRemove("AC" & ID100)

                End If
                If ID125 <> 0 Then
                    O.Scrp.ACRemove("AC" & ID125)

                End If
                If ID150 <> 0 Then
                    O.Scrp.ACRemove("AC" & ID150)

                End If
                If ID200 <> 0 Then
                    O.Scrp.ACRemove("AC" & ID200)

                End If
            Next

            Dim sd As String = O.Scrp.CPGetScript
            con = O.ExecuteScript(sd)

        End If
        If con Then
            Return 1
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Marks the first CO of the parent SE for recalculation, based on the gap between the SE's
    ''' internal height and its first CO's height. It always ends with "/OK /END" and an empty
    ''' string.
    ''' </summary>
    Public Function FA_BA_Spal(ByVal oArg As Object) As String
        Dim Gen_Wert_Front As Integer
        Dim Offset As Integer = 0
        ' Item 1 arrives as "sc[@i='<id>'].inp.typ". Stripping both fixed parts leaves the id, and
        ' Val turns a non-numeric remainder into 0.
        Dim sicID As String = oArg.item(1)
        sicID = sicID.Replace("sc[@i='", "")
        sicID = sicID.Replace("'].inp.typ", "")
        Dim sID As Integer = Val(sicID)
        Dim seid As Integer = O.GetValue("SC" & sID & ".PID")
        Dim seSysSc As String = O.GetValue("SE" & seid & ".OUT.ClassKz")
        Dim drp As Integer = O.GetValue("SC" & sID & ".INP.drpid")
        Dim iIntHeight As Integer = O.GetValue("SE" & seid & ".OUT.intheight")


        ' Only WTK and ERC parents are handled, and they read the CO height from different keys.
        If seSysSc = "WTK" Or seSysSc = "ERC" Then
            If seSysSc = "WTK" Then
                Gen_Wert_Front = O.GetValue("SE" & seid & ".CO1.OUT.heightt")
            End If
            If seSysSc = "ERC" Then
                Gen_Wert_Front = O.GetValue("SE" & seid & ".CO1.OUT.KVT2.heightt")
            End If
            ' For example, intheight 2000 and CO height 1995 give Offset 5. Any negative Offset
            ' flags the first CO at once.
            Offset = iIntHeight - Gen_Wert_Front
            If Offset < 0 Then
                Dim coV As Integer = Val(Split(O.GetValue("SE" & seid & ".CO"), ",")(0))
                O.SetCalcFlagToCalc("CO", coV)
            End If

            ' KWS flags the CO when Offset is 10 or more, and RIS when it is below 10. A negative
            ' Offset with RIS flags the same CO twice.
            Select Case drp

                Case ListDat.drpType.KWS
                    If Offset >= 10 Then
                        Dim siV As Integer = Val(Split(O.GetValue("SE" & seid & ".CO"), ",")(0))
                        O.SetCalcFlagToCalc("CO", siV)
                    End If
                Case ListDat.drpType.RIS
                    If Offset < 10 Then
                        Dim siV As Integer = Val(Split(O.GetValue("SE" & seid & ".CO"), ",")(0))
                        O.SetCalcFlagToCalc("CO", siV)
                    End If
            End Select

        End If
        oArg.Command() = "/OK /END"

        Return ""
    End Function
    ''' <summary>
    ''' Returns the dropdown choices as "|#id;label" entries. In fmode FABA_oiL_echt the list lacks
    ''' its third entry.
    ''' </summary>
    Public Function DropDownCPTFabid(ByVal oArg As Object) As Object
        Dim para As String = oArg.Item(1)
        Dim para2 As String = oArg.Item(2)
        Dim auswahl As String = ""
        Dim FMode As Integer = O.GetValue("GD.DES.fmode")
        If FMode = ListDat.FMode.FABA_oiL_echt Then
            auswahl = "|#23;Recuperator|#111;Hoval"
        Else
            auswahl = "|#23;Recuperator|#111;Hoval|#225;ERI"
        End If
        oArg.Command() = "/OK /END"
        Return auswahl
    End Function

End Class
