' Builds Model Box designation strings for a requested type code from values read through
' O.GetValue. FA_CertHC maps material ids, thicknesses and an slcid group to a fixed label.
' FA_ModelBox passes its first argument item to FA_I_ModelBox. FA_I_ModelBox builds a composite
' key, looks it up in xtblModelBox under a profile picked from slcid and usrid, and adds a suffix
' for the type code. Most failures come back as return strings such as "ERROR", "1" or "0", not as
' exceptions.
Partial Friend Class CCOMMON

    ' 中古空気機器 Model Box選定
    Public Function FA_CertHC(ByVal oArg As Object)
        Dim [cType] As String = String.Empty
        Dim cOutput As String = String.Empty
        Dim cMatid7 As Object              'Tanto Hodai
        Dim val5 As Object
        Dim nMatid1 As Integer     'Hodai Form 1
        Dim nMatid2 As Integer     'Hodai Form 2
        Dim dThk1 As Double        'Kenbai Header Thickness 1
        Dim dThk2 As Double        'Kenbai Header Thickness 2
        Dim cSLCID As String = String.Empty 'Slc Ctrl Table
        Dim cD As String = String.Empty    'hodai Certain D
        Dim cT As String = String.Empty    'hodai Certain T
        Dim cd2 As String = String.Empty   'hodai Certain D (Remote)
        Dim cTB As String = String.Empty   'hodai Certain TB
        Dim cL1 As String = String.Empty
        Dim cL2 As String = String.Empty
        Dim Cd1test As Boolean = False
        Dim Cd2test As Boolean = False
        Dim Cd3test As Boolean = False
        Dim Ctb11 As Boolean = False
        Dim Ct2test As Boolean = False

        ' Input Reference
        [cType] = CStr(oArg.Item(1))              ' Typeコード
        cOutput = CStr(oArg.Item(2))            ' Type印刷コード (xOUT_Z_CDへ書き込む際に使う場合がある)

        ' Get 標準筐体
        cMatid7 = O.GetValue("GD.CQ.matid7")
        val5 = O.GetValue("GD.CQ.matid5")
        nMatid1 = CType(O.GetValue("GD.CQ.matid1"), Integer)
        nMatid2 = CType(O.GetValue("GD.CQ.matid2"), Integer)
        dThk1 = CType(O.GetValue("GD.CQ.thk1"), Double)
        dThk2 = CType(O.GetValue("GD.CQ.thk2"), Double)
        ' Get PID of Kenbai
        If Not cOutput Is Nothing Then
            cSLCID = cOutput
        Else
            cSLCID = CStr(O.GetValue("HDR.SLC.slcid"))
        End If

        ' Set Unit Certain
        Select Case cMatid7
            Case 101
                cD = "D1"
                cT = "T2"
                cd2 = "PZP"
                cL1 = "L1"
                cL2 = "L2"
            Case 102
                cD = "D3"
                cT = "T3"
                cd2 = "PZL"
                cL1 = "L3"
                cL2 = "L3"
            Case 104
                cD = "D2"
                cT = "T2"
                cd2 = "PZL"
                cL1 = "L3"
                cL2 = "L3"
            Case Else
                cD = ""
                cT = ""
                cd2 = ""
        End Select
        ' matid5 values fall into pairs, where 4/171 and 16/172 give TB3 and 151/173 and 153/174
        ' give TB2; Ctb11 flags the TB2 pairs and is a condition in the matid7 branches below.
        Select Case val5
            Case 4, 171
                cTB = "TB3"
                Ctb11 = False
            Case 16, 172
                cTB = "TB3"
                Ctb11 = False
            Case 151, 173
                cTB = "TB2"
                Ctb11 = True
            Case 153, 174
                cTB = "TB2"
                Ctb11 = True
            Case Else
                cTB = ""
        End Select
        ' Select Type
        If cSLCID = "11014" Then
            Select Case [cType]
                Case "DX"
                    FA_CertHC = cD
                Case "TX"
                    FA_CertHC = cT
                Case "TBX"
                    FA_CertHC = cTB
                Case "ATPGP"
                    FA_CertHC = "ATPGP"
                Case "CAL400"
                    FA_CertHC = "L1"
                Case "CAL700"
                    FA_CertHC = "L1"
                Case Else
                    FA_CertHC = ""
            End Select
        ElseIf cSLCID = "19996" OrElse cSLCID = "19997" OrElse cSLCID = "19998" OrElse cSLCID = "19999" Then
            Select Case [cType]
                Case "DX"
                    FA_CertHC = "D1(M)"
                Case "TX"
                    FA_CertHC = "T2(M)"
                Case "TBX"
                    FA_CertHC = "TB2(M)"
                Case "ATPGP"
                    FA_CertHC = cd2 & " (Model Box Name)"
                Case "CAL400"
                    FA_CertHC = "L3(R)"
                Case "CAL700"
                    FA_CertHC = "L3(R)"
                Case Else
                    FA_CertHC = ""
            End Select

            ' Inside this block only a DX result keeps its default, so ATPGP, CAL400 and CAL700
            ' stay empty unless a matid7 branch assigns them; TX and TBX skip the block.
            If [cType] = "ATPGP" Or [cType] = "CAL400" Or [cType] = "CAL700" Or [cType] = "DX" Or [cType] = "ERROR" Then
                If [cType] <> "DX" Then FA_CertHC = ""

                'エラー判定用で"1"を返す（実装されていないみたい）
                If [cType] = "ERROR" Then FA_CertHC = "1"

                ' matid1 sets the D-group flags: 1, 5 and 42 set Cd1test, 2 and 3 set Cd2test, and
                ' 4 sets Cd3test.
                Select Case nMatid1
                    Case 1, 5, 42 ' D1
                        Cd1test = True
                    Case 2, 3     ' D2
                        Cd2test = True
                    Case 4        ' D3
                        Cd3test = True
                    Case Else
                        Cd1test = False
                        Cd2test = False
                End Select

                ' matid2 values 1, 5 and 300 keep the flags; any value other than 1, 2, 3, 5 and
                ' 300 clears Cd1test and Cd2test only if Cd1test was set, and clears Cd3test
                ' unless it is 4, e.g. matid1=4 with matid2=7 clears Cd3test.
                Select Case nMatid2
                    Case 1, 5, 300 'T1
                    Case 2, 3      'T2
                        Ct2test = True
                    Case Else
                        If Cd1test = True Then
                            Cd1test = False
                            Cd2test = False
                        End If

                        If nMatid2 = 4 Then
                        Else
                            Cd3test = False
                        End If
                End Select


                ' Example: matid1=2, matid2=2, thk1=0.8, thk2=0.6, matid5=4 set Cd2test with Ctb11
                ' False, so ATPGP gives "PZP" and CAL400 gives "L1(R)".
                If cMatid7 = 101 Then 'D1L1T2 2k
                    If (Cd1test = True Or Cd2test = True) And dThk1 < 1 And dThk2 < 1 Then
                        If Ctb11 = True Then
                            If [cType] = "ERROR" Then FA_CertHC = "0"
                            If [cType] = "ATPGP" Then FA_CertHC = "ATPGP"
                            If [cType] = "CAL400" Or [cType] = "CAL700" Then FA_CertHC = "L1(M)"
                        Else
                            If [cType] = "ERROR" Then FA_CertHC = "0"
                            If [cType] = "ATPGP" Then FA_CertHC = "PZP"
                            If [cType] = "CAL400" Or [cType] = "CAL700" Then FA_CertHC = "L1(R)"
                        End If
                    End If
                    If Not cOutput Is Nothing Then
                        ' With cOutput present, a D3-group matid1 replaces whatever this branch
                        ' produced with "AAP".
                        If Cd3test = True Then FA_CertHC = "AAP"
                    End If
                End If
                ' thk1 must be in [1, 1.4), thk2 below 1, and matid5 outside the TB2 pairs; DX
                ' becomes "D2(M)" under 102 whether or not these hold.
                If cMatid7 = 102 Then
                    If dThk1 >= 1 And dThk1 < 1.4 And dThk2 < 1 And Ctb11 = False Then
                        If [cType] = "ERROR" Then FA_CertHC = "0"
                        If [cType] = "ATPGP" Then FA_CertHC = "PZL"
                        If [cType] = "CAL400" Or [cType] = "CAL700" Then FA_CertHC = "L1(R)"
                    End If
                    If [cType] = "DX" Then FA_CertHC = "D2(M)"
                End If
                If cMatid7 = 104 Then
                    ' Every condition is required, with both material ids 2 or 3, both thicknesses
                    ' below 1, and a TB2-pair matid5.
                    If (nMatid1 = 2 Or nMatid1 = 3) And (nMatid2 = 2 Or nMatid2 = 3) And dThk2 < 1 And dThk1 < 1 And Ctb11 = True Then
                        If [cType] = "ERROR" Then FA_CertHC = "0"
                        If [cType] = "ATPGP" Then FA_CertHC = "XXL"
                        If [cType] = "DX" Then FA_CertHC = "D2(M)"
                        If [cType] = "CAL400" Or [cType] = "CAL700" Then FA_CertHC = "L1(R)"
                    End If
                End If

                ' Only a non-empty ATPGP result gets the suffix, e.g. "PZP" becomes "PZP (Model
                ' Box Name)", while an empty one stays empty.
                If FA_CertHC.ToString.Length > 0 And [cType] = "ATPGP" Then
                    FA_CertHC = FA_CertHC & " (Model Box Name)"
                End If
            End If
        Else
            ' Every other slcid gets fixed defaults that ignore the values read above.
            Select Case [cType]
                Case "DX"
                    FA_CertHC = "D1"
                Case "TX"
                    FA_CertHC = "T2"
                Case "TBX"
                    FA_CertHC = "TB2"
                Case "ATPGP"
                    FA_CertHC = "ATPGP"
                Case "CAL400"
                    FA_CertHC = "L1"
                Case "CAL700"
                    FA_CertHC = "L1"
                Case Else
                    FA_CertHC = ""
            End Select
        End If

        If Not cOutput Is Nothing Then
            ' Removes the suffix added earlier and trims, e.g. "PZL (Model Box Name)" becomes
            ' "PZL", and an empty cd2 gives " (Model Box Name)", which ends as "".
            FA_CertHC = FA_CertHC.ToString.Replace(" (Model Box Name)", "").Trim()
        End If

        ' Reached on every path that does not throw, including the "ERROR" and empty results.
        oArg.Command = "/OK"
        Return FA_CertHC
    End Function


    '   Fan aerfineヘッダに書き込む.xlsxMODELBOXを取得する
    Public Function FA_ModelBox(ByVal oArg) As String
        ' Only item 1 is used, and it is both the table argument for Lookup and the type code for
        ' the suffix.
        Dim cProf As String = oArg.item(1)
        Return FA_I_ModelBox(cProf)
    End Function

    '   Fan aerfineヘッダに書き込む.xlsxMODELBOXを取得する
    Public Function FA_I_ModelBox(ByVal _param As String) As String
        Dim xltblProf As String = _param
        Dim cKey As String = String.Empty
        Dim cModelBox As String = String.Empty   ' Model Box Name

        Dim cMat1 As String = O.GetValue("GD.CQ.matid1")
        Dim cMat2 As String = O.GetValue("GD.CQ.matid2")
        Dim dCWSthk1 As Double = 0
        Dim dCWSthk2 As Double = 0
        Dim cCWS As String = O.GetValue("GD.CQ.matid7")
        Dim cCW As String = String.Empty
        Dim cFinMat As String = O.GetValue("GD.CQ.matid5")
        Dim cSLCID As String = O.GetValue("HDR.SLC.slcid")
        Dim cUSRID As String = O.GetValue("HDR.USR.usrid") '2014.03.12
        Dim cCTid As String = O.GetValue("GD.CT.id") ' 2020/02/18追加

        Dim bEXP As Boolean = False ' 2014.03.12
        Dim bGP As Boolean = False
        Dim bFoundInComm As Boolean = False   ' 070524

        ' Slc 19998/19999 uses the E2024 profile for usrid 90001/90002 and EURO only for other
        ' users; all other slcids try COMM and then EURO.
        If cSLCID = "19999" OrElse cSLCID = "19998" Then
            If cUSRID = "90001" Or cUSRID = "90002" Then bEXP = True Else bGP = True
        Else
            bGP = False
        End If

        ' TryParse leaves 0 on failure, so a missing, unparsable or zero thickness returns "ERROR"
        ' before any lookup.
        Double.TryParse(O.GetValue("GD.CQ.thk1"), dCWSthk1)
        Double.TryParse(O.GetValue("GD.CQ.thk2"), dCWSthk2)
        If dCWSthk1 = 0 Or dCWSthk2 = 0 Then Return "ERROR"
        ' Fin material becomes the last key part, ALL or ALTT, and any other value returns
        ' "ERROR".
        Select Case cFinMat
            Case "4", "16", "171", "172"
                cCW = "ALL"
            Case "151", "153", "173", "174"
                cCW = "ALTT"
            Case Else
                Return "ERROR"
        End Select
        ' Get Key
        cKey = cMat1 & "_" & dCWSthk1.ToString.Replace(".", ",") & "_" & cMat2 & "_" & dCWSthk2.ToString.Replace(".", ",") & "_" & cCWS & "_" & cCW

        '1905_追加
        If cCTid = "7" Then
            cKey = cKey & "_TT"
        ElseIf cCTid = "8" Then
            cKey = cKey & "_TT"
        End If

        If bEXP = True Then
            ' Single quotes in the key are doubled so they cannot end the quoted literal in the
            ' filter; a Nothing result returns "ERROR".
            cModelBox = O.Lookup(xltblProf, "xtblModelBox", "StrKey='" & cKey.Replace("'", "''") & "' and Prof='E2024'")  ' Get Model Box from xTblModelBox
            If cModelBox Is Nothing Then
                Return "ERROR"
            End If
        Else
            ' COMM is tried only outside the bGP case, and a miss there falls through to the EURO
            ' lookup.
            If bGP = False Then
                bFoundInComm = True
                cModelBox = O.Lookup(xltblProf, "xtblModelBox", "StrKey='" & cKey.Replace("'", "''") & "' and Prof='COMM'")  ' Get Model Box from xTblModelBox
                If cModelBox Is Nothing Then
                    bFoundInComm = False
                End If
            End If
            If bGP = True Then bFoundInComm = False
            If bFoundInComm = False Then
                ' A miss here returns "ERROR", so a name that is not Nothing always reaches the
                ' suffix step.
                cModelBox = O.Lookup(xltblProf, "xtblModelBox", "StrKey='" & cKey.Replace("'", "''") & "' and Prof='EURO'")  ' Get Model(修正: COMMに探しにいけるようにしておく)
                If cModelBox Is Nothing Then
                    Return "ERROR"
                End If
            End If
        End If

        ' Write
        Select Case xltblProf
            Case "CAL400", "CAL700"
                cModelBox &= " (R)"
            Case "TX"
                cModelBox &= " (R)"
            Case "DX"
                cModelBox &= " (M)"
            Case "TBX"
                cModelBox &= " (R)"
            Case "MODELBOX"
                cModelBox = cModelBox & ""
        End Select
        Return cModelBox

    End Function

End Class
