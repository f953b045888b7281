' Works out coil thickness and depth values from values read through O.GetValue, with each key
' built from a prefix chosen by the "SE.OUT.classkz" value ("ERC" and "ERH" select the KVT2 and
' KVT1 sub-keys). FA_DatiSpessoriBatteriaSE returns a thickness as a string, chosen by the plant
' id read under the prefix and by the index passed in oArg.Item(1). FA_SpessoreBatteria and
' FA_SpessoreBatteriaSE read rows, conin and deptht and return deptht capped by a table keyed on
' rows and conin, then set oArg.Command to "/OK". FA_SpessoreBatteria hands the table to
' FA_SpessoreBatteria_Calc, while FA_SpessoreBatteriaSE has its own inline copy with an extra "HK"
' prefix and a "CK2" override.
Partial Friend Class CCOMMON

  ''' <summary>
  ''' Returns one thickness string, or "" when the plant id or the requested index has no rule; the
  ''' hard-coded values are written with a comma as the decimal separator.
  ''' </summary>
  Function FA_DatiSpessoriBatteriaSE(oArg) As Object

    Dim sTipoCICO As String = String.Empty
    Dim sDescrizione As String = String.Empty
    Dim nTipoImpianto As Integer = 0
    Dim sResult As String = String.Empty
    Dim sTemp As String = String.Empty

    ' Only "ERC" and "ERH" get a KVT sub-key; any other class, including an empty one, reads
    ' directly under "SE.CO1.OUT.".
    sTipoCICO = O.GetValue("SE.OUT.classkz")

    Select Case sTipoCICO

      Case "ERC"
        sDescrizione = "SE.CO1.OUT.KVT2."

      Case "ERH"
        sDescrizione = "SE.CO1.OUT.KVT1."

      Case Else
        sDescrizione = "SE.CO1.OUT."

    End Select

    Dim sRefnrKZ As String = O.GetValue(sDescrizione & "wtname")
    ' The looked-up value is converted implicitly to Integer here, so a non-numeric fabid fails at
    ' this line rather than in the Select below.
    nTipoImpianto = O.GetValue(sDescrizione & "FAB.fabid")
    ' Str_num is late-bound from oArg.Item(1) and acts as the index of the requested thickness, 1
    ' to 3 in the branches below.
    Dim Str_num As Integer = oArg.Item(1)

    Select Case nTipoImpianto

        'CIR5
      Case 20
        ' For plant id 20 the index is passed straight to RitornaCarattere together with the "("
        ' and "-" delimiters, so the result depends only on wtname.
        sResult = RitornaCarattere(sRefnrKZ, "(", "-", Str_num)

        'TOP SIDE ENCLOSURES, TOP SIDE ENCLOSURES US, ELECTRICAL ENCLOSURES
      Case 40
        ' For plant id 40, index 1 reads WTP.tubethk, index 2 reads WTP.finthk, index 3 is the
        ' fixed "1,5", and any other index gives "".
        Select Case Str_num
          Case 1
            sTemp = O.GetValue(sDescrizione & "WTP.tubethk")
            sResult = FA_SVirgoleCHAR_I(sTemp)
          Case 2
            sTemp = O.GetValue(sDescrizione & "WTP.finthk")
            sResult = FA_SVirgoleCHAR_I(sTemp)
          Case 3
            sResult = "1,5"
          Case Else
            sResult = ""
        End Select

        'CIR7, CIR8, FIN-FAN
      Case 53
        Select Case Str_num
            ' Coil Thickness
          Case 1
            ' Takes the fourth character of wtname, so a wtname shorter than four characters
            ' throws ArgumentOutOfRangeException. For example, wtname "K3AB-12" gives "B", which
            ' maps to 0.18; an unlisted letter falls back to 0.12, the same as "A".
            Select Case sRefnrKZ.Substring(3, 1)
              Case "A", "C", "E", "H", "K", "N"
                sResult = FA_SVirgoleCHAR_I(0.12)

              Case "B", "F", "L", "O"
                sResult = FA_SVirgoleCHAR_I(0.18)

              Case "D", "M", "P", "Q"
                sResult = FA_SVirgoleCHAR_I(0.11)

              Case "G"
                sResult = FA_SVirgoleCHAR_I(0.23)

              Case "I", "J"
                sResult = FA_SVirgoleCHAR_I(0.15)

              Case Else
                sResult = FA_SVirgoleCHAR_I(0.12)
            End Select

            ' Conection Thickness
          Case 2
            ' Takes the third character of wtname, which is case-sensitive like the coil rule
            ' above. For "K3AB-12" that is "A", giving 0.35; unlisted letters also give 0.35.
            Select Case sRefnrKZ.Substring(2, 1)
              Case "A", "E"
                sResult = FA_SVirgoleCHAR_I(0.35)

              Case "B", "J", "M"
                sResult = FA_SVirgoleCHAR_I(0.7)

              Case "C", "H", "K", "L"
                sResult = FA_SVirgoleCHAR_I(1)

              Case "D", "I"
                sResult = FA_SVirgoleCHAR_I(0.38)

              Case "F"
                sResult = FA_SVirgoleCHAR_I(0.75)

              Case "G"
                sResult = FA_SVirgoleCHAR_I(1.2)

              Case "Q"
                sResult = FA_SVirgoleCHAR_I(0.6)

              Case Else
                sResult = FA_SVirgoleCHAR_I(0.35)
            End Select

            ' Wall Thickness
          Case 3
            ' The three checks are independent and case-sensitive, so if several markers occur the
            ' last one found wins; with no marker sResult stays "".
            If sRefnrKZ.Contains("fz15-") Then
              sResult = "1,5"
            End If

            If sRefnrKZ.Contains("fz20-") Then
              sResult = "2,0"
            End If

            If sRefnrKZ.Contains("fz30-") Then
              sResult = "3,0"
            End If

          Case Else
            sResult = ""
        End Select

      ' Any plant id other than 20, 40 or 53 yields an empty string.
      Case Else
        sResult = ""

    End Select

    Return sResult

  End Function

  ''' <summary>
  ''' Reads under "CO.OUT." prefixes rather than "SE.CO1.OUT.", and has no "HK" case; the integer
  ''' depth is returned as Object through the function name.
  ''' </summary>
  Function FA_SpessoreBatteria(oArg) As Object

    Dim nResult As Integer = 0
    Dim sTipoCICO As String = String.Empty
    Dim sDescrizione As String = String.Empty

    Dim ii_Ranghi As Integer = 0
    Dim nTuboGrandezza As Integer = 0
    Dim nProfondita As Integer = 0

    sTipoCICO = O.GetValue("SE.OUT.classkz")

    Select Case sTipoCICO

      Case "ERC"
        sDescrizione = "CO.OUT.KVT2."

      Case "ERH"
        sDescrizione = "CO.OUT.KVT1."

      Case Else
        sDescrizione = "CO.OUT."

    End Select

    ' CInt throws if a looked-up value cannot be converted, and in that case oArg.Command is never
    ' set.
    ii_Ranghi = CInt(O.GetValue(sDescrizione & "rows"))
    nTuboGrandezza = CInt(O.GetValue(sDescrizione & "conin"))
    nProfondita = CInt(O.GetValue(sDescrizione & "deptht"))

    nResult = FA_SpessoreBatteria_Calc(ii_Ranghi, nTuboGrandezza, nProfondita)
    FA_SpessoreBatteria = nResult

    ' The status is written only after the depth has been stored in the return value.
    oArg.Command = "/OK"

  End Function

  ''' <summary>
  ''' Every If is evaluated on its own and And does not short-circuit, but within each row count the
  ''' conditions are mutually exclusive, so at most one assignment fires. The effect is profondita
  ''' capped by a limit chosen from rows and tube size. For example, rows 2, conin 50, depth 200
  ''' fall in the 41–65 band and return 160, while rows 7, conin 90, depth 400 return 400 uncapped.
  ''' </summary>
  Private Function FA_SpessoreBatteria_Calc(ranghi As Integer, tuboGrandezza As Integer, profondita As Integer) As Integer
    Dim result As Integer = 0

    If ranghi = 1 And tuboGrandezza < 26 And profondita < 100 Then
      result = profondita
    End If

    If ranghi = 1 And tuboGrandezza < 26 And profondita >= 100 Then
      result = 100
    End If

    If ranghi = 1 And tuboGrandezza > 25 And tuboGrandezza < 51 And profondita < 130 Then
      result = profondita
    End If

    If ranghi = 1 And tuboGrandezza > 25 And tuboGrandezza < 51 And profondita >= 130 Then
      result = 130
    End If

    If ranghi = 1 And tuboGrandezza > 50 And profondita < 250 Then
      result = profondita
    End If

    If ranghi = 1 And tuboGrandezza > 50 And profondita >= 250 Then
      result = 250
    End If

    If ranghi = 2 And tuboGrandezza < 41 And profondita < 130 Then
      result = profondita
    End If

    If ranghi = 2 And tuboGrandezza < 41 And profondita >= 130 Then
      result = 130
    End If

    If ranghi = 2 And tuboGrandezza > 40 And tuboGrandezza < 66 And profondita < 160 Then
      result = profondita
    End If

    If ranghi = 2 And tuboGrandezza > 40 And tuboGrandezza < 66 And profondita >= 160 Then
      result = 160
    End If

    If ranghi = 2 And tuboGrandezza > 65 And profondita < 250 Then
      result = profondita
    End If

    If ranghi = 2 And tuboGrandezza > 65 And profondita >= 250 Then
      result = 250
    End If

    ' The capped test comes before the uncapped one here, unlike the other groups; since the two
    ' depth conditions exclude each other, the order does not change the result.
    If (ranghi = 3 Or ranghi = 4) And tuboGrandezza < 51 And profondita >= 160 Then
      result = 160
    End If

    If (ranghi = 3 Or ranghi = 4) And tuboGrandezza < 51 And profondita < 160 Then
      result = profondita
    End If

    If (ranghi = 3 Or ranghi = 4) And tuboGrandezza > 50 And profondita >= 250 Then
      result = 250
    End If

    If (ranghi = 3 Or ranghi = 4) And tuboGrandezza > 50 And profondita < 250 Then
      result = profondita
    End If

    ' Five rows cap at 250 whatever the tube size.
    If ranghi = 5 And profondita >= 250 Then
      result = 250
    End If

    If ranghi = 5 And profondita < 250 Then
      result = profondita
    End If

    If ranghi = 6 And tuboGrandezza < 66 And profondita < 250 Then
      result = profondita
    End If

    If ranghi = 6 And tuboGrandezza < 66 And profondita >= 250 Then
      result = 250
    End If

    ' From six rows up, the larger tube sizes return the depth uncapped.
    If ranghi = 6 And tuboGrandezza > 65 Then
      result = profondita
    End If

    If ranghi = 7 And tuboGrandezza < 81 And profondita < 310 Then
      result = profondita
    End If

    If ranghi = 7 And tuboGrandezza < 81 And profondita >= 310 Then
      result = 310
    End If

    If ranghi = 7 And tuboGrandezza > 80 Then
      result = profondita
    End If

    If ranghi = 8 And tuboGrandezza < 51 And profondita < 310 Then
      result = profondita
    End If

    If ranghi = 8 And tuboGrandezza < 51 And profondita >= 310 Then
      result = 310
    End If

    If ranghi = 8 And tuboGrandezza > 50 Then
      result = profondita
    End If

    If ranghi = 9 And tuboGrandezza < 51 And profondita < 340 Then
      result = profondita
    End If

    If ranghi = 9 And tuboGrandezza < 51 And profondita >= 340 Then
      result = 340
    End If

    If ranghi = 9 And tuboGrandezza > 50 Then
      result = profondita
    End If

    If ranghi = 10 And tuboGrandezza < 81 And profondita < 410 Then
      result = profondita
    End If

    If ranghi = 10 And tuboGrandezza < 81 And profondita >= 410 Then
      result = 410
    End If

    If ranghi = 10 And tuboGrandezza > 80 Then
      result = profondita
    End If

    ' Eleven rows or more always return the raw depth.
    If ranghi = 11 Or ranghi = 12 Then
      result = profondita
    End If

    If ranghi > 12 Then
      result = profondita
    End If

    ' A row count of zero or below matches no rule and returns 0.
    Return result
  End Function

  ''' <summary>
  ''' Same row and tube table as FA_SpessoreBatteria_Calc but written inline, so an edit to one must
  ''' be copied to the other. It adds an "HK" prefix under "SE.CO2.OUT." and a "CK2" override.
  ''' </summary>
  Function FA_SpessoreBatteriaSE(oArg) As Object

    Dim nResult As Integer = 0
    Dim sTipoCICO As String = String.Empty
    Dim sTipoImol As String = String.Empty
    Dim sDescrizione As String = String.Empty

    Dim ii_Ranghi As Integer = 0
    Dim nTuboGrandezza As Integer = 0
    Dim nProfondita As Integer = 0

    sTipoCICO = O.GetValue("SE.OUT.classkz")

    Select Case sTipoCICO

      Case "ERC"
        sDescrizione = "SE.CO1.OUT.KVT2."

      Case "ERH"
        sDescrizione = "SE.CO1.OUT.KVT1."

      Case "HK"
        sDescrizione = "SE.CO2.OUT."

      Case Else
        sDescrizione = "SE.CO1.OUT."

    End Select

    ii_Ranghi = CInt(O.GetValue(sDescrizione & "rows"))
    nTuboGrandezza = CInt(O.GetValue(sDescrizione & "conin"))
    nProfondita = CInt(O.GetValue(sDescrizione & "deptht"))

    ' This classkz is read under the coil prefix, not the "SE.OUT." key used to choose that
    ' prefix.
    sTipoImol = O.GetValue(sDescrizione & "classkz")

    If ii_Ranghi = 1 And nTuboGrandezza < 26 And nProfondita < 100 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 1 And nTuboGrandezza < 26 And nProfondita >= 100 Then
      nResult = 100
    End If

    If ii_Ranghi = 1 And nTuboGrandezza > 25 And nTuboGrandezza < 51 And nProfondita < 130 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 1 And nTuboGrandezza > 25 And nTuboGrandezza < 51 And nProfondita >= 130 Then
      nResult = 130
    End If

    If ii_Ranghi = 1 And nTuboGrandezza > 50 And nProfondita < 250 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 1 And nTuboGrandezza > 50 And nProfondita >= 250 Then
      nResult = 250
    End If

    If ii_Ranghi = 2 And nTuboGrandezza < 41 And nProfondita < 130 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 2 And nTuboGrandezza < 41 And nProfondita >= 130 Then
      nResult = 130
    End If

    If ii_Ranghi = 2 And nTuboGrandezza > 40 And nTuboGrandezza < 66 And nProfondita < 160 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 2 And nTuboGrandezza > 40 And nTuboGrandezza < 66 And nProfondita >= 160 Then
      nResult = 160
    End If

    If ii_Ranghi = 2 And nTuboGrandezza > 65 And nProfondita < 250 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 2 And nTuboGrandezza > 65 And nProfondita >= 250 Then
      nResult = 250
    End If

    If (ii_Ranghi = 3 Or ii_Ranghi = 4) And nTuboGrandezza < 51 And nProfondita >= 160 Then
      nResult = 160
    End If

    If (ii_Ranghi = 3 Or ii_Ranghi = 4) And nTuboGrandezza < 51 And nProfondita < 160 Then
      nResult = nProfondita
    End If

    If (ii_Ranghi = 3 Or ii_Ranghi = 4) And nTuboGrandezza > 50 And nProfondita >= 250 Then
      nResult = 250
    End If

    If (ii_Ranghi = 3 Or ii_Ranghi = 4) And nTuboGrandezza > 50 And nProfondita < 250 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 5 And nProfondita >= 250 Then
      nResult = 250
    End If

    If ii_Ranghi = 5 And nProfondita < 250 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 6 And nTuboGrandezza < 66 And nProfondita < 250 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 6 And nTuboGrandezza < 66 And nProfondita >= 250 Then
      nResult = 250
    End If

    If ii_Ranghi = 6 And nTuboGrandezza > 65 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 7 And nTuboGrandezza < 81 And nProfondita < 310 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 7 And nTuboGrandezza < 81 And nProfondita >= 310 Then
      nResult = 310
    End If

    If ii_Ranghi = 7 And nTuboGrandezza > 80 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 8 And nTuboGrandezza < 51 And nProfondita < 310 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 8 And nTuboGrandezza < 51 And nProfondita >= 310 Then
      nResult = 310
    End If

    If ii_Ranghi = 8 And nTuboGrandezza > 50 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 9 And nTuboGrandezza < 51 And nProfondita < 340 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 9 And nTuboGrandezza < 51 And nProfondita >= 340 Then
      nResult = 340
    End If

    If ii_Ranghi = 9 And nTuboGrandezza > 50 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 10 And nTuboGrandezza < 81 And nProfondita < 410 Then
      nResult = nProfondita
    End If

    If ii_Ranghi = 10 And nTuboGrandezza < 81 And nProfondita >= 410 Then
      nResult = 410
    End If

    If ii_Ranghi = 10 And nTuboGrandezza > 80 Then
      nResult = nProfondita
    End If


    ' Here the uncapped rule starts above ten rows, which matches the Calc version's two rules for
    ' 11, 12 and more.
    If ii_Ranghi > 10 Then
      nResult = nProfondita
    End If

    ' Checked last so it overrides any cap. For example, rows 1, conin 20, depth 150 would give
    ' 100, but with "CK2" it gives 150.
    If sTipoImol = "CK2" Then
      nResult = nProfondita
    End If


    ' With zero or negative rows and no "CK2" class, nResult stays 0.
    FA_SpessoreBatteriaSE = nResult

    ' Set after the result, so a failed CInt above leaves the command unchanged.
    oArg.Command = "/OK"

  End Function

End Class
