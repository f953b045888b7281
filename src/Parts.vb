''' <summary>
''' Loads a parts catalogue from eight sheets of one Excel workbook into SinglePart objects, then
''' serves them by flat index or by group. The constructor runs the load, so the parts are available
''' as soon as the object exists. Each part read goes into AllParts and into the group list that
''' matches its sheet. Both lists hold the same object, so a change made through one list, as
''' SetPrice makes on QE, is also seen through the other. Lookups take zero-based indexes into these
''' lists.
''' </summary>
Public Class Parts
    Public Property AllParts As ArrayList = New ArrayList
    Public Property ValvoleBatterie As ArrayList = New ArrayList
    Public Property ServoComandiSerrande As ArrayList = New ArrayList
    Public Property RaccordiTubazioniIdrauliche As ArrayList = New ArrayList
    Public Property QE As ArrayList = New ArrayList
    Public Property SondeTrasduttori As ArrayList = New ArrayList
    Public Property TerminaliControlloriSchede As ArrayList = New ArrayList
    Public Property CablaggioMontaggio As ArrayList = New ArrayList
    Public Property InputOutput As ArrayList = New ArrayList
    Public Sub New()

        ' The lists are never cleared, so calling UploadPartsOnGroups again later would append
        ' every part a second time.
        Me.UploadPartsOnGroups()

    End Sub

    Public Sub UploadPartsOnGroups()

        ' One reader object is reused for all eight sheets, so each sheet is opened at the top of
        ' the loop and closed at the bottom before the next one opens.
        Dim x1 As New iscxlsvb6.CXls

        For i As Integer = 1 To 8

            ' The loop counter picks the sheet here and the target list further down, so both
            ' Select Case blocks must keep the same numbering, from 1 for valves to 8 for IO.
            Select Case i

                Case 1
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsValvole", False, "")
                Case 2
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsSerrande", False, "")
                Case 3
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsRaccTub", False, "")
                Case 4
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsQE", False, "")
                Case 5
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsSondeTrasduttori", False, "")
                Case 6
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsTermContrSche", False, "")
                Case 7
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsCablMont", False, "")
                Case 8
                    x1.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\codiciOutput.xlsx", "PartsIO", False, "")

            End Select

            ' Reading starts at row 2, so row 1 of each sheet is never turned into a part.
            For row As Integer = 2 To x1.LastRow

                ' A row whose column 2, the code, is empty is skipped entirely and adds no part to
                ' any list.
                If x1.CellIndex(row, 2) <> Nothing Then ' se la riga è compilata e non vuota

                    ' queste due proprietà vengono lette dal codice prodotto
                    Dim part As New SinglePart
                    part.idP = CInt(x1.CellIndex(row, 1))
                    part.codice = CStr(x1.CellIndex(row, 2))
                    part.pText(0) = CStr(x1.CellIndex(row, 5)) ' codice componente
                    part.pText(1) = CStr(x1.CellIndex(row, 68)) ' abbreviazione prodotto
                    part.pText(2) = CStr(x1.CellIndex(row, 66)) ' tipologia componente
                    part.pText(3) = CStr(x1.CellIndex(row, 69)) ' tipologia componente
                    part.pText(4) = CStr(x1.CellIndex(row, 70)) ' funzionalità prodotto
                    part.pText(5) = CStr(x1.CellIndex(row, 71)) ' tipologia cablaggio

                    ' informazioni specializzate del componente di qualsiasi tipo - riempita a mano nel file fonte oppure compilata nel codice centrale
                    If x1.CellIndex(row, 7) <> Nothing Then part.pInfo = CStr(x1.CellIndex(row, 7))
                    ' Optional cells are assigned only when filled, and otherwise the SinglePart
                    ' default stays; the unguarded CInt calls expect a number in their cells or
                    ' they throw.
                    If x1.CellIndex(row, 8) <> Nothing Then part.Meh = CStr(x1.CellIndex(row, 8))

                    ' queste informazioni vengono trasportati nell'OS
                    part.DTp = CInt(x1.CellIndex(row, 10))
                    part.Gass = CInt(x1.CellIndex(row, 11))
                    part.Dgrp = CStr(x1.CellIndex(row, 12))
                    ' The key is stored only when column 13 is not the text "0", so a 0 there
                    ' leaves LKey at its default.
                    If x1.CellIndex(row, 13) <> "0" Then part.LKey = CStr(x1.CellIndex(row, 13))
                    part.fab = CInt(x1.CellIndex(row, 52))

                    ' proprietà tecniche principali - valori
                    part.ValueMin = Sistema_Virgole(x1.CellIndex(row, 30))
                    ' Decimal columns pass through Sistema_Virgole first, so the separator in the
                    ' cell text matches the one the current culture uses.
                    part.ValueMax = Sistema_Virgole(x1.CellIndex(row, 31))
                    part.ForceNm = Sistema_Virgole(x1.CellIndex(row, 34))
                    part.DamperMq = Sistema_Virgole(x1.CellIndex(row, 35))
                    part.kvs = Sistema_Virgole(x1.CellIndex(row, 37))
                    part.DN = CStr(x1.CellIndex(row, 38))
                    part.nWayValve = CInt(x1.CellIndex(row, 39))
                    part.valveRaccordoFilettato = CStr(x1.CellIndex(row, 40))
                    part.valveRaccordoHighT = CStr(x1.CellIndex(row, 41))
                    part.valveRaccordoLowT = CStr(x1.CellIndex(row, 42))
                    part.valveServoComando = CStr(x1.CellIndex(row, 43))
                    If x1.CellIndex(row, 114) <> Nothing Then part.cablaggio = CStr(x1.CellIndex(row, 114))
                    ' Mounting data joins columns 115 to 118 with commas, so cells A, B, C and D
                    ' give "A,B,C,D"; it is read only when column 115 is filled.
                    If x1.CellIndex(row, 115) <> Nothing Then part.montaggio = CStr(x1.CellIndex(row, 115) & "," & x1.CellIndex(row, 116) & "," & x1.CellIndex(row, 117) & "," & x1.CellIndex(row, 118))

                    ' queste proprietà tecniche principali vengono lette dal codice prodotto
                    part.P01 = CInt(x1.CellIndex(row, 14))
                    part.P02 = CInt(x1.CellIndex(row, 15))
                    part.P03 = CInt(x1.CellIndex(row, 16))
                    part.P04 = CInt(x1.CellIndex(row, 17))
                    part.P05 = CInt(x1.CellIndex(row, 18))

                    'proprietà introdotte per valvola e serranda
                    part.jsOnOff = part.P01
                    ' The on/off and modulating flags are not read from their own columns but
                    ' copied from P01 and P02.
                    part.jsModulante = part.P02
                    part.jsRitornoMolla = CInt(x1.CellIndex(row, 36))

                    ' questa informazione è un testo visualizzato a video quando ci passi sopra sul prodotto con il mouse e spiega a cosa serve lo strumento
                    part.pNotes = CStr(x1.CellIndex(row, 6))

                    'tipo di attuaore e caratteristiche componente
                    part.groupType = CInt(x1.CellIndex(row, 33))
                    part.volt = CStr(x1.CellIndex(row, 44))
                    part.mm2Cablaggio = Sistema_Virgole(x1.CellIndex(row, 48))
                    If x1.CellIndex(row, 54) <> Nothing Then part.interruttoreAux = CInt(x1.CellIndex(row, 54))
                    If x1.CellIndex(row, 55) <> Nothing Then part.codiceInterruttoreAux = CStr(x1.CellIndex(row, 55))
                    If x1.CellIndex(row, 61) <> Nothing Then part.elementoInCampo = CBool(x1.CellIndex(row, 61))

                    ' Parts enter AllParts in sheet order and then row order, and GetSinglePart
                    ' indexes them in that order.
                    AllParts.Add(part)
                    ' aggiungi il record della riga che hai letto al file xls alla collection di questa classe, cioè all'arraylist di questa classe
                    Select Case i

                        Case 1
                            ValvoleBatterie.Add(part)
                        Case 2
                            ServoComandiSerrande.Add(part)
                        Case 3
                            RaccordiTubazioniIdrauliche.Add(part)
                        Case 4
                            QE.Add(part)
                        Case 5
                            SondeTrasduttori.Add(part)
                        Case 6
                            TerminaliControlloriSchede.Add(part)
                        Case 7
                            CablaggioMontaggio.Add(part)
                        Case 8
                            InputOutput.Add(part)
                    End Select

                End If
            Next

            x1.CloseSheet()

        Next

    End Sub

    Public Function Count() As Integer
        Return Me.AllParts.Count
    End Function

    ''' <summary>
    ''' _indice is a zero-based position in AllParts, and any value outside 0 to Count - 1 makes
    ''' ArrayList throw.
    ''' </summary>
    Public Function GetSinglePart(ByVal _indice As Integer) As SinglePart
        Dim part As New SinglePart
        part = CType(AllParts.Item(_indice), SinglePart)
        Return part
    End Function

    ''' <summary>
    ''' _group takes the sheet name without its "Parts" prefix, so "RaccTub" selects
    ''' RaccordiTubazioniIdrauliche. An unrecognized group returns the new, empty SinglePart created
    ''' below instead of throwing.
    ''' </summary>
    Public Function GetGroupSinglePart(ByVal _group As String, ByVal _indice As Integer) As SinglePart
        Dim part As New SinglePart

        Select Case _group

            Case "Valvole"
                part = CType(ValvoleBatterie.Item(_indice), SinglePart)
            Case "Serrande"
                part = CType(ServoComandiSerrande.Item(_indice), SinglePart)
            Case "RaccTub"
                part = CType(RaccordiTubazioniIdrauliche.Item(_indice), SinglePart)
            Case "QE"
                part = CType(QE.Item(_indice), SinglePart)
            Case "SondeTrasduttori"
                part = CType(SondeTrasduttori.Item(_indice), SinglePart)
            Case "TermContrSche"
                part = CType(TerminaliControlloriSchede.Item(_indice), SinglePart)
            Case "CablMont"
                part = CType(CablaggioMontaggio.Item(_indice), SinglePart)
            Case "IO"
                part = CType(InputOutput.Item(_indice), SinglePart)
        End Select

        Return part
    End Function

    ''' <summary>
    ''' Prices the first QE part, in list order, whose code contains "Avviso_Qe_" followed by
    ''' _typeQE. Because Contains tests for a substring, _typeQE "3" matches a code containing
    ''' "Avviso_Qe_3" and also one containing "Avviso_Qe_30". If no code matches, nothing changes.
    ''' </summary>
    Public Sub SetPrice(ByVal _price As Integer, ByVal _typeQE As String)
        Dim qeMade As Boolean = False
        Dim riferimentoCodice As String = "Avviso_Qe_" & _typeQE

        Dim min As Integer
        min = Me.QE.Count - 1

        For i As Integer = 0 To min
            Dim singleQE As SinglePart = CType(Me.QE.Item(i), SinglePart)

            If singleQE.codice.Contains(riferimentoCodice) Then
                singleQE.Prs = _price
                ' Exit For stops at the first match, so any later QE part with a matching code
                ' keeps its price.
                Exit For
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns its untyped argument with the decimal separators swapped to suit the current
    ''' culture.
    ''' </summary>
    Public Function Sistema_Virgole(ByVal numero)
        ' Converting 0.5 to text for InStr shows which separator the current culture uses. In a
        ' comma culture "1.5" becomes "1,5", and in a dot culture "1,5" becomes "1.5".
        Dim num As Double: num = 0.5: If InStr(num, ",") <> 0 Then numero = Replace(numero, ".", ",") Else If InStr(num, ".") <> 0 Then numero = Replace(numero, ",", ".")

        Return numero
    End Function

End Class
