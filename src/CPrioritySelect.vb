Imports ADODB, airCalcMacroWrapper
Public Class CPrioritySelect
    Friend Property MacroWrapper As CAclMkrHelper
    Private ReadOnly Property O As CAclMkrHelper
        Get
            Return MacroWrapper
        End Get
    End Property
    Private ReadOnly Property Mtu
        Get
            Return MacroWrapper.Mkr.Mtu
        End Get
    End Property
    Private ReadOnly Property Mkr
        Get
            Return MacroWrapper.Mkr.Mkr
        End Get
    End Property
    Private ReadOnly Property Hlp
        Get
            Return MacroWrapper.Hlp
        End Get
    End Property
    ''' <summary>
    ''' Weights are stored under the upper-case class name. "DEFAULT" is the fallback used for
    ''' classes that have no weight of their own.
    ''' </summary>
    Private oWeighting As New Dictionary(Of String, Integer)
    Private mEval As New ArrayList
    Public Function SETWVAL(oArg) As String
        Dim sVar As String
        Dim lVal As Integer
        oArg.Command = "/OK /END"
        ' Argument 1 is a class name, CLEAR or DEFAULT. Argument 2 is read with Val, so
        ' non-numeric text stores 0.
        sVar = oArg.Item(1).ToString.ToUpperInvariant
        lVal = Val(oArg.Item(2))
        Select Case sVar
            Case "CLEAR"
                oWeighting.Clear()
            ' Setting DEFAULT also drops every class-specific weight.
            Case "DEFAULT"
                oWeighting.Clear()
                oWeighting.Add("DEFAULT", lVal)
            Case Else
                If oWeighting.ContainsKey(sVar) Then
                    oWeighting(sVar) = lVal
                Else
                    oWeighting.Add(sVar, lVal)
                End If
        End Select
        Return "OK"
    End Function
    Private Function GetWVal(ByVal sClass As String) As Integer
        '   Restituisce un valore di Weightening associato alla classe del pezzo
        Dim iDfltVal As Integer = 50
        ' Lookup order is the class weight, then DEFAULT, then 50.
        If Not oWeighting.TryGetValue(sClass.ToUpperInvariant, iDfltVal) Then
            If sClass.ToUpperInvariant <> "DEFAULT" Then
                If Not oWeighting.TryGetValue("DEFAULT", iDfltVal) Then
                    iDfltVal = 50
                End If
            End If
        End If
        Return iDfltVal
    End Function
    Private Sub ClearEvaluator()
        mEval.Clear()
    End Sub
    Private Sub AddEvalItem(ByVal bHighIsBetter As Boolean, ByVal sField As String, ByVal bNotNull As Boolean, ByVal dWeightening As Double, ByVal oRs As ADODB.Recordset)
        Try
            ' Min and max come from the first and last rows after sorting on the field. For a
            ' not-null criterion only values above 0 count. With no rows, both stay 0.
            oRs.Sort = sField
            If bNotNull Then
                oRs.Filter = sField & ">0"
            Else
                oRs.Filter = ADODB.FilterGroupEnum.adFilterNone
            End If
            Dim dMin As Double = 0
            Dim dMax As Double = 0
            If oRs.RecordCount Then
                oRs.MoveFirst()
                dMin = oRs.Fields(sField).Value
                oRs.MoveLast()
                dMax = oRs.Fields(sField).Value
            End If
            ' Filter and sort are reset so the next criterion and Evaluate see all rows in their
            ' normal order.
            oRs.Filter = ADODB.FilterGroupEnum.adFilterNone
            oRs.Sort = ""
            AddEvalItem(bHighIsBetter, dMin, dMax, sField, dWeightening, bNotNull)
        Catch ex As Exception
            Debug.Print("Errore Campo " & sField)
        End Try
    End Sub
    Private Sub AddEvalItem(ByVal bHighIsBetter As Boolean, ByVal dMin As Double, ByVal dMax As Double, ByVal sField As String, ByVal dWeightening As Double, ByVal bNotNull As Boolean)
        mEval.Add(New Object() {bHighIsBetter, dMin, dMax, sField, dWeightening, bNotNull})
    End Sub
    Private Sub Evaluate(ByVal oRs As ADODB.Recordset, ByVal _sLastSel As String, Optional ByVal _chiveCodice As String = "")
        Dim bSense As Boolean = False
        Dim dMin As Double = 0
        Dim dMax As Double = 0
        Dim sField As String = String.Empty
        Dim dWeighting As Double = 0
        Dim bNotNull As Boolean = False
        ' This is the column compared with the last selection; the caller can override it.
        Dim sCode As String = "Name"
        Dim sSel As String = String.Empty
        Dim lFlag As Integer = 0
        If _chiveCodice.Length > 0 Then
            sCode = _chiveCodice
        End If
        Dim bHasLowSafety As Boolean = False
        With oRs
            .Filter = ADODB.FilterGroupEnum.adFilterNone
            .MoveFirst()
            For j As Integer = 0 To oRs.Fields.Count - 1
                System.Diagnostics.Debug.Print(oRs.Fields(j).Name & "-" & oRs.Fields(j).Value)
            Next
            Do While Not .EOF
                Dim Eval As Double = 0
                bHasLowSafety = False
                ' Nothing is treated as "no last selection".
                If _sLastSel Is Nothing Then
                    _sLastSel = ""
                End If
                If _sLastSel.Trim.Length > 0 Then
                    sSel = .Fields(sCode).Value
                End If
                For Each oItem In mEval
                    sField = oItem(3)
                    Dim dValue As Double = .Fields(sField).Value
                    Dim dItem As Double
                    bSense = oItem(0)
                    dMin = oItem(1)
                    dMax = oItem(2)
                    dWeighting = oItem(4)
                    bNotNull = oItem(5)
                    ' A zero here gets the full weight as penalty, because zeros were left out
                    ' when min and max were taken for this criterion.
                    If bNotNull And dValue = 0 Then
                        dItem = dWeighting / 100
                    Else
                        If bSense Then
                            ' When high is better the scale is inverted, so a higher value adds
                            ' less. For example, EtaS with min 0.6, max 0.8, value 0.75 and weight
                            ' 20 adds (0.8-0.75)/0.2*20/100 = 0.05. A lower total means a lower
                            ' flag.
                            dItem = ((dMax - dValue) / (dMax - dMin)) * dWeighting / 100
                        Else
                            dItem = ((dValue - dMin) / (dMax - dMin)) * dWeighting / 100
                        End If
                    End If
                    ' When min equals max, 0/0 gives NaN and the criterion is skipped for that
                    ' row. A value outside that empty range gives infinity instead, which is
                    ' handled below.
                    If Not Double.IsNaN(dItem) Then Eval += dItem
                    If sField = "Safety" Then
                        ' A coil with Safety below -2 is pushed to flag 9 whatever its score.
                        If dValue < -2 Then bHasLowSafety = True
                    End If
                Next
                ' An infinite or NaN total is scored 0, so the row lands on flag 2.
                If Double.IsNaN(Eval) Or Double.IsInfinity(Eval) Then Eval = 0
                ' The score is turned into a band: Eval 0.47 gives 4.7, truncated to 4, so flag 5.
                ' Eval below 0.1 gives flag 2, and 0.9 or more gives flag 9. With the price and
                ' technical weights summing to 100, Eval normally lies between 0 and 1.
                Dim lVal As Integer = CInt(Fix(Math.Round(Eval * 10, 1)))
                If lVal < 1 Then
                    lVal = 1
                    lFlag = 2
                ElseIf lVal > 8 Then
                    lVal = 9
                    lFlag = 9
                Else
                    lFlag = lVal + 1
                End If
                If bHasLowSafety Then
                    lFlag = 9
                End If
                ' The last selected item always gets flag 1, which overrides the score and the
                ' safety rule.
                If _sLastSel.Trim.Length > 0 Then
                    If sSel = _sLastSel Then
                        lVal = 0
                        lFlag = 1
                    End If
                End If
                .Fields("X_Flag").Value = lFlag
                .MoveNext()
            Loop
            '120706 Rinumero X_Flag
            .Sort = "X_Flag"
            ' After sorting, flags are renumbered so the groups become consecutive. For example,
            ' 1,3,3,5,9 becomes 1,2,2,3,9, and 3,3,5 becomes 2,2,3.
            .MoveFirst()
            Dim lFlagVal As Integer = .Fields("X_Flag").Value
            Dim lStEval As Integer = 1
            Dim bSetFirst As Boolean = True
            Do While Not .EOF
                If .Fields("X_Flag").Value = 1 Then
                    .Fields("X_Flag").Value = 1
                    bSetFirst = False
                    .MoveNext()
                    Continue Do
                End If
                ' When the first row is not the last selection, numbering starts at 2, so flag 1
                ' stays reserved for it.
                If bSetFirst Then
                    lStEval += 1
                    bSetFirst = False
                End If
                ' Flag 9 rows keep 9 and do not use up a rank.
                If .Fields("X_Flag").Value = 9 Then
                    .Fields("X_Flag").Value = 9
                    .MoveNext()
                    Continue Do
                End If
                ' Ranks stop growing at 9, so any further groups share 9.
                If .Fields("X_Flag").Value <> lFlagVal And lStEval < 9 Then
                    lStEval += 1
                    lFlagVal = .Fields("X_Flag").Value
                End If
                .Fields("X_Flag").Value = lStEval
                .MoveNext()
            Loop
        End With
    End Sub

    Private Sub Disable(ByVal oRs As ADODB.Recordset, ByVal iMaxFlag As Integer)
        With oRs
            Do
                ' The threshold is raised until at least one row has a flag at or below it, up to
                ' 9. This way a threshold below every flag does not disable every row.
                .Filter = "X_Flag<=" & iMaxFlag
                If .RecordCount = 0 Then
                    If iMaxFlag = 9 Then Exit Do
                    iMaxFlag += 1
                Else
                    Exit Do
                End If
            Loop
            ' Every row above the final threshold is set to flag 0.
            .Filter = "X_Flag>" & iMaxFlag
            Do While Not .EOF
                .Fields("X_Flag").Value = 0
                .MoveNext()
            Loop
            .Filter = ADODB.FilterGroupEnum.adFilterNone
        End With
    End Sub
    Public Function SELECTROWS(oArg) As String
        oArg.Command = "/OK /END"
        Dim oRs As ADODB.Recordset = O.GetUtilRecordset()
        Dim sClass As String = oArg.Item(1)
        ' Arguments are: 1 class, 2 recalc flag, 3 last selection, 4 show list, 5 technical weight
        ' (-1 means use the stored weight), 6 options.
        Dim bRecalc As Boolean = Val(oArg.Item(2)) = 1
        Dim sLastSel As String = oArg.Item(3)
        Dim bShowList As Boolean = Val(oArg.Item(4)) = 1
        Dim iWValue As Integer = Val(oArg.Item(5))
        Dim sOptions As String = oArg.Item(6)
        If iWValue = -1 Then iWValue = GetWVal(sClass)
        ' The weight is clamped to 0..100, so the price weight 100 - iWValue also stays within
        ' 0..100.
        If iWValue < 0 Then iWValue = 0
        If iWValue > 100 Then iWValue = 100
        DebugMyRecordset(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
        ' Criteria are cleared before each call, so criteria from a previous class do not add up
        ' with the new ones.
        ClearEvaluator()

        ' An unlisted class leaves the recordset unchanged. CWB and CRAT reach empty handlers,
        ' which also leave X_Flag untouched.
        Select Case sClass
            Case "CFANR" : FANVR(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CFANF" : FANVF(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CFANA" : FANVA(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CFAND" : FANVD(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CFANM" : FANVM(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CRAT" : TRANSMISSION(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CH1", "CH2", "CH3", "CK1", "CK2" : COILS(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CS" : SPLITTER(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CPT", "CPTB", "CPTD" : HRSPLATE(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CRT" : HRSWHEEL(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CACC" : HRSACCU(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CFT", "CFH", "CFA", "CRF", "CFK", "CFE" : ALLFILTER(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CHPH" : HPRESSHUM(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CDB" : STEAMHUM(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CWB" : HCOMPHUM(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
            Case "CVRF" : VRFSPLIT(oRs, bRecalc, sLastSel, sClass, bShowList, sOptions, iWValue)
        End Select
        Return "OK"
    End Function
    Public Function DISABLEROWS(oArg) As String
        oArg.Command = "/OK /END"
        Dim oRs As ADODB.Recordset = O.GetUtilRecordset()
        Dim sClass As String = oArg.Item(1)
        Dim bShowList As Boolean = Val(oArg.Item(4)) = 1
        Dim iMaxFlag As Integer = Val(oArg.Item(5))
        Dim sOptions As String = oArg.Item(6)
        Dim bDisable As Integer = Val(oArg.Item(7))
        ' Rows are disabled only when argument 7 is positive; that value is the flag threshold.
        If bDisable > 0 Then
            Disable(oRs, bDisable)
        End If
        Return "OK"
    End Function
    Private Sub DebugMyRecordset(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        Dim oSb As New System.Text.StringBuilder
        Dim oSc As New System.Text.StringBuilder
        oSc.AppendLine("Class=" & sClass)
        oSc.AppendLine("Recalc=" & bRecalc)
        oSc.AppendLine("LastSel=" & sLastSel)
        oSc.AppendLine("ShowList=" & bShowList)
        oSc.AppendLine("Options=" & sOptions)
        oSc.AppendLine("Weightening=" & iWValue)
        oSc.AppendLine("")
        For Each oField As ADODB.Field In oRs.Fields
            oSb.AppendLine(oField.Name)
        Next
        oSc.AppendLine(oSb.ToString.Replace(vbCrLf, ";"))
        With oRs
            .MoveFirst()
            Do While Not .EOF
                oSb.Clear()
                For Each oField As ADODB.Field In oRs.Fields
                    If IsDBNull(oField.Value) Then
                        oSb.AppendLine("DBNULL")
                    Else
                        ' Type 200 is adVarChar in ADO; text values are quoted in the dump.
                        If oField.Type = 200 Then
                            oSb.AppendLine("""" & oField.Value & """")
                        Else
                            oSb.AppendLine(oField.Value)
                        End If
                    End If
                Next
                oSc.AppendLine(oSb.ToString.Replace(vbCrLf, ";"))
                .MoveNext()
            Loop
        End With
    End Sub
#Region "Codice Recuperato"
    Private Sub FANVR(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        ' Price takes the complement of the technical weight, so iRimanente equals iWValue. With
        ' iWValue 40, price gets 60 and the rest splits into 20, 12 and 8, for a total of 100.
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        Dim sFanRAusVk As String = sLastSel
        AddEvalItem(False, "X_Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "EtaS", False, iRimanente / 5 * 2.5, oRs)
        AddEvalItem(False, "X_MotP1", True, iRimanente / 5 * 1.5, oRs)
        AddEvalItem(False, "X_MinLen", False, iRimanente / 5, oRs)
        If sFanRAusVk.Length > 0 Then
            ' The last selection arrives as an ID and is looked up as a name before Evaluate runs.
            sLastSel = O.Lookup("FanRavNameA", "tblFanRAusVk", "FanRavID=" & sFanRAusVk)
        End If
        sLastSel = ""
        Evaluate(oRs, sLastSel, "X_FanName")
    End Sub

    Private Sub FANVF(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        Dim sFanFAusVk As String = sLastSel
        AddEvalItem(False, "X_Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "X_Eta", False, iRimanente / 5 * 2.5, oRs)
        AddEvalItem(False, "X_MotKW", True, iRimanente / 5 * 1.5, oRs)
        AddEvalItem(False, "SizeD", False, iRimanente / 5, oRs)
        If sFanFAusVk.Length > 0 Then
            ' The ID is translated to the fan name because Evaluate matches it against X_FanName.
            sLastSel = O.Lookup("FanFavName", "tblFanFAusVk", "FanFavID=" & sFanFAusVk)
        End If
        Evaluate(oRs, sLastSel, "X_FanName")
    End Sub
    Private Sub FANVA(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "X_Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "EtaS", False, iRimanente / 5 * 2.5, oRs)
        AddEvalItem(False, "X_MotKw", True, iRimanente / 5 * 1.5, oRs)
        AddEvalItem(False, "SizeD", False, iRimanente / 5, oRs)
        Evaluate(oRs, sLastSel)
    End Sub
    Private Sub FANVD(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "X_Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "TEta", False, iRimanente / 5 * 2.5, oRs)
        AddEvalItem(False, "TPwr", True, iRimanente / 5 * 1.5, oRs)
        AddEvalItem(False, "DpAdd", False, iRimanente / 5, oRs)
        Evaluate(oRs, sLastSel)

    End Sub
    Private Sub FANVM(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "X_Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "TEta", False, iRimanente / 5 * 2.5, oRs)
        AddEvalItem(False, "TPwr", True, iRimanente / 5 * 1.5, oRs)
        AddEvalItem(False, "DpAdd", False, iRimanente / 5, oRs)
        Evaluate(oRs, sLastSel)

    End Sub
    Private Sub ALLFILTER(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "X_Price", True, iWeighPrezzo, oRs)
        'FILTRI ASSOLUTI
        If sClass <> "CFA" And sClass <> "CFK" Then
            AddEvalItem(False, "DimPa", False, iRimanente / 6 * 5, oRs)
            AddEvalItem(False, "FLen", False, iRimanente / 6 * 1, oRs)
        Else
            AddEvalItem(False, "DimPa", False, iRimanente / 6 * 2, oRs)
            AddEvalItem(False, "FLen", False, iRimanente / 6 * 1, oRs)
            AddEvalItem(True, "ePMCls", True, iRimanente / 6 * 3, oRs)
        End If
        Evaluate(oRs, sLastSel)

    End Sub
    Private Sub HPRESSHUM(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "GC", True, iRimanente / 5 * 2.0, oRs)
        AddEvalItem(True, "BooCapMax", True, iRimanente / 5 * 2.0, oRs)
        AddEvalItem(False, "BooNomP", False, iRimanente / 5 * 1.0, oRs)
        Evaluate(oRs, sLastSel, "HumCode")
    End Sub
    Private Sub STEAMHUM(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "DistQta", True, iRimanente / 6 * 2.0, oRs)
        AddEvalItem(True, "DistLen", True, iRimanente / 6 * 2, oRs)
        AddEvalItem(False, "MaxCap", False, iRimanente / 6 * 2, oRs)
        Evaluate(oRs, sLastSel, "HumCode")
    End Sub
    Private Sub HCOMPHUM(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)

    End Sub
    Private Sub VRFSPLIT(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "Price", True, iWeighPrezzo, oRs)
        ' Shares 3 + 3 + 1 + 1 = 8 eighths of the remainder.
        AddEvalItem(True, "NCapC", True, iRimanente / 8 * 3, oRs)
        AddEvalItem(True, "NCapH", True, iRimanente / 8 * 3, oRs)
        AddEvalItem(False, "StepC", False, iRimanente / 8 * 1, oRs)
        AddEvalItem(False, "StepH", False, iRimanente / 8 * 1, oRs)
        Evaluate(oRs, sLastSel)
    End Sub
    Private Sub COILS(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        ' The remainder is split equally over 3 criteria, or 4 when MedPa is added for CH1 and
        ' CK1. With iWValue 60 and CH1, each criterion gets 15.
        Dim iNCodPropv As Integer = 3
        AddEvalItem(False, "X_Price", True, iWeighPrezzo, oRs)
        If sClass = "CH1" Or sClass = "CK1" Then
            iNCodPropv = 4
            AddEvalItem(False, "MedPa", False, iRimanente / iNCodPropv, oRs)
        End If
        AddEvalItem(False, "AirPa", False, iRimanente / iNCodPropv, oRs)
        AddEvalItem(False, "Rows", False, iRimanente / iNCodPropv, oRs)
        ' Safety is also checked in Evaluate, where values below -2 force flag 9.
        AddEvalItem(True, "Safety", True, iRimanente / iNCodPropv, oRs)
        Evaluate(oRs, sLastSel, "WtName")

    End Sub
    Private Sub HRSPLATE(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "Price", True, iWeighPrezzo, oRs)
        ' Shares 1 + 1.5 + 3 + 0.5 = 6 sixths, so the technical criteria sum to the remainder.
        AddEvalItem(True, "E_Bonus2", False, iRimanente / 6 * 1, oRs)
        AddEvalItem(False, "DPa1", False, iRimanente / 6 * 1.5, oRs)
        AddEvalItem(True, "E_EtaT", False, iRimanente / 6 * 3, oRs)
        AddEvalItem(False, "PtuK", False, iRimanente / 6 * 0.5, oRs)
        Evaluate(oRs, sLastSel)
    End Sub
    Private Sub HRSWHEEL(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "E_Bonus2", False, iRimanente / 6 * 1, oRs)
        AddEvalItem(False, "DPa1", False, iRimanente / 6 * 1.5, oRs)
        AddEvalItem(True, "E_EtaT", False, iRimanente / 6 * 3, oRs)
        AddEvalItem(False, "RotDm", False, iRimanente / 6 * 0.5, oRs)
        Evaluate(oRs, sLastSel)
    End Sub
    Private Sub HRSACCU(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        AddEvalItem(False, "Price", True, iWeighPrezzo, oRs)
        AddEvalItem(True, "E_Bonus2", False, iRimanente / 6 * 1, oRs)
        AddEvalItem(False, "DPa1", False, iRimanente / 6 * 1.5, oRs)
        AddEvalItem(True, "E_EtaT", False, iRimanente / 6 * 3, oRs)
        AddEvalItem(False, "Length", False, iRimanente / 6 * 0.5, oRs)
        Evaluate(oRs, sLastSel)
    End Sub
    Private Sub SPLITTER(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)
        '   Weightenings
        Dim iWeighPrezzo As Integer = 100 - iWValue
        Dim iRimanente As Integer = 100 - iWeighPrezzo
        ' For splitters KLen takes the slot that price takes for other classes, using the
        ' complement weight.
        AddEvalItem(False, "KLen", True, iWeighPrezzo, oRs)
        AddEvalItem(False, "DPa1", False, iRimanente / 6 * 1, oRs)
        AddEvalItem(True, "DBD_Lwa3", False, iRimanente / 6 * 5, oRs)
        Evaluate(oRs, sLastSel, "SdCode")
    End Sub
    Private Sub TRANSMISSION(ByVal oRs As ADODB.Recordset, ByVal bRecalc As Boolean, ByVal sLastSel As String, ByVal sClass As String, ByVal bShowList As Boolean, ByVal sOptions As String, ByVal iWValue As Integer)

    End Sub
#End Region
End Class
