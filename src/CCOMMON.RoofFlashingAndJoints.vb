' Builds short text codes that describe a roof section and the section next to it, using values
' fetched through O by dotted string keys such as "SE3.DS" or "DS5.OUT.length". The codes include
' a three-letter joint code with a prefix, an "@n#"-delimited joint descriptor, a 0/1 presence
' flag and a four-digit flag string. Each function reads its selector from oArg.Item(1) and is
' independent of the others: the shown code keeps no shared state besides O and needs no call
' order. Lengths are classified by one rule in two places: (length - 94) Mod 160 equal to zero
' gives "G", and anything else gives "P".
Imports DrakeUI.Framework

Partial Friend Class CCOMMON

#Disable Warning BC40000 ' Tipo o membro è obsoleto.
    ''' <summary>
    ''' Builds the code for the active section in three letters: the section's own type, the outer
    ''' profile letter and the type of the section above it. It then replaces the code with "000" or
    ''' "INI", puts a "B" end first, and adds a prefix. For example, TipoSE "WTK", both lengths
    ''' giving zero after the modulo rule, and TipoSEMonte "WB" build "BGU". With drpid not 6, the
    ''' prefix is "T" plus "I", so the function returns "TIBGU".
    ''' </summary>
    Public Function FA_Tegolino(ByVal oArg As Object)
        FA_Tegolino = ""
        Dim Tegolino As String
        Dim TipoDS As String
        Dim TipoDSMonte As String
        Dim TipoSE As String
        Dim TipoSEMonte As String
        Dim AppTegoletto As String
        Dim LarghezzaDS As Integer
        Dim LarghezzaDSMonte As Integer
        Dim kntg As Integer
        Dim DrpIDC1 As Integer
        Dim drpIDMonte As Integer
        Dim SC_Tegola As Integer
        Dim UVStickPresent As Integer
        Dim FotovoltaicoPresent As Boolean
        Dim TrasporatbilePresent As Boolean
        Dim MontePresenteNone As Boolean
        Dim ProfilatoEsterno As String
        Dim NewTipoDS As String
        Dim DescrNewTipoDS As String

        Tegolino = String.Empty
        TipoDSMonte = String.Empty
        Dim TypeDS As String
        Dim TypeDSMonte As String
        TypeDS = String.Empty
        TypeDSMonte = String.Empty
        ProfilatoEsterno = String.Empty
        LarghezzaDS = 0
        LarghezzaDSMonte = 0

        ' The current section is read by its active id, and the section above it through the
        ' relative key "UN.SE+1". Both the DS identifiers and the class codes come from these two
        ' sources.
        kntg = O.GETACTID("SE")
        TipoDS = O.GetValue("SE" & kntg & ".DS")
        TipoDSMonte = O.GetValue("UN.SE+1.DS")
        TipoSE = O.GetValue("SE" & kntg & ".OUT.classkz")
        TipoSEMonte = O.GetValue("UN.SE+1.OUT.classkz")

        TypeDS = String.Empty
        TypeDSMonte = String.Empty

        DrpIDC1 = O.GetValue("SC.INP.drpid")
        ' The drpid of the section above is read from the SC entry that ListID finds with classkz
        ' "TW" in that section's SC list.
        drpIDMonte = O.GetValue("SC" & O.ListID("UN.SE+1.SC", "OUT.classkz", "TW") & ".INP.drpid")
        SC_Tegola = O.ListTest("SE.SC", "OUT.classkz", "TA")
        UVStickPresent = O.ListTest("SE.CO1.AC", "OUT.textext ", "UVSTICK")
        FotovoltaicoPresent = False
        TrasporatbilePresent = False
        MontePresenteNone = False

        ' When this argument is "N" and the code is not "000", the return value at the end becomes
        ' "TEGONEW" plus the bare code, and the T/I prefix is dropped.
        NewTipoDS = oArg.Item(1)
        ' A drpid of 1 on either section forces "000" later. A drpid of 6 on the current section
        ' changes the prefix letter from "T" to "I".
        If DrpIDC1 = 1 Then TrasporatbilePresent = True
        If drpIDMonte = 1 Then TrasporatbilePresent = True
        If DrpIDC1 = 6 Then FotovoltaicoPresent = True

        ' TypeDS and TypeDSMonte are used only to detect the "INI" case, which needs drpid 6 on
        ' both sections and an "N" profile.
        Select Case DrpIDC1
            Case 3
                TypeDS = "B"
                If TipoSE = "DB" Then TypeDS = "U"
            Case 4
                TypeDS = "R"
            Case 5
                TypeDS = "U"
            Case 6
                TypeDS = "I"
            Case Else
                TypeDS = "0"
        End Select
        Select Case drpIDMonte
            Case 3
                TypeDSMonte = "B"
                If TipoSEMonte = "DB" Then TypeDSMonte = "U"
            Case 4
                TypeDSMonte = "R"
            Case 5
                TypeDSMonte = "U"
            Case 6
                TypeDSMonte = "I"
            Case Else
                TypeDSMonte = "0"
        End Select

        'CHIOSTRIELLI
        Select Case (TipoSE)
            ' First letter of the code. The PTD, PTDF, RTC and RTCF types add no letter; they set
            ' MontePresenteNone instead, which forces "000" further down.
            Case "WTK", "WTH"
                Tegolino = Tegolino & "B"
            Case "WB", "DB", "HPN"
                Tegolino = Tegolino & "U"
            Case "PTD", "PTDF", "RTC", "RTCF"
                MontePresenteNone = True
            Case Else
                Tegolino = Tegolino & "0"
        End Select

        'PROFILATO ESTERNO
        If Not TipoDS = TipoDSMonte Then
            ' The lengths are read only when the two DS identifiers differ; identical ones give
            ' "N". For example, length 254 gives (254 - 94) Mod 160 = 0, so the letter is "G" if
            ' either of the two sections gives zero.
            LarghezzaDS = O.GetValue("DS" & TipoDS & ".OUT.length")
            LarghezzaDSMonte = O.GetValue("DS" & TipoDSMonte & ".OUT.length")
            ' VB's Mod keeps the sign of the dividend, so a length below 94 gives a negative
            ' nonzero result and the letter "P". For example, 50 gives -44.
            LarghezzaDS = (LarghezzaDS - 94) Mod 160
            LarghezzaDSMonte = (LarghezzaDSMonte - 94) Mod 160
            If LarghezzaDS = 0 Or LarghezzaDSMonte = 0 Then
                Tegolino = Tegolino & "G"
                ProfilatoEsterno = "G"
            Else
                Tegolino = Tegolino & "P"
                ProfilatoEsterno = "P"
            End If
        Else
            Tegolino = Tegolino & "N"
            ProfilatoEsterno = "N"
        End If

        'MONTE 
        Select Case (TipoSEMonte)
            ' Third letter, from the section above, using the same mapping as the first letter.
            Case "WTK", "WTH"
                Tegolino = Tegolino & "B"
            Case "WB", "DB", "HPN"
                Tegolino = Tegolino & "U"
            Case "PTD", "PTDF", "RTC", "RTCF"
                MontePresenteNone = True
            Case Else
                Tegolino = Tegolino & "0"
        End Select

        'TEGOLINO NEW
        DescrNewTipoDS = TypeDS & ProfilatoEsterno & TypeDSMonte

        ' Any "0" letter, a PTD/RTC type on either section, or drpid 1 collapses the code to
        ' "000".
        If MontePresenteNone Or TrasporatbilePresent Or Tegolino.Contains("0") Then Tegolino = "000"


        If TipoSE = "WTK" And SC_Tegola = 0 And UVStickPresent = -1 Then Tegolino = "000"
        ' This test comes after the "000" reset, so it wins over it. Because drpid 6 also selects
        ' prefix "I", this case returns "IIINI", or "TEGONEWINI" in the new mode.
        If DescrNewTipoDS = "INI" Then Tegolino = "INI"


        ' A mixed U/B pair is always written with "B" first, so "UNB" and "BNU" produce the same
        ' result.
        If Tegolino = "UNB" Then Tegolino = "BNU"
        If Tegolino = "UPB" Then Tegolino = "BPU"
        If Tegolino = "UGB" Then Tegolino = "BGU"


        If FotovoltaicoPresent Then
            AppTegoletto = "I"
        Else
            AppTegoletto = "T"
        End If

        ' Codes BNB and BNU get the infix "2", and every other code except "000" gets "I". For
        ' example, "BNU" returns "T2BNU", while "000" is returned with no prefix.
        If Tegolino = "BNB" Or Tegolino = "BNU" Then
            FA_Tegolino = AppTegoletto & "2" & Tegolino
        ElseIf Not Tegolino = "000" Then
            FA_Tegolino = AppTegoletto & "I" & Tegolino
        Else
            FA_Tegolino = Tegolino
        End If

        'TEGOLINO NEW
        If NewTipoDS = "N" And Not Tegolino = "000" Then FA_Tegolino = "TEGONEW" & Tegolino

        oArg.Command = "/OK"

    End Function
#Enable Warning BC40000 ' Tipo o membro è obsoleto.

#Disable Warning BC40000 ' Tipo o membro è obsoleto.
    ''' <summary>
    ''' Describes the joint between the active DS and the next one as "$UNSEZ@1#..@8#..". The fields
    ''' are the material family, the thickness flag, the drain flag, the outer profile, the material
    ''' name, the protruding-element flag, and the smaller reduced height and width. In mode "REC"
    ''' the next DS comes from the section list, in mode "M2" from the rule for fmode 2, and
    ''' otherwise from DSNext. Any exception returns an empty string.
    ''' </summary>
    Public Function FA_DS_Giunzioni(ByVal oArg As Object)
        FA_DS_Giunzioni = ""
        Dim valoreRitorno As String
        Dim tipoMandata As String = oArg.Item(1)
        Dim giunzione As String = String.Empty
        Dim giunzione_Se() As String = Nothing
        Dim pos As Integer = 0
        Dim corIndex As Integer = 0

        Dim attuale As String = O.GETACTID("DS")
        ' In modes other than "REC" and "M2", this value is the next DS used for every later read.
        Dim successivo As String = O.ExecuteString("{MI:DSNext}")
        Dim drpid As Integer = 0
        Dim drpid_Next As Integer = 0
        Dim kntg As String = O.GetValue("DS" & attuale & ".OUT.seids")
        Dim sc_x As Integer = 0
        Dim sc_u As String = O.GETACTID("UN")

        'DIMENSIONI DEL PORTOGALLO
        Dim LarghezzaDS As Integer = 0
        Dim lunghezzaDS As Integer = 0
        Dim profonditaDS As Integer = 0

        Dim LarghezzaDS_Next As Integer = 0
        Dim lunghezzaDS_Next As Integer = 0
        Dim profonditaDS_Next As Integer = 0

        'DIMENSIONI ESTERNE
        Dim Modulo_PEsterno As Integer = 0
        Dim Modulo_PEsterno_Next As Integer = 0

        Dim tipoGiunzione As String = String.Empty
        Dim tipoGiunzione_Next As String = String.Empty
        Dim profoEsterno As String

        Dim TipoDS_Giunzione As String
        Dim SpessoreDS_Giunzione As String
        Dim DescrizioneMateriale As String
        Dim elementoSporgente As String
        Dim PresenzaDrain As String
        Dim AltLarg_Tegola As Integer
        Dim Larghezza_Tegola As Integer

        valoreRitorno = String.Empty
        TipoDS_Giunzione = String.Empty
        SpessoreDS_Giunzione = String.Empty
        DescrizioneMateriale = String.Empty
        elementoSporgente = String.Empty
        PresenzaDrain = String.Empty

        Try
            If tipoMandata = "REC" Then
                ' In "REC" mode the next DS is rebuilt from scratch. It is found only when the
                ' current section type is a PTD/RTC type, and every other type returns empty at
                ' once.
                successivo = 0
                If kntg = "PTD" Or kntg = "PTDF" Or kntg = "RTC" Or kntg = "RTCF" Then

                    ' UN2.se is a comma list of section indices. The entry that follows the "1" is
                    ' taken as the section whose DS is the neighbour; for example, "4,1,7" picks
                    ' section 7.
                    giunzione = O.GetValue("UN2.se")
                    giunzione_Se = giunzione.Split(",")

                    ' FindIndex gives -1 when "1" is absent. If "1" is absent or is the last
                    ' entry, successivo stays 0 and an empty string is returned.
                    pos = Array.FindIndex(giunzione_Se, Function(s As String) s = "1")

                    ' This guard keeps pos + 1 inside the array when "1" is missing or is the last
                    ' entry.
                    If pos >= 0 AndAlso pos < giunzione_Se.Count - 1 Then
                        corIndex = CInt(giunzione_Se(pos + 1))
                        successivo = O.GetValue("SE" & corIndex & ".ds")
                    End If
                Else
                    valoreRitorno = ""
                    FA_DS_Giunzioni = valoreRitorno
                    Exit Function
                End If

            ElseIf tipoMandata = "M2" Then
                If O.GetValue("GD.DES.fmode") = 2 Then
                    'CASO C7.4 FALDA 2
                    If (kntg.Contains("M2")) And successivo = 0 Then
                        If sc_u = 2 Then
                            ' Under the late-bound rules, attuale is text but is added as a
                            ' number, so "3" + 1 gives "4". Units other than 2 get the Italian
                            ' check message instead of a descriptor.
                            successivo = (attuale + 1).ToString
                        Else
                            valoreRitorno = "Controllare la giunzione della sezione " & attuale & " con la successiva"
                            FA_DS_Giunzioni = valoreRitorno
                            Exit Function
                        End If
                    End If
                Else
                    valoreRitorno = ""
                    FA_DS_Giunzioni = valoreRitorno
                    Exit Function
                End If
            End If

            ' A neighbour of 0 means there is no joint to describe, and the result is empty.
            If successivo = 0 Then
                valoreRitorno = ""
                FA_DS_Giunzioni = valoreRitorno
                Exit Function
            End If


            'QUI PRELEVIAMO IN MANIERA GENERICA CLASSE MATERIALE TIPO MATERIALE E LO SPESSORE E DI QUI IN AVANTI DOBBIAMO I RELATIVI NUMETT

            drpid = O.GetValue("GD.CQ.matid5")
            drpid_Next = O.GetValue("GD.CQ.matid6")

            ' matid5 chooses the family (AL or TT) and whether the thickness flag is SI. Ids
            ' outside the listed cases fall back to AL and NO.
            Select Case drpid

                Case 4
                    TipoDS_Giunzione = "AL"
                    SpessoreDS_Giunzione = "NO"
                Case 16
                    TipoDS_Giunzione = "AL"
                    SpessoreDS_Giunzione = "NO"
                Case 151
                    TipoDS_Giunzione = "TT"
                    SpessoreDS_Giunzione = "NO"
                Case 153
                    TipoDS_Giunzione = "TT"
                    SpessoreDS_Giunzione = "NO"
                Case 171
                    TipoDS_Giunzione = "AL"
                    SpessoreDS_Giunzione = "SI"
                Case 172
                    TipoDS_Giunzione = "AL"
                    SpessoreDS_Giunzione = "SI"
                Case 173
                    TipoDS_Giunzione = "TT"
                    SpessoreDS_Giunzione = "SI"
                Case 174
                    TipoDS_Giunzione = "TT"
                    SpessoreDS_Giunzione = "SI"
                Case Else
                    TipoDS_Giunzione = "AL"
                    SpessoreDS_Giunzione = "NO"
            End Select

            DescrizioneMateriale = O.Lookup("MatPrd", "tblMat", "MatID=" & drpid_Next)

            ' A material named "IX4" is always reported as "IX6L".
            If DescrizioneMateriale = "IX4" Then
                DescrizioneMateriale = "IX6L"
            End If


            lunghezzaDS = O.GetValue("DS" & attuale & ".OUT.length")
            profonditaDS = O.GetValue("DS" & attuale & ".OUT.height")
            LarghezzaDS = O.GetValue("DS" & attuale & ".OUT.width")

            lunghezzaDS_Next = O.GetValue("DS" & successivo & ".OUT.length")
            profonditaDS_Next = O.GetValue("DS" & successivo & ".OUT.height")
            LarghezzaDS_Next = O.GetValue("DS" & successivo & ".OUT.width")
            'QUI CALCOLO L'ALTEZZA E LA LARGHEZZA DS PER TENER CONTO DELL INC. OSSI 50MM PER SOLAIO E 4 CMBOTA
            profonditaDS = profonditaDS - 114
            profonditaDS_Next = profonditaDS_Next - 114
            ' Both heights and both widths are first reduced by 114, and the smaller value of each
            ' pair is kept. For example, heights 400 and 350 become 286 and 236, so field 7 is
            ' 236.
            AltLarg_Tegola = profonditaDS
            If profonditaDS_Next < profonditaDS Then
                AltLarg_Tegola = profonditaDS_Next
            End If
            LarghezzaDS = LarghezzaDS - 114
            LarghezzaDS_Next = LarghezzaDS_Next - 114
            Larghezza_Tegola = LarghezzaDS
            If LarghezzaDS_Next < LarghezzaDS Then
                Larghezza_Tegola = LarghezzaDS_Next
            End If

            ' Each length is classified with the same rule: for example, 414 gives 320 Mod 160 =
            ' 0, so "G", and 300 gives 46, so "P".
            Modulo_PEsterno = (lunghezzaDS - 94) Mod 160
            Modulo_PEsterno_Next = (lunghezzaDS_Next - 94) Mod 160

            If Modulo_PEsterno = 0 Then
                tipoGiunzione = "G"
            Else
                tipoGiunzione = "P"
            End If

            If Modulo_PEsterno_Next = 0 Then
                tipoGiunzione_Next = "G"
            Else
                tipoGiunzione_Next = "P"
            End If

            ' The profile is "G" when both lengths are G. When they are not both G, it is "P" only
            ' if the reduced heights and widths both match, and "G" otherwise.
            If tipoGiunzione = "G" And tipoGiunzione_Next = "G" Then
                profoEsterno = "G"
            ElseIf profonditaDS = profonditaDS_Next And LarghezzaDS = LarghezzaDS_Next Then
                profoEsterno = "P"
            Else
                profoEsterno = "G"
            End If


            PresenzaDrain = "NO"
            ' Field 3 is SI only when ListTest returns -1 for DRAINP in the GD.AC list.
            If O.ListTest("GD.AC", "Out.textext", "DRAINP") = -1 Then
                PresenzaDrain = "SI"
            End If

            elementoSporgente = "NO"
            ' Field 6 can be SI only for PTD and PTDF sections, and only when the SC list of their
            ' section contains an SSP class.
            If kntg = "PTD" Or kntg = "PTDF" Then
                sc_x = O.GetValue("DS" & attuale & ".se")
                If O.ListTest("SE" & sc_x & ".SC", "Out.classkz", "SSP") = -1 Then
                    elementoSporgente = "SI"
                End If
            End If

            ' An example of the result is "$UNSEZ@1#AL@2#NO@3#NO@4#G@5#IX6L@6#NO@7#236@8#180".
            ' Numeric fields are written in their default integer text form.
            valoreRitorno = "$UNSEZ"
            valoreRitorno = valoreRitorno & "@1#" & TipoDS_Giunzione
            valoreRitorno = valoreRitorno & "@2#" & SpessoreDS_Giunzione
            valoreRitorno = valoreRitorno & "@3#" & PresenzaDrain
            valoreRitorno = valoreRitorno & "@4#" & profoEsterno
            valoreRitorno = valoreRitorno & "@5#" & DescrizioneMateriale
            valoreRitorno = valoreRitorno & "@6#" & elementoSporgente
            valoreRitorno = valoreRitorno & "@7#" & AltLarg_Tegola
            valoreRitorno = valoreRitorno & "@8#" & Larghezza_Tegola

            FA_DS_Giunzioni = valoreRitorno
        Catch ex As Exception
            ' A failed read or conversion anywhere above gives the same empty result as "no
            ' joint".
            valoreRitorno = ""
            FA_DS_Giunzioni = valoreRitorno
        End Try

    End Function
#Enable Warning BC40000 ' Tipo o membro è obsoleto.

#Disable Warning BC40000 ' Tipo o membro è obsoleto.
    ''' <summary>
    ''' Returns 1 when the key contains any of the five marker codes and 0 otherwise, and sets "/OK"
    ''' on both paths.
    ''' </summary>
    Public Function FA_EleSporgenti(ByVal oArg As Object)
        FA_EleSporgenti = 0


        Dim key As String = oArg.Item(1)
        Dim elementoSporgente As Boolean = False

        If key.Contains("ERC") Then elementoSporgente = True
        If key.Contains("ERH") Then elementoSporgente = True
        If key.Contains("WTH") Then elementoSporgente = True
        If key.Contains("WTK") Then elementoSporgente = True
        ' These are substring tests, so the key can be a longer code or a list of codes; any key
        ' that contains "DB" anywhere counts.
        If key.Contains("DB") Then elementoSporgente = True

        If Not elementoSporgente Then
            FA_EleSporgenti = 0
            oArg.Command = "/OK"
            Exit Function
        End If


        FA_EleSporgenti = 1
        oArg.Command = "/OK"

    End Function
#Enable Warning BC40000 ' Tipo o membro è obsoleto.

#Disable Warning BC40000 ' Tipo o membro è obsoleto.
    ''' <summary>
    ''' Returns a four-digit presence string for four accessory groups of the section. Key "HT"
    ''' replaces it with "HT" or an empty string, and key "PORTA" turns "0000" into "1111" for
    ''' models 102 and 104. The Finally block returns whatever Valore holds even after an exception.
    ''' </summary>
    Public Function FA_Pann_Lana(ByVal oArg As Object)

        Dim key As String = oArg.Item(1)
        Dim Valore As String = String.Empty
        Dim desSondaPorta As Integer = 0
        Dim desListPorta As Integer = 0
        Dim desMonteSondaPorta As Integer = 0
        Dim desMonteListPorta As Integer = 0
        Dim NTG As Integer = 0
        Dim AC_uvstick As String = String.Empty
        Dim AC_Value As Double = 0
        Dim Modello As Integer = 0
        Dim flagHT As Boolean = False
        Dim DrpID_Tet1 As Integer = 0

        Try

            NTG = O.ExecuteString("{MI:GetRsField;SE;NONE}")
            AC_uvstick = O.ExecuteString("{MI:GetRsField;Tk1;NONE}")
            Modello = O.ExecuteString("{MI:GetRsField;M7;NONE}")
            DrpID_Tet1 = O.GetValue("GD.CT.id")

            ' ListID is looked up in the section's AC list for each of the four groups, in a fixed
            ' order that gives the digit positions.
            desSondaPorta = O.ListID("SE" & NTG & ".AC", "OUT.cgrp", "SNDPR40")
            desListPorta = O.ListID("SE" & NTG & ".AC", "OUT.cgrp", "SNDPRM40")
            desMonteSondaPorta = O.ListID("SE" & NTG & ".AC", "OUT.cgrp", "SNDPR100")
            desMonteListPorta = O.ListID("SE" & NTG & ".AC", "OUT.cgrp", "SNDPRM100")

            ' Positive ids are reduced to 1. For example, only SNDPR40 and SNDPRM100 found, with
            ' the other two lookups returning 0, gives "1001".
            If desSondaPorta > 0 Then desSondaPorta = 1
            If desListPorta > 0 Then desListPorta = 1
            If desMonteSondaPorta > 0 Then desMonteSondaPorta = 1
            If desMonteListPorta > 0 Then desMonteListPorta = 1

            Valore = Valore & desSondaPorta
            Valore = Valore & desListPorta
            Valore = Valore & desMonteSondaPorta
            Valore = Valore & desMonteListPorta


            ' In "HT" mode the digits are discarded. The result becomes "HT" only for model 104
            ' with no VDRENA in the SC list and a numeric value below 1, and a CT id of 6 empties
            ' it again.
            If key = "HT" Then
                Valore = ""

                'QUI GESTITE IL DRAIN PANEL IN MODO TALE DA TOGLIMRE LA PORTA SOTTOTETTO NEL CASO VADA BENE PER SSP
                If O.ListTest("SE" & NTG & ".SC", "Out.name", "VDRENA") = -1 Then
                    flagHT = True
                End If

                If Modello = 104 And flagHT = False Then
                    ' A value such as ".5" becomes "0.5" before the separator handling and CDbl. A
                    ' value that still cannot be converted ends in the Catch, leaving Valore
                    ' empty.
                    If AC_uvstick.StartsWith(".") Then AC_uvstick = "0" + AC_uvstick
                    AC_uvstick = Sistema_Virgole(AC_uvstick)
                    AC_Value = CDbl(AC_uvstick)
                    If AC_Value < 1 Then Valore = "HT"
                End If

                ' WL020-008
                If DrpID_Tet1 = 6 Then Valore = ""

            ElseIf key = "PORTA" Then
                If Valore = "0000" Then
                    ' For models 104 and 102 the "PORTA" mode reports all four groups present when
                    ' none were found.
                    If Modello = 104 Or Modello = 102 Then Valore = "1111"
                End If
            End If

        Catch ex As Exception

        Finally
            ' The Finally block always runs, so the result and "/OK" are set even on failure;
            ' Valore then holds whatever had been built so far.
            FA_Pann_Lana = Valore
            oArg.Command = "/OK"

        End Try


    End Function
#Enable Warning BC40000 ' Tipo o membro è obsoleto.

#Disable Warning BC40000 ' Tipo o membro è obsoleto.
    ''' <summary>
    ''' Reads the active DS length, height and width and works out three sizes with overhangs. All
    ''' six overhangs start at 0, and five of them become 50 when the ROOF or ROOFS group is present
    ''' in GD.AC.
    ''' </summary>
    Public Function FA_DS_Trasportabile2(ByVal oArg As Object)
        Dim Aggetto_Terra_DS As Integer
        Dim Aggetto_Laterale_DS As Integer
        Dim Aggetto_Culmine_DS As Integer
        Dim Aggetto_Terra_UN As Integer
        Dim Aggetto_Laterale_UN As Integer
        Dim Aggetto_Culmine_UN As Integer


        Dim value As Integer = 0
        Dim value2 As Integer = 0
        Dim value3 As Integer = 0
        Dim result1 As Integer
        Dim result2 As Integer
        Dim result3 As Integer

        Dim ROOF As Integer = 0
        Dim ROOFS As Integer = 0
        Dim verificaCopp As String = CStr(O.GetValue("DS.SE"))
        Dim ListaSE() As String = Nothing
        Try

            value = O.GetValue("DS.OUT.length") 'A1
            value2 = O.GetValue("DS.OUT.height") 'A2
            value3 = O.GetValue("DS.OUT.width") 'A3

            Aggetto_Terra_DS = 0
            Aggetto_Laterale_DS = 0
            Aggetto_Culmine_DS = 0
            Aggetto_Terra_UN = 0
            Aggetto_Laterale_UN = 0
            Aggetto_Culmine_UN = 0

            '---INCLINAZIONI OSSI
            ROOF = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;ROOF}")
            ROOFS = O.ExecuteString("{MI:LISTTEST;GD.AC;OUT.cgrp;ROOFS}")

            ' Math.Max against the starting 0 simply sets 50. Aggetto_Culmine_UN stays 0 in every
            ' case.
            If ROOF = 1 Or ROOFS = 1 Then
                Aggetto_Terra_DS = Math.Max(Aggetto_Terra_DS, 50)
                Aggetto_Laterale_DS = Math.Max(Aggetto_Laterale_DS, 50)
                Aggetto_Culmine_DS = Math.Max(Aggetto_Culmine_DS, 50)
                Aggetto_Terra_UN = Math.Max(Aggetto_Terra_UN, 50)
                Aggetto_Laterale_UN = Math.Max(Aggetto_Laterale_UN, 50)
                Aggetto_Culmine_UN = Math.Max(Aggetto_Culmine_UN, 0)
            End If

            If verificaCopp.Trim.Length > 0 Then
                ListaSE = verificaCopp.Trim.Split(",")

                For Each element As String In ListaSE

                Next
            End If

            ' With ROOF present, width 1000 and length 2000, the sizes are 1100 (50 + 1000 + 50),
            ' 2100 (50 + 2000 + 50) and 2050 (0 + 2000 + 50).
            result1 = Aggetto_Terra_DS + value3 + Aggetto_Laterale_DS 'B1
            result2 = Aggetto_Culmine_DS + value + Aggetto_Terra_UN  'B2
            result3 = Aggetto_Culmine_UN + value + Aggetto_Laterale_UN  'B3

        Catch ex As Exception

        Finally
        End Try

    End Function
#Enable Warning BC40000 ' Tipo o membro è obsoleto.
End Class
