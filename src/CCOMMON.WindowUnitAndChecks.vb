' Window-type air handling units are sized and checked here, through functions called with an
' argument object whose item(1), item(2) and so on carry string parameters. Every function reads
' and computes from configuration values fetched by path strings through O.GetValue,
' O.ExecuteString and O.Lookup, and writes nothing back to the configuration. The functions cover
' door sizes, bag filter layouts, freeze probe and extra filter presence, coil fit checks and
' airflow or pressure display text. Some of them set oArg.Command to "/OK" before returning.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Windows.Forms
Imports airChillWrapper
Imports airCalcMacroWrapper
Imports Drake103App
Imports AclMkrTools
Imports AclMkWrp
Imports DrakeUI
Imports DrakeUI.Framework

Partial Friend Class CCOMMON

    ''' <summary>
    ''' Ritorna la misura della porta per le UTA finestra
    ''' </summary>
    Function FA_DoorFTH(ByVal oArg As Object) As Integer
        'la funzione lavora soltanto per le UTA finestra
        If Not O.GetValue("SE.OUT.classkz").Trim = "FTH" Then
            ' -1 tells the caller that the unit is not of class FTH, so no door size applies.
            FA_DoorFTH = -1
            Exit Function
        End If
        ' Default result is 0, which stays when a mode's conditions are not met, for example
        ' "2Socket" without both flags.
        FA_DoorFTH = 0

        ' Selezione Porte
        Dim Porta As String = oArg.item(1).ToString.Trim
        ' CC1 and CC2 become True when the first or second component has an accessory of type
        ' MSOCKET or DIFFPRE.
        Dim CC1 As Boolean = False
        Dim CC2 As Boolean = False

        ' SE.co must hold at least two comma-separated component numbers, otherwise tmp(1) throws;
        ' the parts are converted to Integer implicitly.
        Dim wCO As String = O.GetValue("SE.co")
        Dim tmp() As String = Split(wCO, ",")
        Dim nCO1 As Integer = tmp(0)
        Dim nCO2 As Integer = tmp(1)

        ' FilCO1 chooses between the narrow and wide base sizes, and FilCO2 is added only in
        ' "Porta" mode; wMtp is used only for the 610 cap.
        Dim FilCO1 As Integer = O.GetValue("CO" & nCO1 & ".OUT.flen")
        Dim FilCO2 As Integer = O.GetValue("CO" & nCO2 & ".OUT.flen")
        Dim wMtp As Integer = O.GetValue("CO" & nCO2 & ".OUT.mtpid")


        Dim wAcLib As String = O.GetValue("CO" & nCO1 & ".ac")
        Dim tmpAcLib() As String = Split(wAcLib, ",")
        Dim LenArray As Integer = 0

        ' The scan stops at the first matching accessory, since one is enough to set the flag.
        For i = 0 To tmpAcLib.Count - 1
            If O.GetValue("AC" & tmpAcLib(i) & ".OUT.textext") = "MSOCKET" Then
                CC1 = True
                Exit For
            ElseIf O.GetValue("AC" & tmpAcLib(i) & ".OUT.textext") = "DIFFPRE" Then
                CC1 = True
                Exit For
            End If
        Next

        Dim wAcLib2 As String = O.GetValue("CO" & nCO2 & ".ac")
        Dim tmpAcLib2() As String = Split(wAcLib2, ",")

        For i = 0 To tmpAcLib2.Count - 1
            If O.GetValue("AC" & tmpAcLib2(i) & ".OUT.textext") = "MSOCKET" Then
                CC2 = True
                Exit For
            ElseIf O.GetValue("AC" & tmpAcLib2(i) & ".OUT.textext") = "DIFFPRE" Then
                CC2 = True
                Exit For
            End If
        Next

        ' Mode "control" returns 1 or 2 only when both components have the accessory; "size",
        ' "Porta" and "2Socket" are handled below, and any other text gives -1.
        If Porta <> "control" Then
            If Porta = "size" Then
                ' The base width is 150 or 200 when both components have the accessory and 100 or
                ' 150 otherwise, with 50 on FilCO1 as the boundary.
                If CC2 = True And CC1 = True Then
                    If FilCO1 <= 50 Then
                        FA_DoorFTH = 150
                    ElseIf FilCO1 > 50 Then
                        FA_DoorFTH = 200
                    End If
                Else
                    If FilCO1 <= 50 Then
                        FA_DoorFTH = 100
                    ElseIf FilCO1 > 50 Then
                        FA_DoorFTH = 150
                    End If
                End If

            ElseIf Porta = "Porta" Then
                If CC2 = True And CC1 = True Then
                    If FilCO1 <= 50 Then
                        LenArray = 150
                    ElseIf FilCO1 > 50 Then
                        LenArray = 200
                    End If
                Else
                    If FilCO1 <= 50 Then
                        LenArray = 100
                    ElseIf FilCO1 > 50 Then
                        LenArray = 150
                    End If
                End If

                ' The net correction is +25. Example: both flags set, FilCO1 = 48 gives 150;
                ' FilCO2 = 400 gives 150 + 400 + 25 = 575, which becomes door size 610.
                LenArray = LenArray + FilCO2 - 25 + 40 + 10  'correzione lunghezza
                ' The length is rounded up to the next door size 450, 610, 770 or 930; a length of
                ' 930 or more falls back to 610.
                Select Case LenArray
                    Case Is < 450
                        FA_DoorFTH = 450
                    Case Is < 610
                        FA_DoorFTH = 610
                    Case Is < 770
                        FA_DoorFTH = 770
                    Case Is < 930
                        FA_DoorFTH = 930
                    Case Else
                        FA_DoorFTH = 610
                End Select

                ' When the second component's mtpid is 37, the door is capped at 610, so 770 and
                ' 930 are not returned.
                If FA_DoorFTH > 610 AndAlso wMtp = 37 Then
                    FA_DoorFTH = 610
                End If

            ElseIf Porta = "2Socket" Then
                ' porta da 2 sockets
                If CC2 = True And CC1 = True Then
                    ' Returns 1 only when both components have the accessory, otherwise the
                    ' default 0 stays.
                    FA_DoorFTH = 1
                End If
            Else
                FA_DoorFTH = -1
            End If

        Else

            ' Example: both flags set with FilCO1 = 60 returns 2; without both flags the result
            ' stays 0.
            If CC1 = True And CC2 = True Then
                If FilCO1 <= 50 Then
                    FA_DoorFTH = 1
                ElseIf FilCO1 > 50 Then
                    FA_DoorFTH = 2
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Pulsante larghezza porta
    ''' </summary>
    Function FA_DoorFT(ByVal oArg As Object) As Integer
        ' Same stepping as the "Porta" mode of FA_DoorFTH but with a fixed base of 100 and a +15
        ' correction. Example: flen 48 gives 163, so 450; flen 500 gives 615, so 770.
        FA_DoorFT = 0
        Dim LenCO As Integer = O.GetValue("SE.CO1.OUT.flen")
        Dim LenArray As Integer = 0

        LenArray = 100 + LenCO - 25 + 40 'correzione lunghezza
        ' A length of 930 or more returns 610, as in FA_DoorFTH.
        Select Case LenArray
            Case Is < 450
                FA_DoorFT = 450
            Case Is < 610
                FA_DoorFT = 610
            Case Is < 770
                FA_DoorFT = 770
            Case Is < 930
                FA_DoorFT = 930
            Case Else
                FA_DoorFT = 610
        End Select

    End Function

    ''' <summary>
    '''  Riceve: larghezza, altezza 
    '''  Ritorna: layout di filtri a tasche 
    ''' </summary>
    Function FA_LayoutFT(ByVal oArg As Object) As Object

        ' The result is "A;B", where A lists filter widths across the casing width and B lists
        ' them up the casing height, each as comma-separated sizes.
        Dim wRes As String = String.Empty
        Dim wResA As String = String.Empty
        Dim wResB As String = String.Empty

        'Recupero l'altezza del cassero e assegno il layout del filtro
        Dim Cds As String = oArg.item(1)
        ' item(1) is appended directly to "SE", so it must be a section number or empty text.
        Dim CasHt As Integer = O.GetValue("SE" & Cds & ".OUT.intheight")
        Dim CasLe As Integer = O.GetValue("SE" & Cds & ".OUT.intwidth")


        ' The height decides wResB; heights not listed leave it empty and trigger the fallback
        ' below.
        Select Case CasHt
            Case 410
                wResB = "305"
            Case 570
                wResB = "508"
            Case 730
                wResB = "610"
            Case 890
                ' At height 890 and 1050 the width also changes the vertical split, so the two
                ' lists depend on both dimensions.
                If CasLe = 940 Then
                    wResB = "610"
                ElseIf CasLe = 1100 Then
                    wResB = "508"
                Else
                    wResB = "508,305"
                End If
            Case 1050
                Select Case CasLe
                    Case 940, 1100, 1580, 1740, 2860
                        wResB = "610,305"
                    Case Else
                        wResB = "508,508"
                End Select
            Case 1210
                wResB = "610,508"
            Case 1530
                wResB = "610,610,305"
            Case 1850
                wResB = "610,610,610"
            Case 2170
                wResB = "610,610,610,305"
            Case 2330
                Select Case CasLe
                    Case 2220, 2860, 3500, 4140
                        wResB = "610,610,610,305"
                    Case Else
                        wResB = "610,610,508,508"
                End Select
        End Select

        'RESA
        Select Case CasLe
            Case 620, 780
                wResA = "610"
            Case 940
                Select Case CasHt
                    Case 410, 570
                        wResA = "610"
                    Case Else
                        wResA = "610,305"
                End Select
            Case 1100
                Select Case CasHt
                    Case 410, 570
                        wResA = "610"
                    Case 730, 890
                        wResA = "508,508"
                    Case 1050, 1210, 1530
                        wResA = "305,610"
                End Select
            Case 1260
                wResA = "610,610"
            Case 1420
                Select Case CasHt
                    Case 730, 1850
                        wResA = "305,508,508"
                    Case Else
                        wResA = "610,610"
                End Select
            Case 1580
                Select Case CasHt
                    Case 410, 570, 890
                        wResA = "610,610"
                    Case 730, 1050, 1210, 1530, 1850
                        wResA = "305,610,610"
                End Select
            Case 1740
                Select Case CasHt
                    Case 410, 570, 890
                        wResA = "610,610"
                    Case 730
                        wResA = "610,508,610"
                    Case 1050, 1210, 1530, 1850, 2170
                        wResA = "508,610,610"
                End Select
            Case 1900
                wResA = "610,610,610"
            Case 2220
                Select Case CasHt
                    Case 570, 890, 1050
                        wResA = "610,610,610"
                    Case 730, 1210, 1530, 1850, 2170, 2330
                        wResA = "305,610,610,610"
                End Select
            Case 2540
                wResA = "610,610,610,610"
            Case 2860
                Select Case CasHt
                    Case 890
                        wResA = "610,610,610,610"
                    Case 1050, 1210, 1530, 1850, 2170, 2330
                        wResA = "610,610,610,610,305"
                End Select
            Case 3180
                wResA = "610,610,610,610,610"
            Case 3500
                wResA = "610,610,610,610,610,305"
            Case 3820
                wResA = "610,610,610,610,610,610"
            Case 4140
                wResA = "610,610,610,610,610,610,305"
            Case 4460
                wResA = "610,610,610,610,610,610,610"
        End Select


        ' If either dimension was unmatched, a default "610;305" is returned and the user is shown
        ' a message box.
        If wResA = String.Empty Or wResB = String.Empty Then
            wResA = "610"
            wResB = "305"
            MsgBox("ERRORE NEL DISEGNO del filtro a tasche! " & vbCrLf & "Contattare l'ufficio tecnico\it (FA_layoutFT)")
        End If

        ' Example: height 890 and width 1100 give wResB "508" and wResA "508,508", so the result
        ' is "508,508;508".
        wRes = wResA & ";" & wResB
        oArg.Command = "/OK"
        Return wRes

    End Function

    ''' <summary>
    ''' verifica presenza sonda sbrinamento, restituisce 1
    ''' </summary>
    Public Function FA_ControlFreezeProbe(ByVal oArg As Object) As Object
        ' Returns 1 if a FreezeProbe part is recorded for the given section, otherwise 0.
        Dim FlagAdd As Integer = 0
        Dim CmpId As String
        Dim DBMsr As String

        'Cerca se esiste almeno una batteria freezeprobe
        CmpId = oArg.item(1)
        ' item(1) is a section number; the parts list stores sections as "SE" plus that number in
        ' field 1.
        CmpId = "SE" & CmpId
        DBMsr = O.GetValue("GD.MSR.parts")
        ' GD.MSR.parts holds records separated by "§" with fields separated by "|"; an empty list
        ' leaves the result 0.
        If DBMsr <> "" Then
            Dim AM() As String = StringEx.Split(DBMsr, "§", False)
            Dim aSep() As String = {}
            Dim k As Integer
            For k = 0 To AM.Length - 1
                aSep = StringEx.Split(AM(k), "|", False)

                ' Field 1 is the section id and field 4 the part type; the first match ends the
                ' search.
                If aSep(1) = CmpId And aSep(4) = "FreezeProbe" Then
                    FlagAdd = 1
                    Exit For
                End If
            Next
        End If

        oArg.Command = "/OK"
        Return FlagAdd
    End Function


    ''' <summary>
    ''' Ottimizza i filtri per variabile 8103
    ''' </summary>
    Public Function FA_OptimizeFilter(ByVal oArg As Object) As Object
        ' The arguments are read by position: item(1) and item(2) are the two values compared with
        ' "0", item(3) the product code and item(4) the type code.
        Dim Add As Integer = 0
        Dim Cl As String = oArg.item(1)
        Dim ClL As String = oArg.item(2)
        Dim Pr As String = oArg.item(3)
        Dim Tp As String = oArg.item(4)

        ' The exclusions return 0 before the values are checked, so PTDF or CFK/CFE give 0 even
        ' when the values are non-zero.
        If Pr = "PTDF" Then
            Return Add
        End If

        If Tp = "CFK" Or Tp = "CFE" Then
            Return Add
        End If

        ' Returns 1 as soon as either value differs from "0".
        If Cl = "0" And ClL = "0" Then
            Return Add
        Else
            Add = 1
            Return Add
        End If

    End Function

    ''' <summary>
    ''' Richiede il filtro F8 richiamato solo per unità in mandata quando il F7 è inclinato
    ''' </summary>
    Public Function FA_FilFHinclined(ByVal oArg As Object) As Object
        ' item(1) is the section number and item(2) the filter efficiency code; the result is 1
        ' when the extra filter is to be added, otherwise 0.
        Dim Add As Integer = 0
        Dim Cmp As Integer = oArg.Item(1)
        Dim Ef As String = oArg.item(2)

        Dim CmpUNA As String = O.GetValue("SE" & Cmp & ".OP")
        ' The class of the previous unit section is read; "?" is the value that leads to the
        ' search over the OP components below.
        Dim sPrevClassKz As String = O.ExecuteString("{UN.SE-1.OUT.classkz}")
        Dim WithBy As String = O.GetValue("SE" & Cmp & ".CO1.INP.withby")
        Dim Typ As Integer = O.GetValue("SE" & Cmp & ".CO1.CAD.GsTyp")

        Dim ClassKzSE As String = String.Empty
        Dim UtyType As String = String.Empty

        Dim CmpArr() As String


        CmpArr = Split(CmpUNA, ",")

        ' A withby value of "3" returns 0 before any other check.
        If WithBy = "3" Then
            Return Add
        End If

        ' With GsTyp 0, "FR" marks the filter for adding and the checks go on, while any other
        ' code returns 1 at once.
        If Typ = 0 Then
            If Ef = "FR" Then
                Add = 1
            Else
                Return 1 'Non c'è un filtro di estrazione
            End If
        End If

        'Se è un unità di trattamento aria
        'mi assicuro che ci sia un filtro in estrazione
        If sPrevClassKz = "?" Then
            ' Only the first OP component with airtyp "1" is examined; if its class is not "E" the
            ' filter is added, and the loop ends either way.
            For i = 0 To CmpArr.Length - 1
                UtyType = O.GetValue("OP" & CmpArr(i) & ".OUT.airtyp")
                ClassKzSE = O.GetValue("OP" & CmpArr(i) & ".OUT.classkz")
                If UtyType = "1" Then
                    If ClassKzSE <> "E" Then
                        Add = 1
                    End If
                    Exit For
                End If
            Next
        End If


        ' The final say comes from the filter table: the model name prefixed with "FM" is turned
        ' into a unit id, and if that unit has no row of filter type 5 the result drops to 0.
        If Add = 1 And Ef = "FR" Then 'Questa parte controlla se sia il caso di mettere il filtro FM mentre mancanza di materiale
            Dim ModelStringFM As String = "FM" & O.GetValue("UN1.US.model")
            Dim UnitID As Integer = O.ExecuteString("{MI:LOOKUP;U01ID;tblUnit01;U01TextS='" & ModelStringFM & "'}")
            Dim vIDsString = "select FqID from tblFilQta where U01ID=" & UnitID & " AND FilSTID=5" 'filqta 5 è il tipo di filtro F8

            ' A failed query or lookup is swallowed, so Add keeps its previous value.
            Try
                Dim oRs = O.Mkr.OpenRs(vIDsString, True)
                If oRs.EOF = True Then
                    Add = 0
                End If
                oRs.Close()
                oRs = Nothing
            Catch ex As Exception
            End Try
        End If

        Return Add
    End Function

    ''' <summary>
    ''' Ridisegna gli stampini ERRATI ELIMINAR (per sellenix 64Bit)
    ''' </summary>
    Public Function FA_StampErrorBA(ByVal oArg As Object) As Object

        ' item(1) is the coil component number and item(2) the rule, "Length" or "Height"; any
        ' other rule returns 0.
        Dim FlagRes As Integer = 0
        Dim nBSE As Integer = oArg.item(1)
        Dim Rule As String = oArg.item(2)
        Dim BSE As Integer = O.GetValue("CO" & nBSE & ".se")
        Dim Tip As String = String.Empty

        ' Tip picks the sub-path of the coil values, giving keys such as "CO3.OUT.KVT1.width" for
        ' ERH, "CO3.OUT.KVT2.width" for ERC and "CO3.OUT.width" otherwise.
        Dim ClassKzMe As Object = O.GetValue("SE.OUT.ClassKz")
        If ClassKzMe = "ERH" Then
            Tip = ".KVT1."
        ElseIf ClassKzMe = "ERC" Then
            Tip = ".KVT2."
        Else
            Tip = "."
        End If

        ' For ERH/ERC, when the coil's own section has a different class, the unit's sections are
        ' scanned and the last one with the current class is used for the dimensions.
        If ClassKzMe = "ERH" Or ClassKzMe = "ERC" Then
            Dim ClassKz As String = O.GetValue("SE" & BSE & ".OUT.classkz")
            If ClassKzMe <> ClassKz Then
                Dim Unit As String = O.GetValue("UN.SE")
                Dim UnitArr() As String = Split(Unit, ",")
                For i = 0 To UnitArr.Length - 1
                    If O.GetValue("SE" & UnitArr(i) & ".OUT.classkz") = ClassKzMe Then
                        BSE = UnitArr(i)
                    End If
                Next
            End If
        End If

        If Rule = "Length" Then
            Dim SPSize As Integer = O.GetValue("SE" & BSE & ".OUT.intwidth")
            Dim SPForza As Integer = O.ExecuteString("{M:FA_DatiBatteria;SPFORCINE}")
            Dim iCoilWidth As Integer = O.GetValue("CO" & nBSE & ".OUT" & Tip & "width")
            Dim Nip As Integer = O.ExecuteString("{M:FA_DatiBatteria;NIPPLI}")

            Dim varConIn As Integer = O.GetValue("CO" & nBSE & ".OUT" & Tip & "conin")
            Dim varQtaw As Integer = O.GetValue("CO" & nBSE & ".INP" & Tip & "qtaw")


            ' A quantity of 0 is raised to 1 before it is passed on.
            If varQtaw = 0 Then
                varQtaw = 1
            End If

            ' When fabid is 20 and conin is 40, 54 is used as the connection value instead.
            If O.GetValue("CO" & nBSE & ".OUT.FAB.fabid") = 20 And O.GetValue("CO" & nBSE & ".OUT" & Tip & "conin") = 40 Then
                varConIn = 54
            End If

            ' The fit test itself is done by ControlWidthBA; this function only gathers the
            ' section width, coil width, fork and nipple data, connection and quantity.
            FlagRes = Condivise_.CondiviseF.ControlWidthBA(SPSize, SPForza, iCoilWidth, Nip, varConIn, varQtaw)

        ElseIf Rule = "Height" Then
            Dim SPHeight As Integer = O.GetValue("SE" & BSE & ".OUT.intheight")
            Dim HCI As Integer = O.ExecuteString("{M:FA_DatiBatteria;HCI}")
            Dim HCS As Integer = O.ExecuteString("{M:FA_DatiBatteria;HCS}")
            ' The geometry group comes from two lookups: the coil's wtid gives a WtgID in
            ' tblWtBase, which then gives WtgGeoH in tblWtGrp.
            Dim TypeWTG As Integer = O.Lookup("WtgGeoH", "tblWtGrp", "WtgID=" & O.Lookup("WtgID", "tblWtBase", "WtID=" & O.GetValue("CO" & nBSE & ".INP" & Tip & "wtid")))
            Dim iCoilRows As Integer = O.GetValue("CO" & nBSE & ".OUT" & Tip & "rlg")
            Dim FlagVTS As Boolean = O.ExecuteString("{MI:LISTTEST;CO.AC;OUT.textext;DRAINS}")
            Dim FlagDrain As Boolean = O.ExecuteString("{MI:LISTTEST;SE.SC;OUT.name;VTS}")
            ' ControlHeightBA receives the section height, the HCI and HCS values, the geometry
            ' group, the coil rows and the two accessory flags in that order.
            FlagRes = Condivise_.CondiviseF.ControlHeightBA(SPHeight, HCI, HCS, TypeWTG, iCoilRows, FlagVTS, FlagDrain)
        End If

        Return FlagRes
    End Function


    ''' <summary>
    ''' Builds one text cell for a unit's data table: item(1) is the unit number, item(2) the field
    ''' ("Meh" for the airflow unit, "Airflow" or "PSU"), and item(3) "First" for the value as
    ''' entered or anything else for the converted line. In FMode 1 unit 1 returns empty and any
    ''' other unit is read as unit 1; in FMode 0 unit 2 returns empty.
    ''' </summary>
    Public Function FA_DataUN(ByVal oArg As Object) As Object
        'PORTATA ARIA
        Dim vUnitSE As String = oArg.item(1)
        Dim vDataUN As String = oArg.item(2)
        Dim vLineOrder As Object = oArg.item(3)
        Dim vDataUNFirst As String = String.Empty
        Dim vDataUnCnv As String = String.Empty
        Dim vAirflowUnit As String = String.Empty
        Dim vAirflow As Double = -1
        Dim vAirflowConverted As Double = -1

        If O.GetValue("GD.DES.FMode") = 1 Then
            If vUnitSE = 1 Then Return vDataUNFirst
            vUnitSE = 1
        End If
        If O.GetValue("GD.DES.FMode") = 0 And vUnitSE = 2 Then Return vDataUNFirst

        vAirflowUnit = O.GetValue("UN" & vUnitSE & ".AVAR.sid4")
        vAirflow = O.GetValue("UN" & vUnitSE & ".AVAR.fld4")

        ' Conversions: m³/h to m³/s divides by 3600 and rounds to 2 decimals, so 7200 gives 2;
        ' m³/s to m³/h multiplies by 3600; cfm is multiplied by 1.69901 and shown as m³/h. Other
        ' units leave the converted value at -1 with no unit text.
        Select Case vAirflowUnit
            Case "m³/h"
                vDataUnCnv = "m³/s"
                vAirflowConverted = Math.Round(vAirflow / 3600, 2)
            Case "m³/s"
                vDataUnCnv = "m³/h"
                vAirflowConverted = Math.Round(vAirflow * 3600, 0)
            Case "cfm"
                vDataUnCnv = "m³/h"
                vAirflowConverted = Math.Round(vAirflow * 1.69901, 0)
        End Select


        If vDataUN = "Meh" Then
            If vLineOrder = "First" Then
                vDataUNFirst = vAirflowUnit
            Else
                vDataUNFirst = vDataUnCnv
            End If
        ElseIf vDataUN = "Airflow" Then
            If vLineOrder = "First" Then
                vDataUNFirst = vAirflow.ToString()
            Else
                ' -1 means no conversion took place, so the second line stays empty instead of
                ' showing -1.
                If vAirflowConverted = -1 Then
                    vDataUNFirst = ""
                Else
                    vDataUNFirst = vAirflowConverted.ToString()
                End If
            End If
        ElseIf vDataUN = "PSU" Then
            ' Pressure is shown as entered when its unit is PA, falling back to GD.NRES.OUT.dpextu
            ' plus the unit number when the field holds a single space; INH2O values pass through
            ' Sistema_Virgole; any other unit uses the dpextu value directly.
            If O.GetValue("UN" & vUnitSE & ".AVAR.sid6").ToString.ToUpper = "PA" Then
                vDataUNFirst = O.GetValue("UN" & vUnitSE & ".AVAR.FLD6")
                If vDataUNFirst = " " Then
                    vDataUNFirst = O.GetValue("GD.NRES.OUT.dpextu" & vUnitSE)
                End If
            ElseIf O.GetValue("UN" & vUnitSE & ".AVAR.sid6").ToString.ToUpper = "INH2O" Then
                vDataUNFirst = Sistema_Virgole(O.GetValue("UN" & vUnitSE & ".AVAR.FLD6"))
            Else
                vDataUNFirst = O.GetValue("GD.NRES.OUT.dpextu" & vUnitSE)
            End If
        End If

        ' An unknown field name returns an empty string.
        Return vDataUNFirst
    End Function


End Class
