Imports DrakeUI.Framework

Partial Public Class MyMSR

    Public Function GetDirectCode(_codice As String, _pSection As xSection, Optional _group As String = "CablMont",
        Optional _quantity As Integer = 1, Optional _contenuto As String = "", Optional _value As Double = -1, Optional _segnoAparola As String = "",
Optional _conCablEMont As Boolean = False, Optional _campo As String = "value") As String

        ''_contenuto  può contenere : -'' (nessun criterio dinamico,trovo qeiesto elemento nella lista di encCabl o logic)
        '                              -GR.CABL.MOT (se il contenuto è GR.CABL.MOT, allora devo anche gestire (in myQE) il valore delal sezione dei cavi
        '                               che rappresenta le condutture che servono ad azionare un macchinario

        ''_value rappresenta un valore numerico, può servire per determinare se un macchinario ha una potenza maggiore o minore di un valore
        '' da confrontare
        ''_segnoAparola , per determinare se stiamo cercando un valore superiore o inferiore per il componente che ha _contenuto
        '' _campo può essere 'value', 'voltID' o 'cabl'

        Dim stringaDirectCode As String = String.Empty
        Dim myGroup As String = String.Empty
        Dim numElements As Integer = 0
        Dim Trovato As Boolean = False
        ' Groups not listed here, including the default "CablMont", take their count from
        ' CablaggioMontaggio.
        Select Case _group
            Case "Valvole"
                myGroup = "Valvole"
                numElements = Me.AllParts.ValvoleBatterie.Count
            Case "RaccTub"
                myGroup = "RaccTub"
                numElements = Me.AllParts.RaccordiTubazioniIdrauliche.Count
            Case "IO"
                myGroup = "IO"
                numElements = Me.AllParts.InputOutput.Count
            Case "SondeTrasduttori"
                myGroup = "SondeTrasduttori"
                numElements = Me.AllParts.SondeTrasduttori.Count
            Case "TermContrSche"
                myGroup = "TermContrSche"
                numElements = Me.AllParts.TerminaliControlloriSchede.Count
            Case "QE"
                myGroup = "QE"
                numElements = Me.AllParts.QE.Count
            Case "Serrande"
                myGroup = "Serrande"
                numElements = Me.AllParts.ServoComandiSerrande.Count

            Case Else
                myGroup = _group
                numElements = Me.AllParts.CablaggioMontaggio.Count

        End Select
        Dim SPart As SinglePart
        Dim SPartPREV As SinglePart

        ' The first part that passes the test wins, so the order of the group list decides which
        ' part is taken when ranges overlap.
        For i = 0 To numElements - 1
            SPart = Me.AllParts.GetGroupSinglePart(myGroup, i)
            If i > 0 Then
                SPartPREV = Me.AllParts.GetGroupSinglePart(myGroup, i - 1)
            End If

            ' verifica come contenuto ci sia qualcosa da cercare nella descrizione ('GR.CABL.MOT','GR.CABL REC VEL COST ROT 0,25 MOD')
            If _contenuto <> "" Then
                ''come arriva _contenuto arrivano anche altri valori 
                ''ES RS-125VIN2 _value=125 _segno=""
                ' è probabile che ci siano 2 cabl che contengono la stessa parola es :'GR.CABL.MOT'
                If SPart.GetDescriptionITA.Contains(_contenuto) Then
                    If _value <> -1 Then

                        Select Case _campo
                            Case "value"

                                Select Case _segnoAparola

                                    ' "maggiore" takes the first part whose ValueMin is at most
                                    ' _value, not the closest one.
                                    Case "maggiore"

                                        If SPart.ValueMin <= _value Then 'modificato cos' condì per poter gestire i limiti  di potenza entro il range, (eXAIR e EXAIR idro)
                                            Trovato = True
                                            Exit For
                                        End If

                                    Case "minore"
                                        If SPart.ValueMax >= _value Then
                                            Trovato = True
                                            Exit For
                                        End If
                                    Case "compreso"
                                        If SPart.ValueMin <= _value And _value <= SPart.ValueMax Then
                                            Trovato = True
                                            Exit For
                                        End If

                                End Select

                            Case "voltID"
                                ' "uguale" and "diverso" compare volt as text against
                                ' _value.ToString, so 400 must be stored as "400" and "400.0" does
                                ' not match. The other cases convert volt with CDbl.
                                Dim strId As String = _value.ToString
                                Select Case _segnoAparola

                                    Case "maggiore"

                                        If CDbl(SPart.volt) > _value Then
                                            Trovato = True
                                            Exit For
                                        End If

                                    Case "minore"
                                        If CDbl(SPart.volt) < _value Then
                                            Trovato = True
                                            Exit For
                                        End If

                                    Case "diverso"

                                        If (SPart.volt) <> strId Then
                                            Trovato = True
                                            Exit For
                                        End If
                                    Case "uguale"

                                        If (SPart.volt) = strId Then
                                            Trovato = True
                                            Exit For
                                        End If
                                    Case "hum230"
                                        If CDbl(SPart.volt) = 230 Then
                                            If _value <= SPart.ValueMax Then
                                                Trovato = True
                                                Exit For
                                            End If
                                        End If

                                    Case "hum400"
                                        If CDbl(SPart.volt) = 400 Then
                                            If _value <= SPart.ValueMax Then
                                                Trovato = True
                                                Exit For
                                            End If
                                        End If


                                End Select

                            Case "cabl"
                                ''qui caso del cabl motore

                                Dim vtToUSe As Integer = 0
                                Dim vtMaxToUSe As Integer = 400
                                ' With "CON INV" the part must have groupType 13 and volt 400.
                                ' Otherwise it needs groupType 12, and volt 230 when _segnoAparola
                                ' contains "monoPhase", else 400.
                                If _segnoAparola = "CON INV" Then
                                    vtToUSe = 13
                                Else
                                    vtToUSe = 12
                                    If _segnoAparola.Contains("monoPhase") Then
                                        vtMaxToUSe = 230
                                    End If

                                End If
                                If SPart.groupType = vtToUSe Then
                                    'Prima confronto i valori min e i valori max
                                    If SPart.ValueMin <= _value And SPart.ValueMax >= _value And CDbl(SPart.volt) = vtMaxToUSe Then
                                        ' Valori estremi
                                        Trovato = True
                                        Exit For
                                    ElseIf i > 0 Then ' Per gestire i range ad esempio 15.01 - 0.55 < sottofascia
                                        ' A value that falls in the gap between the previous list
                                        ' entry's ValueMax and this entry's ValueMin is rounded up
                                        ' to this entry. Example: previous max 0.55, this min
                                        ' 0.75, _value 0.6 picks this entry. The previous entry is
                                        ' taken by list position, whatever its groupType or volt.
                                        If _value < SPart.ValueMin And _value > SPartPREV.ValueMax And CDbl(SPart.volt) = vtMaxToUSe Then
                                            ' Valori intermedi
                                            Trovato = True
                                            Exit For
                                        End If
                                    End If

                                End If

                        End Select

                    Else
                        ' With _value = -1 the first part whose description contains _contenuto is
                        ' taken, with no range check.
                        Trovato = True
                        Exit For
                    End If
                End If
            Else
                If SPart.codice = _codice Then
                    Trovato = True
                    Exit For
                End If
            End If


        Next

        If Not Trovato Then

            If _campo = "cabl" Then
                ' A missing cable still records -1 as its cross-section, and an empty string is
                ' returned.
                Me.myQE.AddSezCableLastItem(-1)
            End If

            Return stringaDirectCode
        Else
            ' The counter and the part's id, section and quantity are set even when the part is
            ' left out of the returned string below.
            Me.numberOfSinglePart += 1
            SPart.idP = Me.numberOfSinglePart
            SPart.rifSE = "SE" & _pSection.numberSection
            SPart.quantity = _quantity

            ' When escludiElementiInCampo is set, parts in the field are left out of the returned
            ' string. They still get their cabling, mounting and QE entries.
            If Me.escludiElementiInCampo And SPart.elementoInCampo Then

            Else

                stringaDirectCode = stringaDirectCode + SPart.StringPartAircalc

            End If

            If _conCablEMont Then

                ''( NON DEVO PREOCCUPARMI DEL CONTENUTO DH POART NEL CALCALRA SE è PREOCUPATO DI
                '' SCEGLIERE IL CONTENUTO DIVERSO CHE VIENE POI INIVATO DAL CHIAMANTE. SE VAI A FONDO
                '' VEDRAI CHE ANCHEO ALERTIP VIENE GESTITO SOLO PER VALVOLE E SIMILI, QUINDI QUESTO HA SENSO
                'STO AGGIUNGENDO AMANO UN PEZZO DI RACCOONTO DI CABL MONT. NON REISLVE IL GIUDIZI ONEL MIGLIORE DEI CCODICI
                ' DEL CABL CHE VADO A DEFIINIRE. E POI DA QUESTO PUNTO NON PUò NENAMNCO GESTIRE I SECONDI CODICI CHE SONO SOLI
                'PER CABL NEO EON LE VALVOLE CON SECONDI CODICI ALTERNATIVI (CORPI MULTTIPLI E SIMILI)
                ' SE RITENGO CHE QUESTI CASI SI VERIFICANO RICORSIVAMENTE COSì SARì NECESSARIO INSINUARSI MOLTO IN PROFONDITA IN 
                ' QUESTI CAsi e spostare nel direct code tutta una lista di contenuto concomitante

                ''Verifico se c'è il cablaggio e lo scrivo qui facendo una chiamata ricorsiva
                If SPart.cablaggio <> "" Then
                    ' The recursive calls keep the default _conCablEMont = False and pass no
                    ' _contenuto. They look the code up exactly in the CablaggioMontaggio count
                    ' and go only one level deep.
                    stringaDirectCode = stringaDirectCode + GetDirectCode(_codice:=SPart.cablaggio, _pSection:=_pSection, _group:="CablMont", _quantity:=_quantity)
                End If

                'Verifico se c'è il montaggio divide ancora i due codici e lo scrivo qui facendo una chiamata ricorsiva
                If SPart.montaggio <> "" Then
                    'Trovo il codice di montaggio, anche se composto da due codici e da una virgola, qui facendo un match con la label A/S 
                    Dim codMonto As String = SPart.montaggio
                    ' montaggio holds either one code or one code for each allestimento, with
                    ' fields 0 to 3 for allestimento 1, 2, 3 and 6. When a second field is
                    ' present, all four must exist. Any other allestimento keeps the whole text as
                    ' the code.
                    Dim ContentSplittato As String() = StringEx.Split(codMonto, ",", False)

                    If ContentSplittato(1) <> "" Then

                        Select Case Me.allestimento
                            Case 1
                                codMonto = ContentSplittato(0)

                            Case 2
                                codMonto = ContentSplittato(1)

                            Case 3
                                codMonto = ContentSplittato(2)

                            Case 6
                                codMonto = ContentSplittato(3)

                        End Select
                    Else

                        If ContentSplittato(0) <> "" Then
                            codMonto = ContentSplittato(0)

                        Else
                            codMonto = ""

                        End If

                    End If
                    stringaDirectCode = stringaDirectCode + GetDirectCode(_codice:=codMonto, _pSection:=_pSection, _group:="CablMont", _quantity:=_quantity)

                End If
            End If

            If _contenuto <> "" Then
                ' The cross-section is recorded only when _contenuto equals one of these texts
                ' exactly. The Contains match above is looser, so another text still finds a part
                ' but records no cable section.
                Select Case _contenuto
                    Case "GR.CABL. MOT."
                        myQE.AddSezCableLastItem(SPart.mm2Cablaggio)
                    Case "GR.CABL. REC ROT VEL COST 0,25 MOD"
                        myQE.AddSezCableLastItem(SPart.mm2Cablaggio)
                    Case "GR.CABL. UMI", "Cabl Umi"
                        myQE.AddSezCableLastItem(SPart.mm2Cablaggio)
                    Case "GR.CABL. POMPA UMIDIFICAZIONE 0,25MOD"
                        myQE.AddSezCableLastItem(SPart.mm2Cablaggio)
                    Case "GR.CABL.LAMP.UVC STICK"
                        myQE.AddSezCableLastItem(SPart.mm2Cablaggio)
                    Case "GR.CABL. BE"
                        myQE.AddSezCableLastItem(SPart.mm2Cablaggio)
                    Case "CAB.AIR KNIGHT"
                        myQE.AddSezCableLastItem(SPart.mm2Cablaggio)
                End Select
            End If

            If SPart.GetDescriptionITA.Contains("Scheda seriale") Then
                ' Serial board data goes to slots 3 and 4, and the "fino a 200mt" part to slots 5
                ' to 7. A later match overwrites earlier ones.
                myQE.numbElementsForStampListIO(3) = SPart.codice
                myQE.numbElementsForStampListIO(4) = SPart.pText(0) & " - " & SPart.pInfo
            End If

            If SPart.GetDescriptionITA.Contains("fino a 200mt") Then
                myQE.numbElementsForStampListIO(5) = SPart.codice
                myQE.numbElementsForStampListIO(6) = SPart.pText(0)
                myQE.numbElementsForStampListIO(7) = _quantity

            End If

            Return stringaDirectCode

        End If
    End Function


    ''' <summary>
    ''' Returns the length to the control panel from the given section. If the section is on UN1.SE
    ''' only, this is the UN1.SE lengths from it to the end. If it is on UN2.SE, this is that line's
    ''' lengths from it onward, plus the unit height, plus the UN1 length. Any exception returns
    ''' what was summed so far, which is 0 for a section found on neither line.
    ''' </summary>
    Public Function FA_QE_Dist(_numberSection As String) 'In questa funzione ci transita la sezione essendo una distribuzione, e cerco di trovare la lunghezza del QE
        Dim sezAttuale As String = _numberSection
        Dim batterieSE() As String = {}
        Dim lunghezzaQE As Integer = 0
        Dim dist As Boolean = False
        Dim seStrategica As Boolean = False

        Dim seX2 As Integer = -1
        Dim lunghSeX2 As Integer = -1
        Dim seX2Pos As Integer = -1
        Dim i As Integer = 0

        Dim lunghezzaCar As Integer = O.GetValue("UN1.height")
        Dim lunghezzaUnit As Integer = O.GetValue("UN1.length")
        Dim SE1 As String = O.GetValue("UN1.SE")
        Dim SE2 As String = O.GetValue("UN2.SE")

        Dim elementsSE As String() = Split(SE1, ",")
        Dim lunghezzeSE() As Integer
        Dim kzSE() As String

        Dim elementsPCSE As String()
        Dim lunghezzePCSE() As Integer
        Dim kzPCSE() As String

        Try
            ' "?" or blank means there is no second line.
            If SE2.Trim <> "?" And SE2.Trim <> "" Then
                elementsPCSE = Split(SE2, ",")
                dist = True
            End If

            ' ReDim gives Count + 1 slots, and the last one is never filled.
            ReDim lunghezzeSE(elementsSE.Count)
            ReDim kzSE(elementsSE.Count)

            For i = 0 To elementsSE.Count - 1 'Eventualmente conteggiare batterie presenti singolarmente
                lunghezzeSE(i) = O.GetValue("SE" & elementsSE(i) & ".OUT.length")
                kzSE(i) = O.GetValue("SE" & elementsSE(i) & ".OUT.classkz")

                ' The last section of class PTD, PTDF, RTC or RTCF marks where the UN1 share for
                ' the second line starts. Its number is also kept so that section is skipped on
                ' that line.
                If kzSE(i) = "PTD" _
                Or kzSE(i) = "PTDF" _
                Or kzSE(i) = "RTC" _
                Or kzSE(i) = "RTCF" Then
                    seX2Pos = i
                    lunghSeX2 = elementsSE(i)
                End If


                If elementsSE(i) = sezAttuale Then
                    seX2 = i

                End If
            Next


            If dist = True Then 'Prendendo in input le sezioni in PC in posizione i
                'conto i ripartitori se uguali alla sez passata dalla funzione
                ReDim lunghezzePCSE(elementsPCSE.Count)
                ReDim kzPCSE(elementsPCSE.Count)
                For i = 0 To elementsPCSE.Count - 1
                    lunghezzePCSE(i) = O.GetValue("SE" & elementsPCSE(i) & ".OUT.length")
                    kzPCSE(i) = O.GetValue("SE" & elementsPCSE(i) & ".OUT.classkz")

                    If elementsPCSE(i) = sezAttuale Then
                        seStrategica = True
                        ' A section present on both lines ends up indexed in UN2.SE, replacing the
                        ' UN1 index found above.
                        seX2 = i
                    End If
                Next


            End If




            ' With a marker section, the unit length becomes the sum of UN1 lengths from it to the
            ' end, replacing UN1.length. Example: UN1.SE "1,2,3,4" with lengths 500, 600, 700, 800
            ' and section 3 of class RTC gives 700 + 800 = 1500.
            If seX2Pos > -1 Then
                lunghezzaUnit = 0
                For i = seX2Pos To elementsSE.Count - 1
                    lunghezzaUnit += lunghezzeSE(i)
                Next
            End If

            ' Continuing the example: UN2.SE "5,3,6" with section 5 passed, lengths 400 for
            ' section 5 and 300 for section 6, and section 3 skipped gives 700. Adding UN1.height
            ' 1800 and 1500 gives 4000.
            If seStrategica Then
                For i = seX2 To elementsPCSE.Count - 1 'Conto i ripartitori  di PC compresa la SE2=?
                    If lunghSeX2 = elementsPCSE(i) Then

                    Else
                        lunghezzaQE += lunghezzePCSE(i)
                    End If
                Next
                lunghezzaQE += lunghezzaCar
                lunghezzaQE += lunghezzaUnit

            Else
                ' Example: the same UN1 with section 2 passed gives 600 + 700 + 800 = 2100.
                For i = seX2 To elementsSE.Count - 1 'Conto le SE incontrate sulla linea PC
                    lunghezzaQE += lunghezzeSE(i)
                Next

            End If

        Catch ex As Exception

        End Try
        Return lunghezzaQE
    End Function

    ''' <summary>
    ''' Builds eight tables from the "Idraulic" sheet, IP and EU variants of Risc, Raff, Deu and
    ''' Dez. Column 0 holds the row label and 11 more columns are named by size.
    ''' </summary>
    Public Sub UploadIdraulics()
        Dim tabRiscIP As New DataTable
        Dim tabRaffIP As New DataTable
        Dim tabRiscEU As New DataTable
        Dim tabRaffEU As New DataTable
        Dim tabDeuIP As New DataTable
        Dim tabDezIP As New DataTable
        Dim tabDeuEU As New DataTable
        Dim tabDezEU As New DataTable

        Dim myXls As New iscxlsvb6.CXls

        myXls.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\NewMSR.xlsx", "Idraulic", False, "")

        '###################################################################
        'PARTE PER LE TAB 

        'Genero tabella Valvole 
        Dim Val As New DataColumn("RowName/ColumnName")
        Dim ValEU As New DataColumn("RowName/ColumnName")
        Dim Riv As New DataColumn("RowName/ColumnName")
        Dim riVEU As New DataColumn("RowName/ColumnName")


        Dim DeumIP As New DataColumn("RowName/ColumnName")
        Dim DeumEU As New DataColumn("RowName/ColumnName")
        Dim DezIP As New DataColumn("RowName/ColumnName")
        Dim DezEU As New DataColumn("RowName/ColumnName")
        tabRiscIP.Columns.Add(Val)
        tabRiscEU.Columns.Add(ValEU)
        tabRaffIP.Columns.Add(Riv)
        tabRaffEU.Columns.Add(riVEU)


        tabDeuIP.Columns.Add(DeumIP)
        tabDeuEU.Columns.Add(DeumEU)
        tabDezIP.Columns.Add(DezIP)
        tabDezEU.Columns.Add(DezEU)


        'Creo colonne per tutte le taglie
        For i = 5 To 15
            ' Sizes come from cells (4,5) to (4,15). They become column names, and a DataTable
            ' rejects duplicate column names, so they must be distinct.
            Dim tagliaValV7Punti As String = myXls.CellIndex(4, i)


            Dim newColVal As New DataColumn(tagliaValV7Punti)
            Dim newColValEU As New DataColumn(tagliaValV7Punti)
            Dim newColRiv As New DataColumn(tagliaValV7Punti)
            Dim newColRivEU As New DataColumn(tagliaValV7Punti)

            Dim newColDeumIp As New DataColumn(tagliaValV7Punti)
            Dim newColDeumEU As New DataColumn(tagliaValV7Punti)
            Dim newColDezIp As New DataColumn(tagliaValV7Punti)
            Dim newColDezEU As New DataColumn(tagliaValV7Punti)


            tabRiscIP.Columns.Add(newColVal)
            tabRiscEU.Columns.Add(newColValEU)
            tabRaffIP.Columns.Add(newColRiv)
            tabRaffEU.Columns.Add(newColRivEU)

            tabDeuIP.Columns.Add(newColDeumIp)
            tabDeuEU.Columns.Add(newColDeumEU)
            tabDezIP.Columns.Add(newColDezIp)
            tabDezEU.Columns.Add(newColDezEU)

        Next
        'Creo Listino valvole 
        Dim listinoVal As String
        For List = 6 To 16


            listinoVal = myXls.CellIndex(List, 3)

            tabRiscIP.Rows.Add(listinoVal)
            tabRiscEU.Rows.Add(listinoVal)
            ' The Raff tables take their row labels from the same cells as the Risc tables but
            ' read their values from rows 30 to 40. Both blocks must therefore list the same items
            ' in the same order.
            tabRaffIP.Rows.Add(listinoVal)
            tabRaffEU.Rows.Add(listinoVal)

        Next

        Dim listinoDeuDez As String

        For List = 21 To 25 'Listino umidificatori
            listinoDeuDez = myXls.CellIndex(List, 3)

            tabDeuIP.Rows.Add(listinoDeuDez)
            tabDeuEU.Rows.Add(listinoDeuDez)
            ' The Dez tables likewise reuse labels from rows 21 to 25 while their values come from
            ' rows 45 to 49.
            tabDezIP.Rows.Add(listinoDeuDez)
            tabDezEU.Rows.Add(listinoDeuDez)
        Next


        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 10
            For y = 1 To 11
                ' Table column y reads sheet column y + 4 (5 to 15), in line with the size
                ' headers, and the EU tables use y + 17 (18 to 28). An empty cell is stored as -1,
                ' so -1 means no value.
                If myXls.CellIndex(x + 6, y + 4) <> Nothing Then
                    tabRiscIP.Rows(x)(y) = myXls.CellIndex(x + 6, y + 4) 'Devo trovare la thechTag 
                Else
                    tabRiscIP.Rows(x)(y) = -1
                End If
            Next

        Next

        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 10
            For y = 1 To 11
                If myXls.CellIndex(x + 6, y + 17) <> Nothing Then
                    tabRiscEU.Rows(x)(y) = myXls.CellIndex(x + 6, y + 17) 'Devo trovare la thechTag 
                Else
                    tabRiscEU.Rows(x)(y) = -1
                End If
            Next

        Next

        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 10
            For y = 1 To 11
                If myXls.CellIndex(x + 30, y + 4) <> Nothing Then
                    tabRaffIP.Rows(x)(y) = myXls.CellIndex(x + 30, y + 4) 'Devo trovare la thechTag 
                Else
                    tabRaffIP.Rows(x)(y) = -1
                End If
            Next

        Next

        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 10
            For y = 1 To 11
                If myXls.CellIndex(x + 30, y + 17) <> Nothing Then
                    tabRaffEU.Rows(x)(y) = myXls.CellIndex(x + 30, y + 17) 'Devo trovare la thechTag 
                Else
                    tabRaffEU.Rows(x)(y) = -1
                End If
            Next

        Next

        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 4
            For y = 1 To 11
                If myXls.CellIndex(x + 21, y + 4) <> Nothing Then
                    tabDeuIP.Rows(x)(y) = myXls.CellIndex(x + 21, y + 4) 'Devo trovare la thechTag 
                Else
                    tabDeuIP.Rows(x)(y) = -1
                End If
            Next

        Next

        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 4
            For y = 1 To 11
                If myXls.CellIndex(x + 45, y + 4) <> Nothing Then
                    tabDezIP.Rows(x)(y) = myXls.CellIndex(x + 45, y + 4) 'Devo trovare la thechTag 
                Else
                    tabDezIP.Rows(x)(y) = -1
                End If
            Next

        Next

        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 4
            For y = 1 To 11
                If myXls.CellIndex(x + 21, y + 17) <> Nothing Then
                    tabDeuEU.Rows(x)(y) = myXls.CellIndex(x + 21, y + 17) 'Devo trovare la thechTag 
                Else
                    tabDeuEU.Rows(x)(y) = -1
                End If
            Next

        Next

        'DEscrivo valori nella tab dalla riga x->y e dalla colonna z->u
        For x = 0 To 4
            For y = 1 To 11
                If myXls.CellIndex(x + 45, y + 17) <> Nothing Then
                    tabDezEU.Rows(x)(y) = myXls.CellIndex(x + 45, y + 17) 'Devo trovare la thechTag 
                Else
                    tabDezEU.Rows(x)(y) = -1
                End If
            Next

        Next


        myXls.CloseSheet()

        'Aggiungo tabella popolata a Dataset idraulic
        tabIdraulic.Tables.Add(tabRiscIP)
        tabIdraulic.Tables.Add(tabRiscEU)
        tabIdraulic.Tables.Add(tabRaffIP)
        tabIdraulic.Tables.Add(tabRaffEU)

        tabIdraulic.Tables.Add(tabDeuIP)
        tabIdraulic.Tables.Add(tabDeuEU)
        tabIdraulic.Tables.Add(tabDezIP)
        tabIdraulic.Tables.Add(tabDezEU)

    End Sub


End Class
