' Helper functions that read configuration values from the shared object O by dotted key paths and
' turn them into codes, numbers or short strings. Most take an argument object whose Item(1) and
' Item(2) carry the parameters, and report the outcome by setting its Command to "/OK" or
' "/ERRORE". Several functions find an item's index with O.ListID, then read fields under a key
' built from that index, such as "AC" & index & ".OUT.matid". FA_TipoTelaio wraps FA_I_TipoTelaio,
' which derives frame letters from the series id and section length.
Imports airCalcMacroWrapper
Imports AclMkWrp
Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Maps a coil type to a row pitch, and any unlisted type, including 0 or a negative value,
    ''' gives 0. For example, type 31 gives 34 and type 5 gives 35.
    ''' </summary>
    Public Function FA_PassoRanghi(ByVal _tipoBatteria As Integer) As Integer
        FA_PassoRanghi = 0
        Select Case _tipoBatteria
            Case 1, 3, 17, 20, 21, 22, 30
                FA_PassoRanghi = 30
            Case 31
                FA_PassoRanghi = 34
            Case 2, 5, 23
                FA_PassoRanghi = 35
            Case 4
                FA_PassoRanghi = 26
            Case Else
                FA_PassoRanghi = 0
        End Select
    End Function
    ''' <summary>
    ''' Builds a dash-separated code whose layout depends on the CO item's class. For CMOT it joins
    ''' the prefix "MT" and thirteen output fields, each followed by a dash, then two flags for the
    ''' PTC and PTO accessories. For CFANF it joins a fan filter name, looked up by type id, with
    ''' the item name. Any other class yields an empty string, and Command is set to "/OK" in every
    ''' case.
    ''' </summary>
    Public Function FA_Sigla_CO(ByVal oArg As Object)
        Dim str As String = ""
        Dim _classkz As String = ""
        _classkz = O.GetValue("CO.OUT.classkz")
        Select Case _classkz
            Case "CMOT" 'codifica con prefisso
                str = str & "MT" & "-"
                str = str & O.GetValue("CO.OUT.FAB.fabid") & "-"
                str = str & O.GetValue("CO.OUT.STP1.power") & "-"
                str = str & O.GetValue("CO.OUT.polid") & "-"
                str = str & O.GetValue("CO.OUT.bgr") & "-"
                str = str & O.GetValue("CO.OUT.bgrz") & "-"
                str = str & O.GetValue("CO.OUT.mdes") & "-"
                str = str & O.GetValue("CO.OUT.isoid") & "-"
                str = str & O.GetValue("CO.OUT.volt") & "-"
                str = str & O.GetValue("CO.OUT.phases") & "-"
                str = str & O.GetValue("CO.OUT.IpID") & "-"
                str = str & O.GetValue("CO.OUT.ieclass") & "-"
                str = str & O.GetValue("CO.OUT.schid") & "-"
                str = str & O.GetValue("CO.OUT.frqid") & "-"

                ' A nonzero ListID result counts as present, so each flag is 1 or 0. For example,
                ' a code ending "-1-0" means PTC is listed but PTO is not.
                If O.ListID("CO.AC", "OUT.textext", "PTC") <> 0 Then str = str & "1" & "-" Else str = str & "0" & "-"
                If O.ListID("CO.AC", "OUT.textext", "PTO") <> 0 Then str = str & "1" Else str = str & "0"
            Case "CFANF" 'fan filter
                str = str & O.Lookup("FanFaName", "tblFanFAus", "FanFaID=" & O.GetValue("Co.Out.ctypid") & "") & "-"
                str = str & O.GetValue("CO.OUT.name")
            Case Else
                str = ""
        End Select
        FA_Sigla_CO = str
        oArg.Command = "/OK"
    End Function
    ''' <summary>
    ''' Returns a value for the air-side unit chosen by param1 ("M" or "R") and the quantity named
    ''' by param2. The filter mode sets the supply and return flags, and FMANDATA and FRIPRESA
    ''' return those flags before any unit is selected.
    ''' </summary>
    Public Function FA_GetValue(ByVal oArg As Object)
        ' se il damper è presente, allora nel nome bisogna differenziare R/P e M/S, dipende dalle installazioni
        ' se il damper NON è presente, il peso deve valore M o S, dipende dalle installazioni
        Dim RetValue As Object = ""
        Dim param1 As String = oArg.Item(1)
        Dim param2 As String = oArg.Item(2)
        Dim _damperexist As Integer = 0
        Dim _IDMand As Integer = 0
        Dim _IDRipr As Integer = 0

        ' Mode 0 sets only the supply flag, mode 1 only the return flag, modes 2 to 4 set both,
        ' and any other mode sets neither.
        Select Case O.GetValue("GD.DES.FMode")            'sul tipo di filtro impostato
            Case 0
                _IDMand = 1
                _IDRipr = 0
            Case 1
                _IDMand = 0
                _IDRipr = 1
            Case 2
                _IDMand = 1
                _IDRipr = 1
            Case 3
                _IDMand = 1
                _IDRipr = 1
            Case 4
                _IDMand = 1
                _IDRipr = 1
            Case Else
                _IDMand = 0
                _IDRipr = 0
        End Select
        Select Case param2
            Case "FMANDATA"
                RetValue = _IDMand
                oArg.Command = "/OK"
                Return RetValue
            Case "FRIPRESA"
                RetValue = _IDRipr
                oArg.Command = "/OK"
                Return RetValue
            Case Else
        End Select

        ' In modes 0 and 1 the unit is always UN1, and a request for the side that does not match
        ' UN1.AirTyp returns an empty string at once. For example, mode 0 with AirTyp 0 and param1
        ' "R" returns "". In the other modes param1 picks unit 1 or 2 according to AirTyp, and any
        ' other param1 leaves the index at 0, so keys start with "UN0".
        If O.GetValue("GD.DES.FMode") = 0 Or _
            O.GetValue("GD.DES.FMode") = 1 Then
            _damperexist = 1
            If O.GetValue("UN1.AirTyp") = 0 Then
                If param1 = "R" Then
                    RetValue = ""
                    oArg.Command = "/OK"
                    Return RetValue
                End If
            Else
                If param1 = "M" Then
                    RetValue = ""
                    oArg.Command = "/OK"
                    Return RetValue
                End If
            End If
        Else
            If param1 = "M" Then
                If O.GetValue("UN1.AirTyp") = 0 Then _damperexist = 1 Else _damperexist = 2
            ElseIf param1 = "R" Then
                If O.GetValue("UN1.AirTyp") = 0 Then _damperexist = 2 Else _damperexist = 1
            End If
        End If
        ' Resets the result, so an unrecognised param2 returns an empty string.
        RetValue = ""

        Select Case param2
            Case "PORARIA" 'sid5. var5 restituisco di default quella 
                ' Airflow is taken from FLD5 only when its unit is CFM, after Sistema_Virgole;
                ' otherwise it comes from the unit's AIRFLOW value.
                Select Case O.GetValue("UN" & _damperexist & ".AVAR.sid5").ToString.ToUpper
                    Case "CFM"
                        RetValue = (Sistema_Virgole(O.GetValue("UN" & _damperexist & ".AVAR.FLD5")))
                    Case Else
                        RetValue = O.GetValue("UN" & _damperexist & ".AIRFLOW")
                End Select
            Case "PSU"
                ' For PA, the FLD6 value is used, falling back to the dpextu output and then to 0
                ' whenever a value is a single space. For INH2O, FLD6 is passed through
                ' Sistema_Virgole and a single space becomes 0. Any other unit uses dpextu
                ' directly.
                Select Case O.GetValue("UN" & _damperexist & ".AVAR.sid6").ToString.ToUpper()
                    Case "PA"
                        RetValue = O.GetValue("UN" & _damperexist & ".AVAR.FLD6")
                        If RetValue = " " Then
                            RetValue = O.GetValue("GD.NRES.OUT.dpextu" & _damperexist)
                            If RetValue = " " Then RetValue = 0

                        End If
                    Case "INH2O"
                        RetValue = (Sistema_Virgole(O.GetValue("UN" & _damperexist & ".AVAR.FLD6")))
                        If RetValue = " " Then
                            RetValue = 0
                        End If
                    Case Else
                        RetValue = O.GetValue("GD.NRES.OUT.dpextu" & _damperexist)
                        If RetValue.ToString = " " Then RetValue = 0
                End Select
            Case "POTV"
                RetValue = O.GetValueF("UN" & _damperexist & ".NRG.sfpve")
            Case "POTVV"
                RetValue = O.GetValueF("UN" & _damperexist & ".NRG.sfpv")
            Case "M3S"
                RetValue = O.GetValueF("UN" & _damperexist & ".airflow")
                ' Converts an hourly airflow to a per-second figure rounded to two decimals, so
                ' 7200 gives 2.
                RetValue = Math.Round(RetValue / 3600, 2)
            Case "VVELO"
                RetValue = O.GetValue("UN" & _damperexist & ".NRG.vvelo")
            Case "MANDATA"
                ' Supply and return positions come from the same helper and differ only in the
                ' Boolean argument.
                RetValue = O.Mkr.Mtu.Helper.RetrieveRTAirPos(0, True)
            Case "RIPRESA"
                RetValue = O.Mkr.Mtu.Helper.RetrieveRTAirPos(0, False)
            Case "LINGUA"
                RetValue = O.Mkr.TLng.SystemLanguageID()
            Case "FMANDATA"
                RetValue = _IDMand
            Case "FRIPRESA"
                RetValue = _IDRipr
            Case Else
        End Select
        oArg.Command = "/OK"
        Return RetValue
    End Function
    ''' <summary>
    ''' Item(1) names another item of oArg, whose value is passed through Sistema_Virgole and, if
    ''' numeric, rounded to an integer. Math.Round rounds halves to even, so 12.6 gives 13 and 12.5
    ''' gives 12. Any exception returns an empty string and leaves Command unset.
    ''' </summary>
    Public Function FA_NRG_POS(ByVal oArg As Object)
        Try
            FA_NRG_POS = ""
            Dim pos As String = oArg.Item(1)


            Dim outval As String = Sistema_Virgole(oArg.Item(pos))

            If IsNumeric(outval) Then outval = Math.Round(CDbl(outval), 0)
            FA_NRG_POS = outval
            oArg.Command = "/OK"
        Catch ex As Exception
            FA_NRG_POS = String.Empty
        End Try


    End Function
    ''' <summary>
    ''' Looks up the accessory coded ROOF, then ROOFS if the first is not found, and returns its
    ''' material id, or -1 when neither exists.
    ''' </summary>
    Public Function FA_MaterialeTetto(ByVal oArg As Object)
        Dim indexof As Integer = O.ListID("GD.AC", "OUT.Code", "ROOF")
        If indexof = 0 Then indexof = O.ListID("GD.AC", "OUT.Code", "ROOFS")
        If indexof <> 0 Then
            FA_MaterialeTetto = O.GetValue("AC" & indexof & ".OUT.matid")
        Else
            FA_MaterialeTetto = -1
        End If
        oArg.Command = "/OK"
    End Function
    ''' <summary>
    ''' Follows the same pattern as the roof lookup but matches the BFRAME group in OUT.cgrp,
    ''' returning -1 when it is absent.
    ''' </summary>
    Public Function FA_MaterialeZoccolo(ByVal oArg As Object)
        Dim indexof As Integer = O.ListID("GD.AC", "OUT.cgrp", "BFRAME")
        If indexof <> 0 Then
            FA_MaterialeZoccolo = O.GetValue("AC" & indexof & ".OUT.matid")
        Else
            FA_MaterialeZoccolo = -1
        End If
        oArg.Command = "/OK"
    End Function
    ''' <summary>
    ''' Strips "Error", "ERROR" and "9999999" from Item(1), prefixes Item(2) only if text remains,
    ''' and blanks any result that starts with a question mark. For example, "Error" becomes "",
    ''' while "12" with prefix "L=" becomes "L=12". Because the prefix is added first, a prefix
    ''' starting with "?" always blanks the result.
    ''' </summary>
    Public Function FA_Replace(ByVal oArg As Object)
        Dim str As String
        Dim stringToInit As String
        str = oArg.item(1)
        stringToInit = oArg.item(2)
        str = str.Replace("Error", "")
        str = str.Replace("ERROR", "")
        str = str.Replace("9999999", "")
        If str <> "" Then str = stringToInit & str
        If str.StartsWith("?") Then str = ""
        FA_Replace = str
        oArg.Command = "/OK"
    End Function
    ''' <summary>
    ''' Only series 1 and 3 produce letters. The length is tested against offsets modulo 160: 94
    ''' gives G/G, 62 gives P/G and 30 gives P/P, and at most one can match since the offsets differ
    ''' modulo 160. For example, length 254 gives (254-94) Mod 160 = 0, so "T" returns "GG". The
    ''' selector "I", "F" or "T" returns the initial letter, the final letter or both, and any other
    ''' selector returns empty.
    ''' </summary>
    Public Function FA_I_TipoTelaio(ByVal sCarattere)

        FA_I_TipoTelaio = String.Empty

        Dim SERID As Double = O.GetValue("GD.SER.id")
        Dim DSLENGTH As Double = O.GetValue("DS.OUT.length")
        Dim sTipoI As String = ""
        Dim sTipoF As String = ""
        Dim sTipoExt As String = ""
        If SERID = 1 Or SERID = 3 Then
            If (DSLENGTH - 94) Mod 160 = 0 Then
                sTipoI = "G"
                sTipoF = "G"
            End If

            If (DSLENGTH - 62) Mod 160 = 0 Then
                sTipoI = "P"
                sTipoF = "G"
            End If

            If (DSLENGTH - 30) Mod 160 = 0 Then
                sTipoI = "P"
                sTipoF = "P"
            End If
        End If
        If sCarattere = "I" Then
            FA_I_TipoTelaio = sTipoI
        ElseIf sCarattere = "F" Then
            FA_I_TipoTelaio = sTipoF
        ElseIf sCarattere = "T" Then
            FA_I_TipoTelaio = sTipoI & sTipoF
        End If
    End Function
    ''' <summary>
    ''' Returns 1 only when the section's seids is PTD, PTDF, RTC or RTCF and one of its components
    ''' has class SSP, and 0 otherwise. The component ids come from the comma-separated SC list of
    ''' the section's SE entry.
    ''' </summary>
    Public Function FA_DS_SSP(ByVal oArg As Object)

        FA_DS_SSP = 0

        Dim str_INTDMPER As String = O.GetValue("DS.OUT.seids")
        Dim num_IDSCT As String = O.GetValue("DS.SE")

        Dim _strscts As String = String.Empty
        Dim arrayscts() As String = Nothing
        Dim str_classkz As String = String.Empty

        If str_INTDMPER <> "PTD" AndAlso str_INTDMPER <> "PTDF" AndAlso _
           str_INTDMPER <> "RTC" AndAlso str_INTDMPER <> "RTCF" Then
            FA_DS_SSP = 0
            Exit Function
        End If

        _strscts = O.GetValue("SE" & num_IDSCT & ".SC")
        arrayscts = StringEx.Split(_strscts, ",", False)

        For Each _idsct As String In arrayscts
            str_classkz = O.GetValue("SC" & _idsct & ".out.classkz")
            If str_classkz = "SSP" Then
                FA_DS_SSP = 1
                Exit For
            End If
        Next _idsct
    End Function
    'PESO SEZIONE
    Public Function FA_PesoSezione(ByVal oArg As Object)
        ' Takes the largest weight among DS1 to DSn, where n comes from the DSCOUNT macro, and
        ' returns it as an integer string, so no sections gives "0". CInt rounds halves to even,
        ' so 12.5 gives "12".
        Dim PesoSezione As Double = 0
        Dim PesoSez As Double = 0
        Dim Tot_ds As String = O.ExecuteString("{MI:DSCOUNT}")
        Dim nds As Integer = 0
        nds = Tot_ds
        For i = 1 To nds
            PesoSez = O.GetValue("DS" & i & ".OUT.weight ")
            If PesoSez > PesoSezione Then PesoSezione = PesoSez
        Next
        FA_PesoSezione = CStr(CInt(PesoSezione))
        If FA_PesoSezione = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If
    End Function
    ''' <summary>
    ''' Passes Item(1) as the selector to FA_I_TipoTelaio and sets "/ERRORE" when no letter is
    ''' derived, for example for series 2 or an unmatched length.
    ''' </summary>
    Public Function FA_TipoTelaio(ByVal oArg As Object)
        Dim iFuncs As String = oArg.Item(1)


        FA_TipoTelaio = FA_I_TipoTelaio(iFuncs)

        If (FA_TipoTelaio) = "" Then
            oArg.Command = "/ERRORE"
        Else
            oArg.Command = "/OK"
        End If

    End Function
End Class
