' Models ventilation-unit sections and configurable answer options. Sezione parses four edge
' strings made of "level,size" segments separated by semicolons into a length, a width and
' before/after level labels. Answer holds one selectable option whose visibility, default state
' and error text all depend on a shared dictionary of boolean flags. SetBoolVar writes the
' option's checked state into that dictionary, which the other methods of every Answer sharing it
' then read.
Imports SELLENIX.CodeOutput
Imports SELLENIX.AircalcDTSTools
Imports SELLENIX.SistemaAircalc


Public Class Sezione
	Property numero As Integer = 0
	Property componenti As String = ""
	Property livello As Integer = 0
	Property Lato1 As String
	Property Lato2 As String
	Property Lato3 As String
	Property Lato4 As String
	Property lunghezza As Integer
	Property larghezza As Integer
	Property prima As String
	Property dopo As String
	Property tagli As String
	Property vano As String
	Property apertura As String
	Property direzioneAria As Integer
	Property posizione As String
	Property profilo As String
	Property recuperatore As Boolean
	Sub New()
		numero = 0
		componenti = ""
		livello = 0
		Lato1 = ""
		Lato2 = ""
		Lato3 = ""
		Lato4 = ""
		larghezza = 0
		lunghezza = 0
		prima = ""
		dopo = ""
	End Sub
	''' <summary>
	''' Lato1 to Lato4 must be assigned before calcolaLato and PrimaEDopo run, because PrimaEDopo
	''' reads the fields, not the parameters. _direzione is a string that is converted implicitly to
	''' Integer.
	''' </summary>
	Sub New(_numero As Integer,
			_componenti As String, _edge1 As String, _edge2 As String,
			_edge3 As String, _edge4 As String,
			_sover As String, _corners As String, _posizione As String, _direzione As String, _profilo As String)
		Dim tempSwitch As String = String.Empty
		livello = 0
		numero = _numero
		componenti = _componenti
		direzioneAria = _direzione
		recuperatore = isRecuperator(_componenti)
		Lato1 = _edge1
		Lato2 = _edge2
		Lato3 = _edge3
		Lato4 = _edge4
		lunghezza = calcolaLato(Lato1, Lato3)
		larghezza = calcolaLato(Lato2, Lato4)
		prima = PrimaEDopo(True)
		dopo = PrimaEDopo(False)
		' Recuperator components keep their labels; for other components, air direction 1 swaps
		' before and after.
		If (Not recuperatore) Then
			If (direzioneAria = 1) Then
				tempSwitch = prima
				prima = dopo
				dopo = tempSwitch
			End If
		End If
		tagli = _sover
		posizione = _posizione
		profilo = _profilo
	End Sub
	''' <summary>
	''' Sums the size (second field) of every segment on each opposite side and returns the total
	''' only when both sides agree, otherwise 0. For example, "1,300;2,200" and "2,500" both total
	''' 500, giving 500. Every segment needs a comma, or the index 1 access fails.
	''' </summary>
	Private Function calcolaLato(_lato1 As String, _lato2 As String) As Integer
		Dim result As Integer = 0
		Dim dimLato1 As Integer = 0
		Dim dimLato2 As Integer = 0
		Dim vettTemp As String() = Nothing
		Dim vettTemp2 As String() = Nothing
		vettTemp = _lato1.Split(";")
		If (vettTemp.Count = 1) Then
			vettTemp2 = vettTemp(0).Split(",")
			' The string field is converted implicitly to Integer, so a non-numeric size throws.
			dimLato1 = vettTemp2(1)
		Else
			For i As Integer = 0 To vettTemp.Count - 1
				vettTemp2 = vettTemp(i).Split(",")
				dimLato1 += vettTemp2(1)
			Next
		End If

		vettTemp = _lato2.Split(";")
		If (vettTemp.Count = 1) Then
			vettTemp2 = vettTemp(0).Split(",")
			dimLato2 = vettTemp2(1)
		Else
			For i As Integer = 0 To vettTemp.Count - 1
				vettTemp2 = vettTemp(i).Split(",")
				dimLato2 += vettTemp2(1)
			Next
		End If

		If (dimLato1 = dimLato2) Then
			result = dimLato1
		End If
		Return result
	End Function
	''' <summary>
	''' The before label comes from Lato2 and the after label from Lato4. Levels 1, 2 and 3 map to
	''' UP, EQUAL and DOWN, and any other level yields an empty string.
	''' </summary>
	Private Function PrimaEDopo(prima As Boolean) As String
		Dim result As String = String.Empty
		Dim l1 As Integer = livelloE(Lato1)
		Dim l2 As Integer = livelloE(Lato2)
		Dim l3 As Integer = livelloE(Lato3)
		Dim l4 As Integer = livelloE(Lato4)
		If (prima) = True Then
			Select Case l2
				Case 1
					result = "UP"
				Case 2
					result = "EQUAL"
				Case 3
					result = "DOWN"
			End Select
		Else
			Select Case l4
				Case 1
					result = "UP"
				Case 2
					result = "EQUAL"
				Case 3
					result = "DOWN"
			End Select
		End If
		Return result
	End Function
	''' <summary>
	''' Returns the highest level (first field) across the edge's segments, so "1,300;3,200" gives
	''' 3. A level of 0 or less leaves the result at 0.
	''' </summary>
	Private Function livelloE(_edge As String) As Integer
		Dim result As Integer = 0
		Dim vettTemp As String() = Nothing
		Dim livello As Integer = 0
		vettTemp = _edge.Split(";")
		For i As Integer = 0 To vettTemp.Count - 1
			livello = vettTemp(i).Split(",")(0)
			If (livello > result) Then
				result = livello
			End If
		Next
		Return result
	End Function
	''' <summary>
	''' The match is exact and case-sensitive against the four listed codes.
	''' </summary>
	Private Function isRecuperator(_se As String) As Boolean
		Select Case _se
			Case "PTD", "PTDF", "RTC", "RTCF"
				Return True
		End Select
		Return False
	End Function
End Class

Public Class Answer
	Property IdA As Integer
	Property Atext As String()
	Property bVarActivate As ArrayList
	Property checked As Boolean
	Property sBoolVariable As String
	Property sError2 As String
	Property xActivateFields As Dictionary(Of String, Boolean)
	Property sError As String
	Property messageError As String
	Property sDefault As String
	Property aLevelUsersAccess As ArrayList
	Property aCodeOutput As ArrayList
	Property oldID As String
	Property messageErrorVector As ArrayList
	Property tag As String

	''' <summary>
	''' The flag dictionary is stored, not copied, so every Answer built with it reads and writes
	''' the same flags.
	''' </summary>
	Sub New(ByRef _dizionarioActivate As Dictionary(Of String, Boolean))

		IdA = 0
		Atext = {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}
		bVarActivate = New ArrayList
		checked = False
		sBoolVariable = String.Empty
		xActivateFields = _dizionarioActivate

		sError2 = String.Empty
		sError = String.Empty
		messageError = String.Empty
		sDefault = String.Empty
		aLevelUsersAccess = New ArrayList
		aCodeOutput = New ArrayList
		oldID = String.Empty
		messageErrorVector = New ArrayList
		tag = String.Empty
	End Sub

	Sub New(_idA As Integer, _Atext As String(), _bVarActivate As ArrayList, _cCheck As Boolean, _sString As String,
			_code As String, ByRef _dizionarioActivate As Dictionary(Of String, Boolean))

		IdA = _idA
		Atext = _Atext
		bVarActivate = New ArrayList
		' The activation variables are copied item by item, so later changes to the caller's list
		' do not affect this answer. Atext, by contrast, keeps the caller's array.
		For i As Integer = 0 To _bVarActivate.Count - 1
			bVarActivate.Add(_bVarActivate(i))
		Next

		checked = _cCheck
		sBoolVariable = _sString
		xActivateFields = _dizionarioActivate

		sError2 = _code
		sError = String.Empty
		messageError = String.Empty
		sDefault = String.Empty
		aLevelUsersAccess = New ArrayList
		aCodeOutput = New ArrayList
		oldID = String.Empty
		messageErrorVector = New ArrayList
		tag = String.Empty

	End Sub

	''' <summary>
	''' An empty name and "bDefault" are never written. A name missing from the dictionary is
	''' ignored rather than added.
	''' </summary>
	Public Sub SetBoolVar()

		If sBoolVariable = String.Empty Or sBoolVariable = "bDefault" Then
			Return
		End If

		If xActivateFields.ContainsKey(sBoolVariable) Then
			If checked Then
				xActivateFields(sBoolVariable) = True
			Else
				xActivateFields(sBoolVariable) = False
			End If
		End If

	End Sub

	Public Function AnswerError() As String

		Dim result As String = String.Empty

		' Both the answer's own flag and an error flag must be set. sError is checked before
		' sError2, so it wins when both apply. Indexing the dictionary throws if a name is not a
		' key.
		If sBoolVariable <> String.Empty AndAlso xActivateFields(sBoolVariable) AndAlso sError <> String.Empty AndAlso xActivateFields(sError) Then
			' Italian indexes the message vector by the language value itself, French uses slot 2
			' and every other language uses slot 1.
			If SistemaAircalc.idLanguage = LanguageSelection.Italiano Then
				result = messageErrorVector(SistemaAircalc.idLanguage)
			ElseIf SistemaAircalc.idLanguage = LanguageSelection.French Then
				result = messageErrorVector(2)
			Else
				result = messageErrorVector(1)
			End If
		ElseIf sBoolVariable <> String.Empty AndAlso xActivateFields(sBoolVariable) AndAlso sError2 <> String.Empty AndAlso xActivateFields(sError2) Then
			If SistemaAircalc.idLanguage = LanguageSelection.Italiano Then
				result = messageErrorVector(SistemaAircalc.idLanguage)
			ElseIf SistemaAircalc.idLanguage = LanguageSelection.French Then
				result = messageErrorVector(2)
			Else
				result = messageErrorVector(1)
			End If
		End If

		Return result

	End Function

	''' <summary>
	''' Visible only when the activation condition holds and the current user level matches one of
	''' the added access levels. With one variable its flag must be true; with two, either flag
	''' suffices. Zero variables or more than two always give False.
	''' </summary>
	Public Function AnswerIsVisible() As Boolean

		Dim result As Boolean = False

		Select Case bVarActivate.Count

			Case 0

				'Nessuna variabile da verificare.

			Case 1

				If xActivateFields(bVarActivate(0)) Then
					Dim temp As Integer = aLevelUsersAccess.Count - 1
					For i As Integer = 0 To temp
						If SistemaAircalc.userLevel = aLevelUsersAccess(i) Then
							result = True
							Exit For
						End If
					Next
				End If

			Case 2

				If xActivateFields(bVarActivate(0)) Or xActivateFields(bVarActivate(1)) Then

					For i As Integer = 0 To aLevelUsersAccess.Count - 1
						If SistemaAircalc.userLevel = aLevelUsersAccess(i) Then
							result = True
							Exit For
						End If
					Next

				End If

		End Select

		Return result

	End Function

	Public Function DefaultAnswer() As Boolean

		Dim result As Boolean = False

		' Throws if sDefault is not a key of the shared dictionary.
		If xActivateFields(sDefault) Then
			result = True
		End If

		Return result

	End Function

	Public Sub AddLevelAccess(_livelliUtenti As String)
		aLevelUsersAccess.Add(_livelliUtenti)
	End Sub

	''' <summary>
	''' The whole list is added as a single element, so aCodeOutput is a list of lists.
	''' </summary>
	Public Sub AddCodeOutput(_array As ArrayList)
		aCodeOutput.Add(_array)
	End Sub

	''' <summary>
	''' Returns the internal list itself, so callers that modify it change this answer's parts.
	''' </summary>
	Public Function ListAnswerParts() As ArrayList

		Return aCodeOutput

	End Function

	Public Function IndexOfDefaultAnswer() As Integer

		Dim result As Integer = -1

		Return result

	End Function

	Public Function AnswerTag() As String
		Return tag
	End Function

End Class
