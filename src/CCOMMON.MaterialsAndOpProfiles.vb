' Material helpers and profile, panel and operation quantity functions, all reading from the host
' object O through Lookup on the material table and GetValue on named host values. Functions that
' take oArg read their inputs as Item(1) and Item(2), and most return their result as a string
' through O.ToStr. Material number 0 means the section's own material from i_MATID, and the weight
' and code functions then go through i_MATKG and i_MATCOD. OPROFILEKG builds on OPROFILELEN, and
' OPROQTA adds up OPROFILEQTA over sides 1 to 4. OPLENCOR, OPTP and PANELQM set oArg.Command to
' "/OK" before returning.
Partial Friend Class CCOMMON
	
	Function i_MATKG(iMat, dThk)
		'========================================================== FUNZIONE MATERIALE KG
		
		'REM INTERNAL FUNCTION
		If iMat = 0 Then iMat = i_MATID()
		' MatKg is the weight per unit thickness, so the result scales linearly: a MatKg of 7.85
		' at thickness 2 gives 15.7.
		dKg = O.Lookup("MatKg", "tblMat", "MatID=" & iMat)
		i_MATKG = dKg * dThk
		
	End Function
	
	''' <summary>
	''' Kilograms per square metre of material iMat at thickness sCode, in tenths of a mm; 999 is a
	''' bought-in item, whose weight per piece is the material's own MatKg.
	''' </summary>
	Function FA_MATID(iMat, sCode) As Double
		If sCode = 999 Then Return i_MATKG(iMat, 1)
		' Thickness codes are in tenths, so a code of 15 becomes 1.5 before the multiply.
		Return i_MATKG(iMat, sCode / 10)
	End Function
	
	''' <summary>
	''' Price per kilogram of material iMat (per piece for a bought-in item, 999), from MatPrice of
	''' the host's material table; material 0 is the section's material, as for i_MATKG.
	''' </summary>
	Function FA_I_MATPR(iMat, sCode) As Double
		If iMat = 0 Then iMat = i_MATID()
		Return O.ToVal(O.Lookup("MatPrice", "tblMat", "MatID=" & iMat))
	End Function
	
	
	Function MATCOD(oArg)
		'=============================================================================== FUNZIONE MATERIALA CODICE
		'REM EXT FUNCTION
		iMat = O.ToVal(oArg.Item(1))
		' An explicit material of 0 falls back to the section's material, as in i_MATKG.
		If iMat = 0 Then iMat = MATID(oArg)
		If oArg.Count > 1 Then
			Dim c As Object = xVal(oArg.Item(2))
			' Style 1 gives the laminate form with the fixed suffix "100", because c is 1 here and
			' 1 × 100 is formatted as "000". Style 2 gives the bare code, and any other style
			' gives the "MAT-" prefix, the same as when no style is passed.
			If c = 1 Then
				MATCOD = "LAM-" & i_MATCOD(iMat) & "-" & O.ToFormat(c * 100, "000")
			ElseIf c = 2 Then
				MATCOD = i_MATCOD(iMat)
			Else
				MATCOD = "MAT-" & i_MATCOD(iMat)
			End If
		Else
			MATCOD = "MAT-" & i_MATCOD(iMat)
		End If
		
	End Function
	
	
	Function MATCODD(oArg)
		'=============================================================================== FUNZIONE MATERIALA CODICE DETTAGLIO
		'REM EXT FUNCTION
		iMat = O.ToVal(oArg.Item(1))
		' Unlike MATCOD, material 0 does not fall back to the section material; it yields an empty
		' string.
		MATCODD = ""
		If iMat <> 0 Then MATCODD = CStr(i_MATCOD(iMat))
	End Function
	
	Function MATID(oArg)
		'=============================================================================== FUNZIONE MATERIALE ID
		MATID = i_MATID()
	End Function
	
	Function MATKG(oArg)
		'========================================================== FUNZIONE MATERIALE KG
		
		'REM EXT FUNCTION
		iMat = O.ToVal(oArg.Item(1))
		Dim dThk As Double = O.ToVal(oArg.Item(2))
		MATKG = i_MATKG(iMat, dThk)
		
	End Function
	
	Function MAXVAL(oArg)
		'============================================================= ASSEGNA IL VALORE MASSIMO
		
		'REM EXT FUNCTION
		Dim oE1, oE2, oV1, oV2
		oE1 = oArg.Item(1)
		oE2 = oArg.Item(2)
		' Both arguments are expressions, evaluated by the host before comparison; on a tie the
		' first value is returned.
		oV1 = O.ExecuteSingleLine(oE1)
		oV2 = O.ExecuteSingleLine(oE2)
		If oV1 < oV2 Then
			MAXVAL = oV2
		Else
			MAXVAL = oV1
		End If
		
	End Function
	
	Function MINVAL(oArg)
		'============================================================= FUNZIONE IMPOSTA IL VALORE MINIMO
		
		'REM EXT FUNCTION
		Dim oE1, oE2, oV1, oV2
		oE1 = oArg.Item(1)
		oE2 = oArg.Item(2)
		' On a tie the first evaluated value is returned.
		oV1 = O.ExecuteSingleLine(oE1)
		oV2 = O.ExecuteSingleLine(oE2)
		If oV1 > oV2 Then
			MINVAL = oV2
		Else
			MINVAL = oV1
		End If
		
	End Function
	
	Function OCTTYP(oArg)
		'=========================================================== TIPO OPERACIONES
		
		'REM EXT FUNCTION
		Dim iType As Double = O.ToVal(oArg.Item(1))
		Dim Cpar As Object = O.GetValue("SC.CAD.CPar")
		' The product token is the text after "/PRD:" up to the next space, or to the end of CPar.
		' Without it, seven zero fields are returned so callers still get the same field count.
		Dim nPos As Integer = InStr(Cpar, "/PRD:")
		If nPos = 0 Then
			OCTTYP = "0;0;0;0;0;0;0"
			Exit Function
		End If
		Cpar = Mid(Cpar, nPos + 5)
		nPos = InStr(Cpar, " ")
		If nPos <> 0 Then
			Cpar = Left(Cpar, nPos - 1)
		End If
		Dim dType As Object = O.GetValue("SC.CAD.Shape")
		' Shape 1 maps to type 2, and every other shape maps to type 1.
		If dType = 1 Then
			dType = 2
		Else
			dType = 1
		End If
		dW = O.GetValue("SC.OUT.Width")
		dH = O.GetValue("SC.OUT.Height")
		Dim nAss As Object = O.GetValue("SC.OUT.Assem") + 1
		Dim dPosX As Object
		' Types below 5 take PosX as the first position, and types above 2 take PosY as the
		' second. So types 3 and 4 report PosX and PosY, and types 5 and up report PosY twice.
		If iType < 5 Then
			dPosX = O.GetValue("SC.INP.PosX")
		Else
			dPosX = O.GetValue("SC.INP.PosY")
		End If
		Dim dPosZ As Object
		If iType > 2 Then
			dPosZ = O.GetValue("SC.INP.PosY")
		Else
			dPosZ = O.GetValue("SC.INP.PosZ")
		End If
		' The fields are type; assembly+1; product; width; height; first position; second
		' position.
		Dim aList As Object = dType & ";" & nAss & ";" & Cpar
		aList = aList & ";" & O.ToStr(dW) & ";" & O.ToStr(dH) & ";" & O.ToStr(dPosX) & ";" & O.ToStr(dPosZ)
		OCTTYP = aList
		
	End Function
	
	Function OPDifBy(oArg)
		Dim oRet
		Dim oCtrl = OPDif(oArg)
		asX = Split(oCtrl, ";")
		' The first field of the OPDif result is raised by 120, and the other fields pass through
		' unchanged.
		asX(0) = O.ToStr(O.ToVal(asX(0)) + 120)
		oCtrl = Join(asX, ";")
		
		oRet = oCtrl
		OPDifBy = oRet
	End Function
	
	Function OPLENCOR(oArg)
		'=================================================================================== FUNZIONE TAGLIO PROFILO
		
		'REM EXT FUNCTION
		Dim dTh3d As Object = O.GetValue("GD.CT.dal3d")
		Dim dTh1 As Object = O.GetValue("GD.CT.dal1")
		Dim dTh2 As Object = O.GetValue("GD.CT.dal2")
		Dim nTypePrf As Object = O.GetValue("GD.CT.ID")
		Dim iChk As Object
		'TAGLIO ANTA ESTERNA
		dW = O.GetValue("UN1.US.SizeB")
		' The host's SESPLITLR result is read before the result is set.
		Dim nSpLR As Object = O.ExecuteIntern("SESPLITLR")
		Dim chk As Object = nSpLR
		
		If CBool(chk = 2) OrElse CBool(chk = 3) Then
			iChk = 0
		Else
			iChk = 0
		End If
		
		OPLENCOR = O.ToStr(iChk)
		
		'TAGLIO ANTA MOBILE-FISSA
		oArg.Command = "/OK"
		
	End Function
	
	Function OPROFILEKG(oArg)
		'======================================================================== KG TELAI
		
		'REM EXT FUNCTION
		dL = O.ToVal(OPROFILELEN(oArg))
		Dim nTypePrf As Object = O.GetValue("GD.CT.ID")
		' The profile type is set to 1 here, so the rate used is 2.98 per metre. A length of 4
		' gives 11.92 before rounding.
		nTypePrf = 1
		Select Case nTypePrf
			Case 1
				dKg = 2.98
			Case 2
				dKg = 3
			Case 3
				dKg = 3
		End Select
		dTot = dL * dKg
		dTot = O.ToRound(dTot, 2, 0.9)
		OPROFILEKG = O.ToStr(dTot)
		
	End Function
	
	Function OPROFILELEN(oArg)
		'========================================================================TELAI TUTTI
		
		'REM EXT FUNCTION
		Dim dWy, dHx As Integer
		dWy = 930
		dHx = 2170
		Dim dHx1 As Integer
		dHx1 = 640
		' The usable length excludes one profile width at each end.
		dL = O.GetValue("DS.OUT.Length") - (PROFILEWIDTH() * 2)
		Dim aList = O.GetValue("DS.SE")
		asX = Split(aList, ",")
		Dim nF1 As Integer = 0
		Dim nF2 As Integer = 0
		Dim nQta As Object
		For k As Integer = 1 To 2
			If k = 1 Then
				dH = O.GetValue("DS.OUT.height") - (PROFILEWIDTH() * 2)
			Else
				dH = O.GetValue("DS.OUT.Width") - (PROFILEWIDTH() * 2)
			End If
			' Spans up to 930 get a piece every 2170 of length, and wider spans one every 640. The
			' span's metres are counted once for the height and twice for the width. For example,
			' length 3000, profile 50, height 800 and width 1200 give 2900, 700 and 1100. That
			' yields 1 × 0.7 plus 4 × 2 × 1.1, about 9.5. nF2 is an Integer, so each assignment
			' rounds to a whole number.
			If dH <= dWy Then
				nQta = Fix((dL - 1) / dHx)
			Else
				nQta = Fix((dL - 1) / dHx1)
			End If
			If k = 1 Then
				nF2 = (nF1 + nQta) * dH / 1000
			Else
				nF2 = nF2 + (nQta * 2 * dH / 1000)
			End If
		Next
		OPROFILELEN = O.ToStr(nF2)
	End Function
	
	Function OPROFILEQTA(iSide)
		Dim dWy, dHx As Integer
		dWy = 930
		dHx = 2170
		Dim dHx1 As Integer
		dHx1 = 930
		dL = O.GetValue("DS.OUT.Length") - (PROFILEWIDTH() * 2)
		Dim aList = O.GetValue("DS.SE")
		asX = Split(aList, ",")
		Dim nF1 As Integer = 0
		Dim nQta As Object
		' Sides 1 and 2 measure against the height and sides 3 and 4 against the width.
		If iSide = 1 Or iSide = 2 Then
			dH = O.GetValue("DS.OUT.height") - (PROFILEWIDTH() * 2)
		Else
			dH = O.GetValue("DS.OUT.Width") - (PROFILEWIDTH() * 2)
		End If
		' For a span up to 930, side 1 gets nF1, which is 0, and the other sides get one piece per
		' 2170. Wider spans get one per 930: a usable length of 2900 gives Fix(2899 / 930) = 3.
		If dH <= dWy Then
			If iSide = 1 Then
				nQta = nF1
			Else
				nQta = Fix((dL - 1) / dHx)
			End If
		Else
			nQta = Fix((dL - 1) / dHx1)
			If nQta < nF1 And iSide = 1 Then
				nQta = nF1
			End If
		End If
		' A usable length under 1 would give a negative count, so it is clamped to 0.
		If nQta < 0 Then nQta = 0
		OPROFILEQTA = nQta
	End Function
	
	Function OPROQTA(oArg)
		Dim nQta As Integer = 0
		For k As Integer = 1 To 4
			nQta = nQta + O.ToVal(OPROFILEQTA(k))
		Next
		OPROQTA = O.ToStr(nQta)
	End Function
	
	Function OPTP(oArg)
		iMode = O.ToVal(oArg.Item(1))
		Dim nVal As Double = O.ToVal(oArg.Item(2))
		Dim dTh3d_1 As Object = O.GetValue("GD.CT.dal3d") / 2 + 1
		Dim nTypePrf As Object = O.GetValue("GD.CT.ID")
		nTypePrf = 1
		Dim dHx, dPrf, dLvr As Object
		Select Case nTypePrf
			Case 1
				dPrf = 250
				dHx = 2420
				dLvr = 1170
			Case 2
				dPrf = 250
				dHx = 2420
				dLvr = 1170
			Case 3
				dPrf = 250
				dHx = 2420
				dLvr = 1170
		End Select
		' Value 4 shortens the length by twice half of dal3d plus 1. With dal3d 20, that is 1170 −
		' 22 = 1148.
		If nVal = 4 Then
			dLvr -= dTh3d_1 * 2
		End If
		Dim dRetVal As Object
		' Mode 1 returns the height 250, mode 2 the length and mode 3 the value 2420.
		Select Case iMode
			Case 1 'ALTEZZA
				dRetVal = dPrf
			Case 3
				dRetVal = dHx
			Case 2 'LUNGHEZZA
				dRetVal = dLvr
		End Select
		OPTP = O.ToStr(dRetVal)
		oArg.Command = "/OK"
		
	End Function
	
	Function PANELQM(oArg)
		'====================================================================QUESTIONE PANELLATURE
		
		'REM INTERNAL FUNCTION
		iMode = oArg.Item(1)
		Dim dMatID2 As Double = O.ToVal(O.Execute("SEMAT", "MatID2", 0))
		Dim dThk2 As Object = O.GetValue("SE.INP.Thk2")
		' A thickness of 0 on the input means the default thickness from GD.CQ is used.
		If dThk2 = 0 Then dThk2 = O.GetValue("GD.CQ.Thk2")
		Dim dMatID3 As Double = O.ToVal(O.Execute("SEMAT", "MatID3", 0))
		Dim dThk3 As Object = O.GetValue("SE.INP.Thk3")
		If dThk3 = 0 Then dThk3 = O.GetValue("GD.CQ.Thk3")
		Dim aList3 As Object = "SH-" & i_MATCOD(O.ToStr(dMatID3)) & "-" & O.ToFormat(dThk3 * 100, "000")
		Dim aList2 As Object = "SH-" & i_MATCOD(O.ToStr(dMatID2)) & "-" & O.ToFormat(dThk2 * 100, "000")
		Dim nPannel
		' When both sheets have the same code, mode 1 reports the whole area Apan1 + Apan2 and
		' mode 2 reports 0, so the area is not counted twice. Codes carry the thickness × 100, for
		' example 1.5 becomes "150".
		If aList3 <> aList2 Then
			If iMode = 1 Then
				nPannel = O.GetValue("SE.OUT.Apan1")
			Else
				nPannel = O.GetValue("SE.OUT.Apan2")
			End If
		Else
			If iMode = 1 Then
				nPannel = O.GetValue("SE.OUT.Apan1") + O.GetValue("SE.OUT.Apan2")
			Else
				nPannel = 0
			End If
		End If
		PANELQM = O.ToStr(nPannel)
		oArg.Command = "/OK"
		
	End Function
	
End Class
