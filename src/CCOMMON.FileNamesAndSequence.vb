' Helpers a host calls with an argument object: each reads values through O, computes a result and
' sets oArg.Command before returning it. getSeAnticipi maps a class code to a two-letter group,
' and MakeFileNameEx builds a report file name from header fields. DSCalc derives a sequence
' number from the DS entries, and IsEsterna tests certificate and roof-list conditions.
' GDCorrectMD rewrites the GD.CQ thickness and material values and flags GD for recalculation when
' a thickness changes. None of them keeps state between calls; all values come from O at call
' time.
Imports System.Windows.Forms
Imports DrakeUI.Framework

Partial Friend Class CCOMMON
    ''' <summary>
    ''' Maps se.out.classkz to a group code, for example "RTCF" gives "RE". oArg is used only to set
    ''' its Command.
    ''' </summary>
    Public Function getSeAnticipi(ByVal oArg As Object) As String
        Dim sArg As String = O.GetValue("se.out.classkz")
        Dim risultato As String = String.Empty
        Select Case sArg
            Case "WTH", "WTK", "ERC", "ERH"
                risultato = "BA"
            Case "VR", "VF"
                risultato = "VL"
            Case "F", "FTH"
                risultato = "FI"
            Case "WTE"
                risultato = "BX"
            Case "RTC", "RTCF", "PTD", "PTDF"
                risultato = "RE"
            Case "DB", "WB"
                risultato = "UM"
            Case "S"
                risultato = "FS"
            ' Codes not listed, including an empty value, give an empty string.
            Case Else
                risultato = ""
        End Select
        oArg.Command = "/OK"
        getSeAnticipi = risultato
    End Function

    ''' <summary>
    ''' Items 1 to 3 of oArg are the fallback name, the report type and the report number.
    ''' </summary>
    Function MakeFileNameEx(ByVal oArg As Object) As String
        oArg.Command = "/OK /END"
        Dim sDest As String = oArg.Item(1)
        Dim sType As String = oArg.Item(2)
        Dim iRep As String = oArg.Item(3)

        Dim sDisegno As String = String.Empty
        Dim ris As String = String.Empty

        Dim sProID As String = O.GetValue("HDR.PRO.OID")
        Dim sPosID As String = O.GetValue("HDR.POS.PosID")
        Dim sDescr As String = O.GetValue("HDR.POS.descr")
        Dim sPosZn As String = O.GetValue("HDR.POS.poszn")
        ' The lookup result decides which field follows the position and project IDs.
        Dim levelocc As Integer = O.ExecuteString("{MI:LOOKUP;OfiLicMain;tblOffice;OfiLicID={HDR.SLC.slcid}}")


        ' Missing IDs are written as placeholders so the name keeps its position and project
        ' slots.
        If sPosID = "" Then
            sDisegno = sDisegno & "NOPOSID" & "_"
        Else
            sDisegno = sDisegno & sPosID & "_"
        End If

        If sProID = "" Then
            sDisegno = sDisegno & "NOPROJID" & "_"
        Else
            sDisegno = sDisegno & sProID & "_"
        End If

        ' Level 2 appends the zone and jumps to mgn, skipping the description; other levels append
        ' the description instead. For example, PosID "P1", empty project ID, level 2 and zone "Z"
        ' give "P1_NOPROJID_Z_".
        If levelocc <> 2 Then
        Else
            If sPosZn = "" Then
                sDisegno = sDisegno & ""
            Else
                sDisegno = sDisegno & sPosZn & "_"
            End If
            GoTo mgn
        End If

        If sDescr = "" Then
            sDisegno = sDisegno & ""
        Else
            sDisegno = sDisegno & sDescr & "_"
        End If

mgn:
        ' The type is compared upper-cased, so "per" works like "PER". Continuing the example,
        ' type PER with report 24 gives "P1_NOPROJID_Z_TECH_GRAPH".
        Select Case sType.ToUpperInvariant
            Case "PER" 'Type="PER"
                Select Case iRep
                    Case 24
                        ris = sDisegno & "TECH_GRAPH"
                    Case Else
                        ris = sDisegno & "TECH" 'Disegno tecnico
                End Select
            Case "MOL"
                ris = sDisegno & "DIA_HX"
            Case "PRS"
                Select Case iRep
                    Case 22
                        ris = sDisegno & "PRICE_MSR"
                    Case 16
                        ris = sDisegno & "PRICE_SUM"
                    Case 21
                        ris = sDisegno & "PRICE_MAT"
                    Case Else
                        ris = sDisegno & "PRICE"
                End Select
            Case "WTG"
                ris = sDisegno & "WEIGHT"
            Case "CAD"
                ris = sDisegno & "DRAW"
            ' An unknown type returns item 1 unchanged, and the prefix built above is dropped.
            Case Else
                ris = sDest
        End Select

        MakeFileNameEx = ris

    End Function

    ''' <summary>
    ''' Item 1 is a base number, where 9999 means derive it from the DS entries, and item 2 is an
    ''' offset, where 99 means choose 0 or 1 automatically.
    ''' </summary>
    Public Function DSCalc(ByVal oArg As Object) As Integer
        Dim n0 As Integer = oArg.Item(1)
        Dim n1 As Integer = oArg.Item(2)
        ' nTot starts at 9999, which is what returns if the code throws before assigning it.
        Dim nTot As Integer = 9999
        Dim l As Integer = O.GetValue("DS.OUT.lfd")
        Dim sDS As String = O.GetValue("GD.DS")
        Dim sl() As String = sDS.Split(",")
        Dim iDS As String = String.Empty
        Dim check As Integer = 0
        Dim iSE As Integer = 0

        Try
            If n0 = 9999 Then

                ' One DS index is read per comma-separated entry of GD.DS, numbered from 1 as DS1,
                ' DS2 and so on.
                For I As Integer = 1 To sl.Length
                    iDS = O.GetValue("DS" & I & ".OUT.seids")
                    If iDS = "PTD" Or iDS = "PTDF" Or iDS = "RTC" Or iDS = "RTCF" Then
                        iSE = O.GetValue("DS" & I & ".SE")

                        ' check keeps the lfd of the last qualifying entry, because later matches
                        ' overwrite earlier ones.
                        If O.ExecuteString("{MI:LISTTEST;SE" & iSE & ".SC;OUT.classkz;SSP}") <> 0 Then
                            check = O.GetValue("DS" & I & ".OUT.lfd")
                        End If
                    End If
                Next

                If check = 0 Then

                    If n1 = 99 Then
                        n1 = 0
                    End If

                    nTot = l
                Else
                    ' Example: l = 5, check = 3 and n1 = 99 give n1 = 0 and nTot = 6. With l = 3
                    ' and check = 5, n1 becomes 1 and the result is 4.
                    If l > check Then

                        If n1 = 99 Then
                            n1 = 0
                        End If

                        nTot = l + 1
                    Else
                        If n1 = 99 Then
                            n1 = 1
                        End If

                        nTot = l
                    End If

                End If

            Else
                If n1 = 99 Then
                    n1 = 0
                End If

                nTot = n0

            End If
            ' The offset is added in every branch, so an explicit n1 other than 99 always shifts
            ' the result.
            nTot = nTot + n1

        Catch ex As Exception
            ' The error is only shown to the user, and the function still returns the current
            ' nTot.
            MsgBox(ex.Message, vbInformation, "Funzione DSCalc")
        End Try

        oArg.Command = "/OK"

        DSCalc = nTot
    End Function



    ''' <summary>
    ''' Returns True when any condition selected by item 1 holds. "N" tests only the ROOF list, and
    ''' "I" tests only the ROOFS list.
    ''' </summary>
    Public Function IsEsterna(ByVal oArg As Object)
        Dim sArg As String = oArg.Item(1)
        Dim bRes As Boolean = False

        Dim sCerid As String = O.GetValue("GD.CER.id")
        Dim sR As String = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOF}")
        Dim sRS As String = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.Code;ROOFS}")

        Select Case sArg
            ' In Visual Basic an empty string equals Nothing, so "" also lands here. This case and
            ' Case Else test the same three conditions.
            Case Is = Nothing
                If sCerid = "3" Then bRes = True
                If sR <> "0" Then bRes = True
                If sRS <> "0" Then bRes = True
            Case Is = "N"
                If sR <> "0" Then bRes = True
            Case Is = "I"
                If sRS <> "0" Then bRes = True
            Case Else
                If sCerid = "3" Then bRes = True
                If sR <> "0" Then bRes = True
                If sRS <> "0" Then bRes = True
        End Select
        Return bRes

    End Function

#Region "Valida spessori"
    ''' <summary>
    ''' Returns whether matid7 was changed from 102 to 104, which happens for every user except the
    ''' two IDs listed.
    ''' </summary>
    Public Function GDCorrectMD(ByVal oArg As Object)

        Dim bMatid7Switched As Boolean = False
        Dim sSapMD As Boolean = False

        Dim activeUser As String = O.GetValue("HDR.USR.usrid")

        Dim sThk1 As String = O.GetValue("GD.CQ.thk1")
        Dim sThk2 As String = O.GetValue("GD.CQ.thk2")
        Dim sThk3 As String = O.GetValue("GD.CQ.thk3")
        Dim sMatid7 As Integer = O.GetValue("GD.CQ.matid7")

        Dim tpType As Integer = O.GetValue("GD.CT.ID")
        Dim vig As Boolean = False
        ' If any thickness contains a dot, only the dot-decimal forms are matched below, so a
        ' comma-written value is then left untouched.
        If sThk1.ToString.Contains(".") Then vig = True
        If sThk2.ToString.Contains(".") Then vig = True
        If sThk3.ToString.Contains(".") Then vig = True

        If sMatid7 = 102 Then
            If activeUser <> "90001" And activeUser <> "90002" Then
                O.SetValue("GD.CQ.matid7") = 104
                bMatid7Switched = True
            End If
        End If

        If vig = False Then

            ' Thicknesses 0,8 become 0,6, and 1,2 or 1,5 become 1. Any other value is kept.
            Select Case sThk1
                Case Is = "0,8"
                    O.SetValue("GD.CQ.thk1") = "0,6"
                    sSapMD = True
                Case Is = "1,2"
                    O.SetValue("GD.CQ.thk1") = "1"
                    sSapMD = True
                Case Is = "1,5"
                    O.SetValue("GD.CQ.thk1") = "1"
                    sSapMD = True
                Case Else
                    'Do Nothing
            End Select
            Select Case sThk2
                Case Is = "0,8"
                    O.SetValue("GD.CQ.thk2") = "0,6"
                    sSapMD = True
                Case Is = "1,2"
                    O.SetValue("GD.CQ.thk2") = "1"
                    sSapMD = True
                Case Is = "1,5"
                    O.SetValue("GD.CQ.thk2") = "1"
                    sSapMD = True
                Case Else
                    'Do Nothing
            End Select

            Select Case sThk3
                Case Is = "0,8"
                    O.SetValue("GD.CQ.thk3") = "0,6"
                    sSapMD = True
                Case Is = "1,2"
                    O.SetValue("GD.CQ.thk3") = "1"
                    sSapMD = True
                Case Is = "1,5"
                    O.SetValue("GD.CQ.thk3") = "1"
                    sSapMD = True
                Case Else
                    'Do Nothing
            End Select
        Else
            ' These are the same replacements as in the comma branch, written with a dot as the
            ' decimal separator.
            Select Case sThk1
                Case Is = "0.8"
                    O.SetValue("GD.CQ.thk1") = "0.6"
                    sSapMD = True
                Case Is = "1.2"
                    O.SetValue("GD.CQ.thk1") = "1"
                    sSapMD = True
                Case Is = "1.5"
                    O.SetValue("GD.CQ.thk1") = "1"
                    sSapMD = True
                Case Else
                    'Do Nothing
            End Select
            Select Case sThk2
                Case Is = "0.8"
                    O.SetValue("GD.CQ.thk2") = "0.6"
                    sSapMD = True
                Case Is = "1.2"
                    O.SetValue("GD.CQ.thk2") = "1"
                    sSapMD = True
                Case Is = "1.5"
                    O.SetValue("GD.CQ.thk2") = "1"
                    sSapMD = True
                Case Else
                    'Do Nothing
            End Select

            Select Case sThk3
                Case Is = "0.8"
                    O.SetValue("GD.CQ.thk3") = "0.6"
                    sSapMD = True
                Case Is = "1.2"
                    O.SetValue("GD.CQ.thk3") = "1"
                    sSapMD = True
                Case Is = "1.5"
                    O.SetValue("GD.CQ.thk3") = "1"
                    sSapMD = True
                Case Else
                    'Do Nothing
            End Select
        End If

        ' GD is flagged for recalculation only when a thickness was rewritten; a matid7 change
        ' alone does not set the flag.
        If sSapMD = True Then
            O.SetCalcFlagToCalc("GD", 0)
        End If
        oArg.Command = "/OK"
        GDCorrectMD = bMatid7Switched
    End Function
#End Region

End Class
