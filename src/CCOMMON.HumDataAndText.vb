' Each function is a macro handler: it reads its parameters from oArg.Item(1..3), pulls
' configuration values through O (GetValue, ExecuteString, Lookup) and returns a string or number.
' Every function except FA_HumData sets oArg.Command to "/OK" before returning. FA_HumData splits
' an item list chosen by the fab id and returns the code, description, quantity or price at one
' position. FA_SPLIT and FA_ACC_SPLIT pick 1-based tokens out of delimited strings, FA_LEN
' measures trimmed length, FA_GSLEN rounds a length up to fixed steps, and FA_TIPOPORTA maps
' current record fields to a type code.
Imports airCalcMacroWrapper
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports DrakeUI.Framework
Imports SaaUI.Framework

Partial Class CCOMMON


#Region "Function"

    ''' <summary>
    ''' Settaggio valore di descrizione per i dettagli DPI
    ''' </summary>
    Public Function FA_HumData(ByVal oArg As Object) As Object
        Dim sResult As String = String.Empty
        ' The caller passes a 1-based position; it is turned into a 0-based index below, before
        ' any list access.
        Dim iPos As Integer = oArg.Item(1)
        Dim sMode As String = oArg.Item(2)

        Dim inputstring_1 As String = CStr(O.GetValue("CO.OUT.FAB.fabid"))
        Dim inputstring_2 As String = CStr(O.GetValue("SE.OUT.classkz"))
        Dim inputstring_itm As String = String.Empty
        Dim inputstring_sign As String = String.Empty
        Dim _returnstring_1 As String = String.Empty
        Dim returnstring_3 As String = String.Empty
        Dim returnstring_4 As String = String.Empty
        Dim icountcablength As Integer = Nothing
        Dim listCabsize As String() = {}


        ' Class "HPH" with fab id 102 is handled exactly like fab id 999, so it takes the plist
        ' path with "|" as separator.
        If inputstring_2 = "HPH" And inputstring_1 = 102 Then
            inputstring_1 = 999
        End If
        iPos = iPos - 1


        ' The fab id selects the source and separator: 99 returns an empty string at once, 999 and
        ' 103 split CO.OUT.plist on "|", and every other id splits CO.OUT.name on "-".
        Select Case inputstring_1
            Case "99"
                Return sResult
            Case "999"
                inputstring_itm = O.GetValue("CO.OUT.plist")
                inputstring_sign = "|"
            Case "103"
                inputstring_itm = O.GetValue("CO.OUT.plist")
                inputstring_sign = "|"
            Case Else
                inputstring_itm = O.GetValue("CO.OUT.name")
                inputstring_sign = "-"
        End Select


        listCabsize = inputstring_itm.Split(inputstring_sign)

        ' A position past the end is not an error: QTA yields 0 and the other modes yield an empty
        ' string. For example, a list of 3 entries called with position 4 gives index 3, which is
        ' out of range.
        If iPos >= listCabsize.Length Then
            If sMode = "QTA" Then
                sResult = 0
            Else
                sResult = ""
            End If
            Return sResult
        End If

        If (listCabsize.Length) = 0 Then
            Return sResult
        End If


        Select Case inputstring_1
            Case "103", "999"
                ' Plist entries with these prefixes carry information only, so every mode returns
                ' an empty string for them.
                If (listCabsize(iPos).StartsWith("INFO_CAB_SIZE") Or listCabsize(iPos).StartsWith("INFO_TA_SIZE") Or listCabsize(iPos).StartsWith("INFO_OSM_")) Then
                    Return sResult
                Else
                    Select Case sMode
                        ' Each plist entry is a ";"-separated record used here as code (0),
                        ' description (1), quantity (2) and price (3); INLETKIT1 and INLETKIT2 are
                        ' replaced by fixed codes.
                        Case "CODE"
                            sResult = listCabsize(iPos).Split(";")(0)
                            If sResult = "INLETKIT1" Then sResult = "KITVAP3040"
                            If sResult = "INLETKIT2" Then sResult = "1312367AXX"
                        Case "CODEF"
                            _returnstring_1 = listCabsize(iPos).Split(";")(0)
                            If _returnstring_1 = "INLETKIT1" Then _returnstring_1 = "KITVAP3040"
                            If _returnstring_1 = "INLETKIT2" Then _returnstring_1 = "1312367AXX"
                            ' The substituted code is looked up in tblCodFnd2; an empty or "ERROR"
                            ' answer gives an empty result instead of being passed on.
                            returnstring_3 = O.ExecuteString("{MI:LOOKUP;CnkCode;tblCodFnd2;CnkKey=""" & _returnstring_1 & """}")
                            If returnstring_3 <> "" And returnstring_3 <> "ERROR" Then
                                sResult = returnstring_3
                            Else
                                sResult = ""
                            End If
                        Case "DESC"
                            sResult = listCabsize(iPos).Split(";")(1)
                            If sResult = "INLETKIT1" Then sResult = "KITVAP3040"
                            If sResult = "INLETKIT2" Then sResult = "1312367AXX"
                            _returnstring_1 = listCabsize(iPos).Split(";")(0)
                            If _returnstring_1 = "INLETKIT2" Then _returnstring_1 = "1312367AXX"
                            ' For the four listed codes, " 4 m" in the description becomes " 1 m",
                            ' and QTA below multiplies their quantity by 4, so the pair stays
                            ' consistent. For example, quantity 2 is reported as 8 pieces of 1 m.
                            If _returnstring_1 <> "1312360AXX" And _returnstring_1 <> "1312365AXX" And _returnstring_1 <> "1312367AXX" And _returnstring_1 <> "1312368AXX" Then
                            Else
                                sResult = sResult.Replace(" 4 m", " 1 m")

                            End If
                        Case "QTA"
                            _returnstring_1 = listCabsize(iPos).Split(";")(0)
                            If _returnstring_1 = "INLETKIT1" Then _returnstring_1 = "KITVAP3040"
                            If _returnstring_1 = "INLETKIT2" Then _returnstring_1 = "1312367AXX"

                            If _returnstring_1 <> "1312360AXX" And _returnstring_1 <> "1312365AXX" And _returnstring_1 <> "1312367AXX" And _returnstring_1 <> "1312368AXX" Then
                            Else
                                ' The quantity field must be numeric here or CInt throws. For
                                ' example, field 2 = "3" gives "12"; Exit Select then skips the
                                ' plain quantity below.
                                icountcablength = CInt(listCabsize(iPos).Split(";")(2))
                                sResult = CStr(icountcablength * 4)
                                Exit Select
                            End If

                            sResult = listCabsize(iPos).Split(";")(2)
                        Case "PRICE"
                            ' Field 3 is the unit price for the whole entry; a quantity greater
                            ' than 1 spreads it per piece.
                            sResult = listCabsize(iPos).Split(";")(3)
                            If sResult = "INLETKIT1" Then sResult = "KITVAP3040"
                            If sResult = "INLETKIT2" Then sResult = "1312367AXX"

                            If inputstring_1 = 999 Or inputstring_1 = 103 Then
                                icountcablength = CInt(listCabsize(iPos).Split(";")(2))
                                ' The price is divided by the quantity and rounded by CInt, which
                                ' rounds halves to even. For example, if Sistema_Virgole returns
                                ' 30 and the quantity is 4, 7.5 becomes 8.
                                If icountcablength > 1 And sResult > 0 Then sResult = CInt(Sistema_Virgole(sResult) / icountcablength)
                                _returnstring_1 = listCabsize(iPos).Split(";")(0)
                                ' A positive price in tblPrices for the raw code in field 0 (not
                                ' substituted) overrides the computed price.
                                returnstring_4 = O.ExecuteString("{MI:LOOKUP;PrsPrice;tblPrices;PrsKey=""" & _returnstring_1 & """}")
                                If returnstring_4 <> "" And returnstring_4 <> "ERROR" AndAlso CInt(returnstring_4) > 0 Then sResult = returnstring_4
                            End If

                    End Select
                End If
            ' For other fab ids, positions 0 and 1 of the "-" split are the two item codes, and
            ' positions 2 to 4 describe parts derived from them.
            Case Else
                Select Case sMode
                    Case "CODE"
                        sResult = listCabsize(iPos)
                    Case "DESC"
                        Select Case iPos
                            Case 0
                                ' The CnkCode found for the trimmed item is put before the fixed
                                ' text and the item itself.
                                sResult = O.Lookup("CnkCode", "tblCodFnd2", "CnkKey=""" & listCabsize(iPos).ToString.Trim & """") & " Generatore di vapore " & listCabsize(iPos)
                            Case 1
                                sResult = O.Lookup("CnkCode", "tblCodFnd2", "CnkKey=""" & listCabsize(iPos).ToString.Trim & """") & " Lancia di distribuzione " & listCabsize(iPos)
                            Case 2
                                ' Positions 2 and 3 name both items, and position 4 names only the
                                ' second one. Reaching them implies at least 3 entries, so indexes
                                ' 0 and 1 exist.
                                sResult = "Tubo vapore tra " & listCabsize(0) & " e " & listCabsize(1)
                            Case 3
                                sResult = "Raccordo a Y tra " & listCabsize(0) & " e " & listCabsize(1)
                            Case 4
                                sResult = "Supporto lancia di distribuzione " & listCabsize(1)
                        End Select

                    Case "QTA"
                        Select Case iPos
                            Case 0
                                ' Quantities come from configuration, not from the list: position
                                ' 0 uses stmqta and positions 1, 2 and 4 use lzqta.
                                sResult = O.GetValue("CO.OUT.stmqta")
                            Case 1
                                sResult = O.GetValue("CO.OUT.lzqta")
                            Case 2
                                sResult = O.GetValue("CO.OUT.lzqta")
                            Case 3
                                ' Half of lzqta, rounded down: lzqta = 5 gives 2.
                                sResult = (Math.Floor(CInt(O.GetValue("CO.OUT.lzqta")) / 2).ToString)
                            Case 4
                                sResult = O.GetValue("CO.OUT.lzqta")
                        End Select
                    ' PRICE and SIZE produce no value on this path, so the result stays empty.
                    Case "PRICE"
                    Case "SIZE"
                End Select
        End Select
        ' Only this path trims the result; the early returns above give their value untrimmed.
        Return sResult.Trim

    End Function

    ''' <summary>
    ''' Splits Item(1) on Item(2) and returns the trimmed token at the 1-based Item(3). For example,
    ''' "a; b;c" with ";" and index 2 gives "b", and index 4 gives "".
    ''' </summary>
    Public Function FA_SPLIT(ByVal oArg As Object) As Object
        Dim sTest As Object = oArg.Item(1)
        Dim sChar As Object = oArg.Item(2)
        Dim index As Integer = oArg.Item(3)

        Dim iControl As Integer = 0

        iControl = Split(sTest, sChar).Length
        If iControl < index Then
            FA_SPLIT = ""
        Else
            FA_SPLIT = Trim(Split(sTest, sChar)(index - 1))
        End If
        oArg.Command = "/OK"

    End Function

    ''' <summary>
    ''' Two-level split: the mode picks an SE.CAD value, "§" separates items and ";" separates
    ''' fields inside an item, and both indexes are 1-based. For example, "A;B§C;D" with index 2 and
    ''' index2 1 gives "C".
    ''' </summary>
    Public Function FA_ACC_SPLIT(ByVal oArg As Object) As Object

        Dim sModalita As String = oArg.Item(1)
        Dim index As Integer = oArg.Item(2)
        Dim index2 As Integer = oArg.Item(3)
        Dim SNome As String = String.Empty
        Dim SAccessorio As String = String.Empty
        Dim iControl As Integer = 0
        Dim iControl2 As Integer = 0
        Dim vls As String = String.Empty
        Dim chrSepItems As String = "§"
        Dim chrSepGPS As String = ";"


        ' An unknown mode leaves SNome empty, so nothing is read and the function returns ""
        ' through the empty check below.
        Select Case sModalita
            Case "WTS"
                SNome = "xwtssave"
            Case "UVS"
                SNome = "xuvstick"
            Case Else
                SNome = String.Empty
        End Select

        If SNome.Length > 0 Then
            SAccessorio = O.GetValue("SE.CAD." & SNome)
        End If

        If SAccessorio.ToString.Trim.Length = 0 Then
            FA_ACC_SPLIT = ""
            oArg.Command = "/OK"
            Exit Function
        End If

        ' If the item index is past the item count, the result is "" and the field split is never
        ' reached.
        iControl = Split(SAccessorio, chrSepItems).Length
        If iControl < index Then
            FA_ACC_SPLIT = ""
        Else
            vls = Trim(Split(SAccessorio, chrSepItems)(index - 1))
            iControl2 = Split(vls, chrSepGPS).Length

            If iControl2 < index2 Then
                FA_ACC_SPLIT = ""
            Else
                FA_ACC_SPLIT = Trim(Split(vls, chrSepGPS)(index2 - 1))
            End If

        End If
        oArg.Command = "/OK"

    End Function

    ''' <summary>
    ''' Nothing gives 0; any other value is measured after trimming, so "  ab " gives 2.
    ''' </summary>
    Public Function FA_LEN(ByVal oArg As Object) As Object
        Dim testostringa As Object = oArg.Item(1)

        If testostringa Is Nothing Then
            FA_LEN = 0
        Else
            FA_LEN = testostringa.ToString.Trim.Length
        End If

        oArg.Command = "/OK"
    End Function

    ''' <summary>
    ''' Adds a model allowance to the length (PTD 150, PTDF 262, others 100), then rounds the sum up
    ''' to the next fixed step. Sums above the largest step are returned unchanged.
    ''' </summary>
    Public Function FA_GSLEN(ByVal oArg As Object) As Object
        Dim dvalue As Object = oArg.Item(1)
        Dim modello As Object = oArg.Item(2)

        Dim returndvalue As Integer = 0
        Dim valoreperta As Integer = 0
        Dim valorepaccsx As Integer = 0

        Try
            Select Case modello

                Case "PTD"
                    valoreperta = 150

                Case "PTDF"
                    valoreperta = 262

                Case Else
                    valoreperta = 100

            End Select

            ' A value that cannot be converted throws; the empty Catch then leaves the result at
            ' 0.
            valorepaccsx = CInt(dvalue)
            valorepaccsx += valoreperta

            Select Case modello

                Case "PTD"
                    ' PTD uses thresholds just above its steps. For example, 900 + 150 = 1050 is
                    ' below 1300 and gives 1270, and a sum of 980 gives 950.
                    Select Case valorepaccsx
                        Case Is < 1000
                            returndvalue = 950
                        Case Is < 1300
                            returndvalue = 1270
                        Case Is < 1600
                            returndvalue = 1590
                        Case Is < 1920
                            returndvalue = 1910
                        Case Else
                            returndvalue = valorepaccsx
                    End Select

                Case Else
                    ' Other models use the steps as their own thresholds. For example, PTDF 1000 +
                    ' 262 = 1262 gives 1270, and a sum of 1270 exactly gives 1590.
                    Select Case valorepaccsx
                        Case Is < 950
                            returndvalue = 950
                        Case Is < 1270
                            returndvalue = 1270
                        Case Is < 1590
                            returndvalue = 1590
                        Case Is < 1910
                            returndvalue = 1910
                        Case Is < 2210
                            returndvalue = 2210
                        Case Else
                            returndvalue = valorepaccsx
                    End Select

            End Select

        Catch ex As Exception

        End Try

        FA_GSLEN = returndvalue
        oArg.Command = "/OK"
    End Function

    Public Function FA_TIPOPORTA(ByVal oArg As Object) As Object
        Dim xserie As String = String.Empty
        Dim xtipo As String = String.Empty
        Dim xposizione As String = String.Empty
        Dim xanta As String = String.Empty
        Dim xcene As String = String.Empty
        Dim settor As String = String.Empty
        Dim arpcod As String = String.Empty
        Dim xrif As String = String.Empty
        Dim xOPZ As String = String.Empty
        Dim VarLTemp As String() = Nothing
        Dim ris As Boolean = False
        Dim autoclave As Boolean = False


        FA_TIPOPORTA = ""

        ' Reads the current record's fields through GetRsField. The series value is used to build
        ' the SE key that is checked for class "WB".
        xserie = O.ExecuteString("{MI: GetRsField;SE;NONE}")
        xtipo = O.ExecuteString("{MI:GetRsField;Typ;NONE}")
        xposizione = O.ExecuteString("{MI:GetRsField;Pos;NONE}")
        xanta = O.ExecuteString("{MI:GetRsField;Ac;NONE}")
        xrif = O.ExecuteString("{MI:GetRsField;Ri;NONE}")
        xOPZ = O.ExecuteString("{MI:GetRsField;OP;NONE}")
        ris = False

        ' Only an option string starting with "2," enables a type code; without it every
        ' recognised type returns "NO".
        If xOPZ.Trim.StartsWith("2,") Then
            ris = True
        End If

        If O.GetValue("SE" & xserie & ".OUT.classkz") = "WB" Then
            autoclave = True
        End If

        ' Types 31, 61 and 32 give CENPA and type 4 gives CENTR. Types 1, 2, 3, 6 and 7 depend on
        ' Ri: "0" or "2" gives the DX variant and anything else the SX variant, with _H2 variants
        ' when the class is "WB". Any other type returns the error text, whatever the option is.
        Select Case xtipo

            Case "31", "61", "32"
                If ris = False Then
                    FA_TIPOPORTA = "NO"
                Else
                    FA_TIPOPORTA = "CENPA"
                End If

            Case "1", "2", "3", "6", "7"
                If ris = False Then
                    FA_TIPOPORTA = "NO"
                Else
                    If autoclave = False Then
                        If xrif = "0" Or xrif = "2" Then
                            FA_TIPOPORTA = "DXPOR"
                        Else
                            FA_TIPOPORTA = "SXPOR"
                        End If
                    Else
                        If xrif = "0" Or xrif = "2" Then
                            FA_TIPOPORTA = "DX_H2"
                        Else
                            FA_TIPOPORTA = "SX_H2"
                        End If
                    End If


                End If

            Case "4"
                If ris = False Then
                    FA_TIPOPORTA = "NO"
                Else
                    FA_TIPOPORTA = "CENTR"
                End If

            Case Else
                FA_TIPOPORTA = "ERROR su FA_TIPOPORTA"

        End Select
        oArg.Command = "/OK"

    End Function

#End Region


End Class
