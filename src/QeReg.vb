' Works out the price and cabinet size of an electrical control panel and builds its I/O channel
' assignment and production workbook. The constructor loads seven cost tables into CostsTable, the
' neutral-requirement rows into voltForNeutralCable and the signal rows into tabExcelIO, and these
' stay loaded for the object's life. For pricing, AddBoxFeature is called per element and
' accumulates powerCost, sizeBox, the cable costs and the previewComponent text. ControlSizeNew
' then hands the computed height and width to SetNewSize, which picks a cabinet and adds box,
' power and auxiliary cost into finalPrice; AddPrice adds extras and the price functions apply
' priceCoefficient. For I/O, AddActiveIO collects requested signals, ControlListIO maps them onto
' fixed channel slots, and StampExcelQE or GetIOList outputs them. ResetQE must run first, because
' it sizes the slot lists and the eight-entry numbElementsForStampListIO that later code indexes
' directly.
Imports System.Linq
Imports iscxlsvb6
Imports DrakeUI.Framework
Imports System.IO

''' <summary>
''' One instance holds one panel configuration at a time: ResetQE clears the per-configuration
''' state, while the tables loaded by the constructor are kept.
''' </summary>
Public Class QeReg
    ''' <summary>
    ''' Only displayed and returned prices are scaled by this factor; finalPrice and the cost
    ''' accumulators stay unscaled, so a finalPrice of 1000 gives FinalPriceQE 900.
    ''' </summary>
    Public Property priceCoefficient As Double = 0.9 'Value for reduction price
    ''' <summary>
    ''' Sum of the matched cost-row price (column 1) times the element count, built by AddBoxFeature
    ''' and added into finalPrice by SetNewSize; PriceWithoutPower subtracts it again.
    ''' </summary>
    Public Property powerCost As Double 'Total power cost quadro
    ''' <summary>
    ''' Size code of the cabinet: AddBoxFeature raises it to the largest column 5 among the matched
    ''' rows, ControlSizeNew adjusts it, and SetNewSize overwrites it with column 0 of the chosen
    ''' table 4 row.
    ''' </summary>
    Public Property sizeBox As Int32 'Rough size valore for the box
    ''' <summary>
    ''' These four cable totals are Int32, so every Double added to them is rounded when stored,
    ''' e.g. adding 100 / 3 stores 33.
    ''' </summary>
    Public Property cable1mAndHalf As Int32 'Price cable 1,5 m
    Public Property cable5m As Int32 'Price cable 5 m
    Public Property cable10m As Int32 'Price cable 10 m
    Public Property cable15m As Int32 'Price cable 15 m
    ''' <summary>
    ''' Unscaled running total: SetNewSize adds box, power and auxiliary cost, and AddPrice adds
    ''' cables and kits on top.
    ''' </summary>
    Public Property finalPrice As Double 'Final price of the boxfloat
    Public Property boxCost As Double 'Cost only of the box
    ''' <summary>
    ''' One ArrayList of candidate signal names per kept sheet row; ControlListIO reads entries 0 to
    ''' 51 by position, so at least 52 rows must be kept.
    ''' </summary>
    Public Property tabExcelIO As New ArrayList 'Tabelle IO excel
    ''' <summary>
    ''' Seven tables filled by UploadTables; tables 4 and 5 have eight columns, the others six. The
    ''' table numbering is given in the AddBoxFeature summary.
    ''' </summary>
    Public Property CostsTable As New DataSet 'It is a DataTable that catches all costs tables imported in excel file
    ''' <summary>
    ''' Order is fixed by UploadTables: 0 and 1 are the heater kits used for distances 15 and 16, 2
    ''' and 3 the ventilation kits chosen by kwMaxFan in AddPrice.
    ''' </summary>
    Public Property PriceKitVentilationAndHeaters As New ArrayList 'Array with the price of the heaters and the VForz for each box (4 values)
    ''' <summary>
    ''' Nine string arrays of nine entries: entry 0 is the "phase x volt" key matched by
    ''' NeedNeutral, entries 1 to 8 hold the answer per supply voltage.
    ''' </summary>
    Public Property voltForNeutralCable As New ArrayList 'Array with the code of the supply inverters to determinate if the cable of the neutral in need or not
    ''' <summary>
    ''' Taken from column 2 of the chosen table 4 row in SetNewSize; PriceOnlyPower subtracts it
    ''' from finalPrice.
    ''' </summary>
    Public Property auxPower As Double 'Auxiliary power
    ''' <summary>
    ''' Holds the "H…L…P…" text of the chosen cabinet, or "H9999L9999P9999" when SetNewSize reaches
    ''' a zero-price row.
    ''' </summary>
    Public Property dimensionBox As String = String.Empty 'Dimension of the box
    ''' <summary>
    ''' Running maximum kept by KwFan; AddPrice picks the smaller ventilation kit below 7.5 kW.
    ''' </summary>
    Public Property kwMaxFan As Double 'Value of the bigger power fan motor (For choice the vent forz kit)
    ''' <summary>
    ''' Multi-line price breakdown; SetNewSize prepends a "BoxEuro: " line that PriceWithoutPower
    ''' later cuts off by a fixed length.
    ''' </summary>
    Public Property previewComponent As String = String.Empty 'Preview price elements
    Public Property codeOutputCablAndConn As String = String.Empty 'Variable for codes to be printed in the output file
    Public Property firstCEEsteps As Boolean 'Variable for know if there is any element with CEE step
    ''' <summary>
    ''' Summed by AddBoxFeature for group 3 using the per-step kW only, not kW times steps, and read
    ''' by ControlSizeNew to size the cabinet for the CEE steps.
    ''' </summary>
    Public Property kwTotalCEEsteps As Double 'Variable for the total power of the CEE steps
    ''' <summary>
    ''' Incremented by kW times element count on every AddBoxFeature call, even when no cost row
    ''' matches, and printed by SetNewSize.
    ''' </summary>
    Public Property kwTotalElements As Double 'Variable for the total power of the steps
    ''' <summary>
    ''' Becomes the last part of the workbook file name that StampExcelQE saves.
    ''' </summary>
    Public Property sVersion As String
    ''' <summary>
    ''' Variables print
    ''' </summary>
    Public Property AllElementsForPrint As New ArrayList 'Array that contain all data to be printed
    ''' <summary>
    '''  0: Minima per i kW installati
    '''  1: 	IP di quadro ---> Indoor / outdoor
    '''  2: 	Cablaggio alimentazioni ----> Minima per i kW installati
    '''  3: 	Prevista asparitura and Stop-80 ----> 76
    '''  4: 	tension alim ----> 00
    '''  5: 	freq alim ----> 00
    '''  6: 	fase ----> 00
    ''' </summary>
    Public Property GeneralPropertyQE As New ArrayList(New String() {"Minima per i kW installati", "Minima per i kW installati", "Minima per i kW installati", "0", "0", "0", "0"}) 'Array con le informazioni generali su: tensione, fase, hz, ip quadro per la stampa
    ''' <summary>
    ''' Lines printed from row 11 of column 2 in the production sheet; ResetQE keeps only the
    ''' partial-recovery entry if it was present.
    ''' </summary>
    Public Property Accessories As New ArrayList 'Accessori collegati al quadro
    ''' <summary>
    ''' Names joined with a trailing ", " by AddNameElementsMand; StampExcelQE drops the final two
    ''' characters before printing.
    ''' </summary>
    Public Property elementsMand As String = String.Empty 'Elemtns that need to be interlock with the mandata
    Public Property elementsRip As String = String.Empty 'Elemtns that need to be interlock with the ripresa
    Public Property manualPrice As Integer 'Manual price
    ''' <summary>
    ''' Integer copy of the last scaled price computed by FinalPriceQE, PriceScatola, PriceOnlyPower
    ''' or PriceWithoutPower, rounded by CInt.
    ''' </summary>
    Public Property previsionPrice As Integer 'Prevision Price of the QE
    ''' <summary>
    ''' List IO
    ''' </summary>
    Public Property listDI As New ArrayList
    ''' <summary>
    ''' Slot lists: ResetQE fills them with 18, 10, 18 and 6 empty strings, where "" marks a free
    ''' channel and index i is printed as channel i + 1.
    ''' </summary>
    Public Property listAI As New ArrayList
    Public Property listDO As New ArrayList
    Public Property listAO As New ArrayList
    ''' <summary>
    ''' Requested signals before assignment, filled by AddActiveIO; ControlDampersAEandE may merge
    ''' damper entries in the DO and AO lists.
    ''' </summary>
    Public Property activeListDI As New ArrayList
    Public Property activeListAI As New ArrayList
    Public Property activeListDO As New ArrayList
    Public Property activeListAO As New ArrayList
    ''' <summary>
    ''' ResetQE gives it eight entries: 0 to 2 are counts printed next to three specific DI signals,
    ''' 3 and 4 go to sheet row 110, 5 to 7 to row 109.
    ''' </summary>
    Public Property numbElementsForStampListIO As New ArrayList
    ''' <summary>
    ''' Signals that ControlListIO could not place in any free slot, each stored once.
    ''' </summary>
    Public Property listNotAssigned As New ArrayList
    ''' <summary>
    ''' Active signals missing from the final slot list, whether absent from every table row or left
    ''' unplaced.
    ''' </summary>
    Public Property listIOnotFoundInTable As New ArrayList
    ''' <summary>
    ''' Appl Sauter only for QE
    ''' </summary>
    Public Property appSauter As String = String.Empty
    Public Property dimensionBoxString As String
    ''' <summary>
    ''' Each entry is indexed as (0) width, (1) height, (2) model text; ControlSizeNew adds a 100
    ''' margin for "GD20" models and 200 for any other.
    ''' </summary>
    Public Property invertersDimensions As New ArrayList

    ''' <summary>
    ''' Chooses both the table 4 start row in SetNewSize (1 or 22) and whether ControlSizeNew adds
    ''' 20 to sizeBox.
    ''' </summary>
    Public Property materialPlastic As Boolean = False

    ''' <summary>
    ''' Entries are "|"-separated strings; StampExcelQE prints field 4, so each non-empty entry
    ''' needs at least five fields.
    ''' </summary>
    Public Property cableSteamHum As New ArrayList

    ''' <summary>
    ''' Set by NeedNeutral when the matching neutral-table cell equals 0.
    ''' </summary>
    Public Property errorVolt As Boolean = False

    ''' <summary>
    ''' When True, ControlDampersAEandE merges the analog dampers as if no recirculation damper
    ''' existed.
    ''' </summary>
    Public Property recuperoParziale As Boolean = False

    ''' <summary>
    ''' Upload table costs from excel at the start of the program and reset the variables.
    ''' Important this subs run only at the start of AI10059
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        'Measures four different DataTables named ("conamento", "umidificazione", "stepsCee", "modulantiCEE") and one
        'for the metallic cabinet
        recuperoParziale = False
        ' The cost and signal tables are loaded only here; ResetQE never reloads them, so they
        ' persist across configurations.
        UploadTables()
        ' Independent of UploadTables; it opens the cost workbook again to read the neutral rows.
        UploadArrayNeutral()
    End Sub

    ''' <summary>
    ''' Builds the seven cost tables and the signal table from two workbooks; the column layout
    ''' chosen here is what AddBoxFeature, ControlSizeNew and SetNewSize index into.
    ''' </summary>
    Public Sub UploadTables()
        'Set seven different tables for datas
        For contTable As Int32 = 0 To 6
            ' Tables are added in order, so table index equals loop index 0 to 6.
            CostsTable.Tables.Add()
            For contColoumn As Int32 = 0 To 5
                CostsTable.Tables(contTable).Columns.Add()
                ' Tables 4 and 5 get two extra columns, eight in all, so indices 6 and 7 can be
                ' written below; the other five tables keep six.
                If contTable = 5 Or contTable = 4 Then
                    CostsTable.Tables(contTable).Columns.Add()
                    CostsTable.Tables(contTable).Columns.Add()
                End If
            Next
        Next

        Dim cXls As New CXls
        Dim contorow As Int32
        Dim contorowAdd As Int32
        Dim noncheck As Boolean = False

        Dim newCol As Int32
        Dim contoTable As Int32

        ' Sheet values are read through cXls; the sheet must be closed again before another one is
        ' opened with the same object.
        cXls.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\NewMSR.xlsx", "QE", False, "") 'Costs.xlsx comes from Aircalc.MKR
        'Fills seven DataTable with the costs of the electrical resistance, steam humidifier and CEE steps.
        For contorow = 9 To 45
            For contoTable = 3 To 100
                newCol = -1
                noncheck = False
                Select Case contoTable

                    Case 13 '
                        newCol = 0
                        noncheck = True

                    Case 23
                        newCol = 1
                        noncheck = True

                    Case 31
                        newCol = 2
                        noncheck = True

                    Case 44
                        newCol = 3
                        noncheck = True

                    Case 54
                        newCol = 4
                        noncheck = True

                    Case 71
                        newCol = 5
                        noncheck = True

                    Case 3
                        newCol = 6
                        noncheck = True
                End Select
                If noncheck = True Then
                    ' An accepted cell appends a row in sheet order; the searches in AddBoxFeature
                    ' and ControlSizeNew depend on that order, ascending for first-fit groups and
                    ' descending for the banded groups 2, 3 and 5.
                    If cXls.CellIndex(contorow, contoTable) <> Nothing OrElse cXls.CellIndex(contorow, contoTable) <> 0 Then

                        contorowAdd = CostsTable.Tables(newCol).Rows.Count
                        CostsTable.Tables(newCol).Rows.Add(CostsTable.Tables(newCol).NewRow)
                        ' Power and the first three cable values go through Sistema_Virgole so the
                        ' decimal separator matches the current culture before later numeric use.
                        CostsTable.Tables(newCol).Rows(contorowAdd)(0) = Sistema_Virgole(cXls.CellIndex(contorow, contoTable)) 'Power
                        ' Table 4 does not take the price at offset +2; its column 1 is filled
                        ' from offset +1 further down, and SetNewSize and PriceScatola read that
                        ' as the box price.
                        If newCol <> 4 Then 'Comparison for has nocome ht count in column on import
                            CostsTable.Tables(newCol).Rows(contorowAdd)(1) = cXls.CellIndex(contorow, contoTable + 2) 'Price box
                        End If
                        CostsTable.Tables(newCol).Rows(contorowAdd)(2) = Sistema_Virgole(cXls.CellIndex(contorow, contoTable + 3)) 'Price cable 1,5 m
                        CostsTable.Tables(newCol).Rows(contorowAdd)(3) = Sistema_Virgole(cXls.CellIndex(contorow, contoTable + 4)) 'Price cable 5 m
                        CostsTable.Tables(newCol).Rows(contorowAdd)(4) = Sistema_Virgole(cXls.CellIndex(contorow, contoTable + 5)) 'Price cable 10 m
                        CostsTable.Tables(newCol).Rows(contorowAdd)(5) = cXls.CellIndex(contorow, contoTable + 6) 'Price cable 15 m
                        ' For table 5, column 6 is read by AddBoxFeature as the static relay cost
                        ' and column 7 as the number of resistances per step.
                        If contoTable = 71 Then
                            CostsTable.Tables(newCol).Rows(contorowAdd)(6) = cXls.CellIndex(contorow, contoTable + 14) 'Size box
                            CostsTable.Tables(newCol).Rows(contorowAdd)(7) = cXls.CellIndex(contorow, contoTable + 19) 'Num elements
                        End If
                        ' SetNewSize reads table 4 as: 0 size code, 1 price, 2 auxiliary cost, 3
                        ' to 5 cable costs, 6 the "H…L…P…" dimension text parsed for fitting.
                        If contoTable = 54 Then
                            CostsTable.Tables(newCol).Rows(contorowAdd)(1) = cXls.CellIndex(contorow, contoTable + 1) 'Size box
                            CostsTable.Tables(newCol).Rows(contorowAdd)(6) = cXls.CellIndex(contorow, contoTable + 7) 'Aux power
                            CostsTable.Tables(newCol).Rows(contorowAdd)(7) = cXls.CellIndex(contorow, contoTable + 9) 'Cost for Aux power
                        End If
                    End If
                End If
            Next
        Next

        ' The insertion order fixes the indices used by AddPrice: heater kits first, then the two
        ' ventilation kits.
        PriceKitVentilationAndHeaters.Add(Sistema_Virgole(cXls.Cell("D51")))
        PriceKitVentilationAndHeaters.Add(Sistema_Virgole(cXls.Cell("D52")))
        PriceKitVentilationAndHeaters.Add(Sistema_Virgole(cXls.Cell("F51")))
        PriceKitVentilationAndHeaters.Add(Sistema_Virgole(cXls.Cell("F52")))
        cXls.CloseSheet()

        ' Signal rows 2 to 100 are read; a row is kept when column 1 is filled and does not start
        ' with "NC". Substring(0, 2) throws on a one-character key, so keys need at least two
        ' characters.
        cXls.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\FastAQE.xlsm", "NameSignals", False, "")
        For contRow = 2 To 100
            If cXls.CellIndex(contRow, 1) <> Nothing Then
                Dim starte As String = cXls.CellIndex(contRow, 1)
                If starte.Substring(0, 2) = "NC" Then
                    Continue For
                End If


                ' Empty cells are skipped, so a position inside tempArray is a candidate's
                ' priority order, not its sheet column.
                Dim tempArray As New ArrayList
                For contColum = 2 To 26
                    If cXls.CellIndex(contRow, contColum) <> Nothing Then
                        tempArray.Add(cXls.CellIndex(contRow, contColum))
                    End If
                Next
                ' The position in tabExcelIO counts only kept rows; ControlListIO treats 0–17 as
                ' DI, 18–27 as AI, 28–45 as DO and 46–51 as AO.
                tabExcelIO.Add(tempArray)
            End If
        Next

        cXls.CloseSheet()
    End Sub

    ''' <summary>
    ''' Sheet rows 61 to 69 and columns 3 to 11 become nine arrays of nine strings, so column 3
    ''' holds the key that NeedNeutral compares.
    ''' </summary>
    Public Sub UploadArrayNeutral()
        Dim cXls As New CXls
        cXls.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\NewMSR.xlsx", "QE", False, "") 'Costs.xlsx comes from Aircalc.MKR
        For contRow = 61 To 69
            Dim tempNeutralArray() As String = {"", "", "", "", "", "", "", "", ""}
            For contColum = 3 To 11
                tempNeutralArray(contColum - 3) = cXls.CellIndex(contRow, contColum)
            Next
            voltForNeutralCable.Add(tempNeutralArray)
        Next

        cXls.CloseSheet()
    End Sub

    ''' <summary>
    ''' Change state to the variables when load a configration from file
    ''' </summary>
    Public Sub ResetQE()
        ' Clears the accumulators of the previous configuration; the cost tables,
        ' priceCoefficient, sVersion and GeneralPropertyQE are left as they are.
        powerCost = 0 'Power cost quadro
        sizeBox = 0 'Dimension box
        cable1mAndHalf = 0 'Price cable 1,5 m
        cable5m = 0 'Price cable 5 m
        cable10m = 0 'Price cable 10 m
        cable15m = 0 'Price cable 15 m
        boxCost = 0 ' Price only box
        finalPrice = 0 'Final price of the box (Cost + power)
        auxPower = 0 'Auxiliary power (Power for the UTA)
        kwMaxFan = 0 'Max value of the fan motor power
        codeOutputCablAndConn = String.Empty 'Variable for codes to be printed in the output file
        previewComponent = String.Empty 'Preview price elements
        firstCEEsteps = False 'Variable for know if there is any element with CEE step
        kwTotalCEEsteps = 0 'Variable for the total power of the CEE steps
        kwTotalElements = 0 'Variable for the total power of all elements

        elementsMand = String.Empty
        elementsRip = String.Empty

        ' The lists are cleared and then padded, because ControlListIO writes slots by index and
        ' StampExcelQE reads them by index; without the padding both would go out of range.
        listDI.Clear()
        listAI.Clear()
        listDO.Clear()
        listAO.Clear()

        numbElementsForStampListIO.Clear()
        ' Eight placeholders keep the fixed indices 0 to 7 read by StampExcelQE and GetIOList
        ' valid.
        For contLista = 0 To 7
            numbElementsForStampListIO.Add("")
        Next

        For contAdd = 1 To 18
            listDI.Add("")
            listDO.Add("")
        Next

        For contAdd = 1 To 10
            listAI.Add("")
        Next

        For contAdd = 1 To 6
            listAO.Add("")
        Next

        ' DO slots 7 and 8 are pre-filled, so the free-slot pass of ControlListIO never uses them;
        ' only a direct table match for those rows can overwrite them.
        listDO(6) = "Stato Unità"
        listDO(7) = "NO-Allarme Generale"

        activeListDI.Clear()
        activeListAI.Clear()
        activeListDO.Clear()
        activeListAO.Clear()
        listNotAssigned.Clear()
        listIOnotFoundInTable.Clear()

        ' Keeps only the partial-recovery accessory, so it survives a reset while every other
        ' accessory is dropped; a fresh ArrayList replaces the old one.
        If Accessories.Contains("Centrale con Recupero Parziale") Then
            Dim temp = New ArrayList
            temp.Add("Centrale con Recupero Parziale")

            Accessories = temp
        Else
            Accessories = New ArrayList
        End If

        appSauter = String.Empty
        invertersDimensions = New ArrayList

        materialPlastic = False

        'Variable for catch the height of the steam humidifier(the height change with the model not with the steam)
        cableSteamHum = New ArrayList

        errorVolt = False
    End Sub


    ''' <summary>
    ''' AddBoxFeature: Function where we add the datas for the cost of the box base on the elements in the box
    ''' Number of tables:0 = ESC1(Fan resistence), 1 = ESC2(Hum), 2 = ESC3(Modul hum), 3 = BE(Steps), 4 = Box, 5 = BE Mod, 6 = ESC 7(Fan Mandata)
    ''' </summary>
    ''' <param name="_group"> Select the group that you need to elaborate.</param>
    ''' <param name="_kw"> Is a integer that identify the kw of the element.</param>
    ''' <param name="_numberOfElement"> Identify the number of the same group to verifica ccost.</param>
    Public Sub AddBoxFeature(_group As Integer, _kw As Double, Optional _numberOfElement As Int32 = 1, Optional _conInvIP21 As Boolean = False)
        ' tableCost refers to a table already held in CostsTable; the new DataTable made here is
        ' replaced at once.
        Dim tableCost As New DataTable
        Dim trovato As Boolean = False
        Dim change As Boolean = False

        'Xls return one overflow for add unknown number of row (Number 1000)
        '7 different tables with resistence, humidiifaction etc.
        If _group = 19 Then
            tableCost = CostsTable.Tables(0)
        Else
            tableCost = CostsTable.Tables(_group)
        End If

        ' Counted before any row is matched, so the total includes elements whose cost falls back
        ' to the last row.
        kwTotalElements += _kw * _numberOfElement
        For contTable = 0 To tableCost.Rows.Count - 1 'Cycle for all the table

            Dim powerTable As Double = tableCost.Rows(contTable)(0)
            Dim nextPowerTable As Double = 0
            Dim previusPowerTable As Double = 0
            ' The last row keeps nextPowerTable at 0, so the banded checks accept any kW not above
            ' its power.
            If contTable < tableCost.Rows.Count - 1 Then 'For don't catch a error line for bigger power in the xls
                nextPowerTable = tableCost.Rows(contTable + 1)(0)
            End If

            'Switch for the difference table utilizations
            Dim cableSpecial As Double = 0 'Secondi cavi inglobati
            Select Case _group

                ' Groups 0, 1, 6 and 19 take the first row whose power is at least _kw; with rows
                ' 3, 5, 8, a 4 kW element matches 5.
                Case 0 'Comparison with rightly table != 3
                    If _kw <= powerTable Then
                        trovato = True
                        previewComponent += _numberOfElement & "x FanRip: " & _kw & "kW"
                    End If

                Case 1
                    If _kw <= powerTable Then
                        trovato = True
                        previewComponent += _numberOfElement & "x Hum: " & _kw & "kW"
                    End If

                Case 2

                    ' Banded match for rows in descending power: with rows 10, 8, 6, a 7 kW
                    ' element fails on 10 (7 < 8) and matches 8 (7 ≥ 6).
                    If _kw <= powerTable And _kw >= nextPowerTable Then
                        trovato = True
                        previewComponent += _numberOfElement & "x Hum: " & _kw & "kW"
                    End If

                Case 3

                    If _kw <= powerTable And _kw >= nextPowerTable Then
                        trovato = True
                        ' Only the per-step kW is added here, while the preview shows kW times
                        ' steps; ControlSizeNew sizes from this total.
                        kwTotalCEEsteps += _kw
                        previewComponent += "BE a " & _numberOfElement & " steps: " & _kw * _numberOfElement & "kW"
                    End If

                Case 5 'Comparison with rightly table

                    ' Same as the band above but strictly greater than the next row, so a kW equal
                    ' to a lower row's power matches that lower row.
                    If _kw <= powerTable And _kw > nextPowerTable Then
                        trovato = True
                        previewComponent += _numberOfElement & "steps x BE Mod: " & _kw & "kW"
                    End If

                Case 6
                    If _kw <= powerTable Then

                        trovato = True
                        previewComponent += _numberOfElement & "x FanMan: " & _kw & "kW"
                    End If

                Case 19
                    If _kw <= powerTable Then
                        trovato = True
                        previewComponent += _numberOfElement & "x Rot: " & _kw & "kW"
                    End If
                ' Group 4 never matches, so it is always charged at the last row through the
                ' fallback below.
                Case 4

                Case Else

            End Select

            If trovato = True Then

                ' The preview shows the scaled cost while powerCost keeps the unscaled one.
                previewComponent += "  - power Cost: " & tableCost.Rows(contTable)(1) * _numberOfElement * priceCoefficient
                powerCost += tableCost.Rows(contTable)(1) * _numberOfElement 'Add the cost of the power
                ' With an IP21 inverter the size is one above the row's column 5, e.g. column 5 =
                ' 3 with sizeBox 2 gives 4; otherwise sizeBox only rises to column 5.
                If _conInvIP21 Then 'If there is a Inverter then increase the dimension of the QE !optional parameter
                    If tableCost.Rows(contTable)(5) + 1 > sizeBox Then
                        sizeBox = tableCost.Rows(contTable)(5) + 1
                    End If
                Else 'Select bigger dimension of the Q.E
                    If tableCost.Rows(contTable)(5) > sizeBox Then
                        sizeBox = tableCost.Rows(contTable)(5)
                    End If
                End If

                'Switch case for different table process
                Select Case _group

                    Case 5 'Search the value of the BE and METAl if there are Static Relay
                        ' Adds the static relay cost once, not per element.
                        Dim powerStaticRelay As Double = tableCost.Rows(contTable)(6)
                        powerCost = powerCost + powerStaticRelay
                        previewComponent += vbCrLf & "Rele statici: Euro " & powerStaticRelay * priceCoefficient
                        ' _numberOfElement is replaced by the matched row's column 7, and the scan
                        ' runs upward from the bottom row to the first whose power covers _kw
                        ' divided by that count; contTable moves there, so the cable costs below
                        ' come from that row.
                        For contJumBE = tableCost.Rows.Count - 1 To contTable Step -1
                            _numberOfElement = tableCost.Rows(contTable)(7) 'Value that catch the number of the resistence for the resistance step
                            If _kw / _numberOfElement <= tableCost.Rows(contJumBE)(0) Then
                                contTable = contJumBE
                                Exit For
                            End If

                        Next
                End Select

                ' The 1.5 m cost is one third of column 2 and the 5 m cost is column 2 itself,
                ' e.g. column 2 = 90 with two elements adds 60 and 180.
                cable1mAndHalf = cable1mAndHalf + (tableCost.Rows(contTable)(2) / 3 * _numberOfElement)
                cable5m = cable5m + tableCost.Rows(contTable)(2) * _numberOfElement
                cable10m = cable10m + tableCost.Rows(contTable)(3) * _numberOfElement
                cable15m = cable15m + tableCost.Rows(contTable)(4) * _numberOfElement
                Exit For
            End If
            ' When the last row is reached unmatched, contTable is stepped back one so Next
            ' revisits the last row with trovato already True, charging its costs; a 15 kW element
            ' on rows 3, 5, 10 is charged at 10.
            If contTable = tableCost.Rows.Count - 1 And trovato = False Then 'If the power that you search don't have a box, cost will be for the bigger box.
                contTable = contTable - 1
                trovato = True
            End If
        Next
        ' Every call ends the preview with a line break, even when nothing was added.
        previewComponent += vbCrLf
    End Sub
    ''' <summary>
    ''' _material is not read; only _armadio is passed on to ControlSizeNew.
    ''' </summary>
    Public Sub SelectBoxByMaterial(_material As String, Optional _armadio As Boolean = False)
        ControlSizeNew(_armadio)
    End Sub

    ''' <summary>
    ''' A later ControlSizeNew or SetNewSize can still overwrite the size set here.
    ''' </summary>
    Public Sub IncreaseSizeBox(_valueIncrease As Int32)
        sizeBox += _valueIncrease
    End Sub

    ''' <summary>
    ''' Each option adds the unscaled amount to finalPrice and a scaled line to the preview; cables
    ''' must already be accumulated by AddBoxFeature and SetNewSize.
    ''' </summary>
    Public Sub AddPrice(_typePrice As String, Optional _distance As Int32 = 0)
        Select Case _typePrice

            Case "extraCable"
                ' Distances other than 5, 10 and 15 add nothing.
                Select Case _distance
                    Case 5
                        finalPrice += cable5m
                        previewComponent += vbCrLf & "Cavi 5m: Euro " & cable5m * priceCoefficient
                    Case 10
                        finalPrice += cable10m
                        previewComponent += vbCrLf & "Cavi 10m: Euro " & cable10m * priceCoefficient
                    Case 15
                        finalPrice += cable15m
                        previewComponent += vbCrLf & "Cavi 15m: Euro " & cable15m * priceCoefficient
                End Select

            Case "smallCable"
                finalPrice += cable1mAndHalf
                previewComponent += vbCrLf & "Cavi 1,5m: Euro " & cable1mAndHalf * priceCoefficient

            Case "ventilation"
                Dim nameKit As String = String.Empty
                Dim controlNameKit As String = StringEx.Right(previewComponent, 10)
                ' A 5.5 kW maximum fan uses kit price index 2; 7.5 kW or more uses index 3.
                If kwMaxFan < 7.5 Then
                    finalPrice += PriceKitVentilationAndHeaters(2)
                    nameKit = "Kit20-17"

                    previewComponent += vbCrLf & "ventForz " & nameKit & ": Euro " & PriceKitVentilationAndHeaters(2) * priceCoefficient
                Else
                    finalPrice += PriceKitVentilationAndHeaters(3)
                    nameKit = "Kit20-18"
                    previewComponent += vbCrLf & "ventForz " & nameKit & ": Euro " & PriceKitVentilationAndHeaters(3) * priceCoefficient
                End If
                AddAccessories(nameKit & " Kit ventilazione forzata Quadro Elettrico")
                ' Every "00P" in the preview text becomes "76P".
                previewComponent = previewComponent.Replace("00P", "76P")
            Case "heaters"
                Dim nameKitHeater As String = String.Empty
                ' Distances other than 15 and 16 add no price, yet an accessory line is still
                ' added with an empty kit name.
                Select Case _distance
                    Case 15
                        finalPrice += PriceKitVentilationAndHeaters(0)
                        previewComponent += vbCrLf & "Scaldiglie: Euro " & PriceKitVentilationAndHeaters(0) * priceCoefficient
                        nameKitHeater = "Kit20-15"
                    Case 16
                        finalPrice += PriceKitVentilationAndHeaters(1)
                        previewComponent += vbCrLf & "Scaldiglie: Euro " & PriceKitVentilationAndHeaters(1) * priceCoefficient
                        nameKitHeater = "Kit20-16"
                End Select
                ' After this line entry 6 of GeneralPropertyQE keeps its first character and gets
                ' "Ph + N + PE", so the default "0" becomes "0Ph + N + PE"; an empty entry makes
                ' Substring throw.
                AddAccessories(nameKitHeater & " Kit Scaldiglie Quadro Elettrico (fornitura + installazione a cura del quadrista)")

                'Change the phase of the box on Ph + N + PE (Because the heater is 230V monophase)
                GeneralPropertyQE(6) = GeneralPropertyQE(6).substring(0, 1) & "Ph + N + PE"
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the largest fan motor power passed in; smaller values are ignored.
    ''' </summary>
    Public Sub KwFan(_kwMotor As Double)
        If _kwMotor > kwMaxFan Then
            kwMaxFan = _kwMotor 'Last maximum value for the fan motor
        End If
    End Sub

    ''' <summary>
    ''' previsionPrice is rounded by CInt while the returned value is not: finalPrice 1234 returns
    ''' 1110.6 and stores 1111.
    ''' </summary>
    Public Function FinalPriceQE() As Double
        previsionPrice = CInt(finalPrice * priceCoefficient)

        Return finalPrice * priceCoefficient
    End Function

    ''' <summary>
    ''' For Simply box in AI
    ''' </summary>
    ''' <returns></returns>
    Public Function PriceScatola() As Integer
        ' ResetQE runs first and clears every accumulator and I/O list; the price is then the
        ' first row of table 4 alone, e.g. 500 returns 450.
        Dim tableCost As DataTable = CostsTable.Tables(4)
        ResetQE()

        finalPrice = CInt(tableCost.Rows(0)(1))
        previsionPrice = CInt(finalPrice * priceCoefficient)
        Return CInt(finalPrice * priceCoefficient)
    End Function

    Public Function PriceOnlyPower() As Double
        ' Removes the auxiliary cost before scaling: finalPrice 1000 with auxPower 100 returns
        ' 810.
        previsionPrice = CInt((finalPrice - auxPower) * priceCoefficient)

        Return (finalPrice - auxPower) * priceCoefficient
    End Function

    Public Function PriceWithoutPower(Optional _metallo As Boolean = False) As Double

        ' This local sizeBox hides the property, so the stored cabinet size is not changed here.
        Dim sizeBox As Double = 0
        Dim finalBoxPrice As Double = 0

        Dim tempTable As DataTable = CostsTable.Tables(4)
        ' Looks up the box price of size code "22" for metal or "2" otherwise, taking the first
        ' table 4 row that matches; with no match 0 is used.
        If _metallo Then
            For contRows = 0 To tempTable.Rows.Count - 1
                If tempTable.Rows(contRows)(0) = "22" Then
                    finalBoxPrice = Math.Round(CDbl(CostsTable.Tables(4).Rows(contRows)(1)), 0)
                    Exit For
                End If
            Next
        Else
            For contRows = 0 To tempTable.Rows.Count - 1
                If tempTable.Rows(contRows)(0) = "2" Then
                    finalBoxPrice = Math.Round(CDbl(CostsTable.Tables(4).Rows(contRows)(1)), 0)
                    Exit For
                End If
            Next
        End If

        ' finalPrice 2000, boxCost 600, powerCost 900 and a base box of 300 give 800, returned as
        ' 720.
        sizeBox = finalPrice - boxCost - powerCost + finalBoxPrice 'Remove the price of the small metallic cabinet and add the price of the relative plastic one

        ' Cuts the "BoxEuro: " prefix (9 characters) plus the scaled box cost that SetNewSize put
        ' first, assuming three digits below 1000 and four from 1000; the line break after it
        ' stays and separates the new first line.
        If boxCost * priceCoefficient >= 1000 Then
            previewComponent = previewComponent.Remove(0, 13)
        Else
            previewComponent = previewComponent.Remove(0, 12)
        End If

        previewComponent = "BoxEuro: " & finalBoxPrice * priceCoefficient & previewComponent
        previsionPrice = CInt(sizeBox * priceCoefficient)

        Return sizeBox * priceCoefficient 'Return the price without power
    End Function

    ''' <summary>
    ''' Appends codes without a separator.
    ''' </summary>
    Public Sub AddCodeOutput(_code As String)
        codeOutputCablAndConn += _code
    End Sub
    ''' <summary>
    ''' Add the flag for appl Sauter
    ''' </summary>
    ''' <param name="_app"></param>
    Public Sub AddAppSauter(_app As String)
        appSauter = _app
    End Sub

    Public Function CodeOutputIfOnlyPower() As String
        Return codeOutputCablAndConn
    End Function
    ''' <summary>
    ''' This fuction should be launched after reporting any other fuction, it fits on the imported dimension of any
    '''outher part of the AI (still to be implemented).
    ''' </summary>
    ''' <param name="_sizeReserved"></param>
    Public Sub ReservedSpace(_sizeReserved As Int32)
        ' Only raises the size; a smaller value leaves sizeBox unchanged.
        If _sizeReserved > sizeBox Then
            sizeBox = _sizeReserved
        End If
    End Sub

    ''' <summary>
    ''' Looks up the row whose key is phase &amp; "x" &amp; volt, e.g. "3" and "400" give "3x400",
    ''' and returns False when no row matches or the supply voltage is not listed.
    ''' </summary>
    Public Function NeedNeutral(_phase As String, _volt As String, _phaseAndVoltUta As String) As Boolean 'For Verify the need of the neutral line for QE for the supply inverter
        Dim answ As Boolean = False 'If I don't need neutral setup to false that is null
        Dim phaseAndVolt As String = _phase & "x" & _volt

        'Control volt and phase from the original aircalc 1.0
        Dim rowVolt As Int32 = -1
        For contVolt = 0 To voltForNeutralCable.Count - 1
            If voltForNeutralCable(contVolt)(0) = phaseAndVolt Then
                ' The supply string selects one of the eight answer columns; "3+Nx400" and unknown
                ' strings leave rowVolt at -1, so the row is found but nothing changes.
                Select Case _phaseAndVoltUta
                    Case "1x220"
                        rowVolt = 1

                    Case "1x230"
                        rowVolt = 2

                    Case "3x230"
                        rowVolt = 3

                    Case "3x380"
                        rowVolt = 4

                    Case "3x400"
                        rowVolt = 5

                    Case "3x415"
                        rowVolt = 6

                    Case "3x440"
                        rowVolt = 7

                    Case "3x460"
                        rowVolt = 8

                    Case "3+Nx400"

                End Select
                If rowVolt > -1 Then
                    ' An "N" cell means a neutral is needed and also switches the printed phase
                    ' text to "Ph + N + PE".
                    If voltForNeutralCable(contVolt)(rowVolt) = "N" Then
                        answ = True
                        GeneralPropertyQE(6) = GeneralPropertyQE(6).substring(0, 1) & "Ph + N + PE" 'Rows changes fort the print
                    Else
                        If rowVolt > -1 Then
                            If voltForNeutralCable(contVolt)(rowVolt) = 0 Then
                                errorVolt = True
                            End If
                        End If
                    End If
                End If
                ' Only the first row with the matching key is checked.
                Exit For
            End If
        Next
        Return answ
    End Function

    ''' <summary>
    ''' Adjusts sizeBox for the CEE steps, lays out the inverters in rows to get a needed height and
    ''' width, then lets SetNewSize pick the cabinet.
    ''' </summary>
    Public Sub ControlSizeNew(Optional _armadio As Boolean = False) 'Take an average of the cumulative dimension of the inverter and all board in the QE

        'First Control Size for the CEE STEPS
        Dim lenghtArrayInv As Int32 = invertersDimensions.Count
        Dim heightQE As Int32 = 100
        Dim widthQE As Int32 = 100
        Dim contHeight As Int32 = 0
        Dim contWidth As Int32 = 0
        Dim contPlastic As Boolean = False
        Dim widthProcess As Int32 = 0
        Dim heightProcess As Int32 = 0
        Dim tableCost As DataTable = CostsTable.Tables(4)
        Dim tableCostCEE As DataTable = CostsTable.Tables(3)
        Dim firstCEEstepControl As Boolean = False
        Dim addHidth As Int32 = 0
        ' Finds the descending band for the total CEE power as AddBoxFeature does; from that row
        ' on, the first row whose column 5 exceeds sizeBox raises it and ends the scan.
        If kwTotalCEEsteps > 0 Then
            For contTable = 0 To tableCostCEE.Rows.Count - 1 'Cycle for all the table
                Dim powerTable As Double = tableCostCEE.Rows(contTable)(0)
                Dim nextPowerTable As Double = 0
                Dim previusPowerTable As Double = 0
                If contTable < tableCostCEE.Rows.Count - 1 Then 'For don't catch a error line for bigger power in the xls
                    nextPowerTable = tableCostCEE.Rows(contTable + 1)(0)
                End If
                If kwTotalCEEsteps <= powerTable And kwTotalCEEsteps >= nextPowerTable Then
                    firstCEEstepControl = True
                End If

                If firstCEEstepControl Then
                    If tableCostCEE.Rows(contTable)(5) > sizeBox Then
                        sizeBox = tableCostCEE.Rows(contTable)(5)
                        Exit For
                    End If
                End If
            Next
        End If

        For conteInv = 0 To invertersDimensions.Count - 1
            Dim i As Integer = 0
            ' GD20 models get a 100 margin in height and width, others 200, and any non-GD20 model
            ' sets contPlastic for the rest of the loop.
            If invertersDimensions(conteInv)(2).contains("GD20") Then
                addHidth = invertersDimensions(conteInv)(1) + 100
                i = invertersDimensions(conteInv)(0) + 100

            Else

                addHidth = invertersDimensions(conteInv)(1) + 200
                i = invertersDimensions(conteInv)(0) + 200
                contPlastic = True
            End If

            ' A new row starts when the width would pass 1000 or at the third and fifth inverter;
            ' the row's height is added and the width restarts at 200 if contPlastic is set, else
            ' 100.
            If contWidth + i > 1000 Or conteInv = 2 Or conteInv = 4 Then 'If exceed this size the height of the row will increased
                If contWidth > widthQE Then
                    widthQE = contWidth
                End If

                If contPlastic Then
                    contWidth = 200

                Else
                    contWidth = 100
                End If

                contHeight += addHidth
            Else
                contWidth += i
                If addHidth > contHeight Then
                    contHeight = addHidth
                End If

            End If
        Next
        If contWidth > widthQE Then
            widthQE = contWidth
        End If

        ' Example: two non-GD20 inverters, each 300 wide and 500 high. contWidth reaches exactly
        ' 1000 with no wrap and contHeight is 700, so widthQE becomes 1000 and
        ' heightQE becomes 100 + 400 + 700 = 1200.
        If widthQE < 400 Then
            widthQE = 400
        End If

        heightQE += 400 + contHeight

        ' _armadio forces size 7 before the metal offset, so a metal cabinet ends at 27.
        If _armadio Then
            sizeBox = 7
        End If

        ' Metal cabinets add 20 to the size code, which SetNewSize then compares with table 4
        ' column 0.
        If Not materialPlastic Then
            sizeBox += 20
        End If

        ' SetNewSize adds the box, power and aux costs to finalPrice, so a second call would add
        ' them again.
        SetNewSize(heightQE, widthQE)
    End Sub

    ''' <summary>
    ''' Chooses the first table 4 row whose cabinet is strictly larger than the needed height and
    ''' width, adds its costs and writes the preview header.
    ''' </summary>
    Public Sub SetNewSize(_heightQE As Int32, _widthQE As Int32)

        ' Plastic cabinets are searched from row 1, metal ones from row 22, so row 0 (used by
        ' PriceScatola) is never chosen here.
        Dim addRow As Int32 = 1
        If Not materialPlastic Then
            addRow = 22
        End If

        Dim tableCost As DataTable = CostsTable.Tables(4)
        Dim rowSizeBox As Int32 = -1
        ' Finds the row whose size code equals the current sizeBox, to compare it with the fitting
        ' row found below.
        For contBoxSize = addRow To tableCost.Rows.Count - 1
            If tableCost.Rows(contBoxSize)(0) = sizeBox Then
                rowSizeBox = contBoxSize
                Exit For
            End If
        Next

        For contRows = addRow To tableCost.Rows.Count - 1
            ' A row priced "0" ends the search as "not found" and sets finalPrice to 0; if no row
            ' fits and none is zero-priced, nothing is added.
            If tableCost.Rows(contRows)(1) = "0" Then
                dimensionBox = "H9999L9999P9999"
                previewComponent += "QE NOT FOUND"
                finalPrice = 0
                Exit For
            Else
                Dim dimentionBoxValue As String = tableCost.Rows(contRows)(6)
                ' Parses "H<height>L<width>P<depth>", e.g. "H600L400P250" gives height 600 and
                ' width 400.
                Dim heightBox As Int32 = StringEx.Split(StringEx.Split(dimentionBoxValue, "L", False)(0), "H", False)(1)
                Dim widthBox As Int32 = StringEx.Split(StringEx.Split(dimentionBoxValue, "L", False)(1), "P", False)(0)
                If heightBox > _heightQE And widthBox > _widthQE Then
                    'If the sizeBox is modified, the compare of the new value it is necessary otherwise we can estimade a value that is minor
                    'than the original compared value with the old compared value and consequently the system would have calculate a wrong value,
                    'bigger than the corret one.
                    'se sizeBox si e' modificata di conseguenza il raffronto con quello che cerco deve essere fatto nuovamente altrimenti ci potrebbe
                    'essere una misuara precedente a questa piu grande di quella realmente necessaria, sizeBox viene confrontato con quello che
                    'precede, e di conseguenza qulla che sembra una misura valida non e poi reale ma semplicemente maggiore rispetto alla misura
                    'che il programma sta in qul momento cercando di risolvere.
                    If rowSizeBox <> -1 Then
                        Dim heightContol As Int32 = tableCost.Rows(rowSizeBox)(6).Split("L")(0).Split("H")(1)
                        Dim widthContol As Int32 = tableCost.Rows(rowSizeBox)(6).Split("L")(1).Split("P")(0)
                        ' When the row for the earlier sizeBox is taller or wider than the fitting
                        ' one, that row is used instead, so a size required by the elements is
                        ' never reduced.
                        If heightContol > heightBox Or widthContol > widthBox Then
                            contRows = rowSizeBox
                        End If
                    End If

                    sizeBox = tableCost.Rows(contRows)(0)
                    auxPower = tableCost.Rows(contRows)(2)
                    boxCost = Math.Round(CDbl(tableCost.Rows(contRows)(1)), 0)
                    ' Table 4 keeps its cable costs one column later than the other tables; the
                    ' 1.5 m share is again one third of the 5 m cost.
                    cable1mAndHalf += tableCost.Rows(contRows)(3) / 3
                    cable5m += tableCost.Rows(contRows)(3)
                    cable10m += tableCost.Rows(contRows)(4)
                    cable15m += tableCost.Rows(contRows)(5)
                    dimensionBox = tableCost.Rows(contRows)(6)

                    'Box Dimension
                    'Exit for the fan panel
                    previewComponent += "Total Power: " & kwTotalElements & "kW" & vbCrLf
                    previewComponent += "SizeBox: " & sizeBox & " - " & dimensionBox & vbCrLf
                    previewComponent += "AuxEuro: " & auxPower * priceCoefficient
                    previewComponent = "BoxEuro: " & boxCost * priceCoefficient & vbCrLf & previewComponent

                    ' All three parts are added unscaled, so the pricing functions then scale them
                    ' together.
                    finalPrice += boxCost + powerCost + auxPower
                    Exit For
                End If
            End If
        Next
    End Sub

    Public Sub ResetElementPrintQE()
        AllElementsForPrint = New ArrayList
    End Sub

    ''' <summary>
    ''' Stores fourteen values in fixed order; StampExcelQE reads 0 as label, 1 model, 2 count, 3 to
    ''' 12 as labelled values and 13 as description.
    ''' </summary>
    Public Sub AddElementForPrint(_element As String, _model As String, _numbElements As Int32, _power As Double, _volt As Double, _freq As String, _phases As Int32, Optional _ampere As String = "", Optional _sezCables As Double = 0, Optional _PTO As String = "", Optional _IP As String = "", Optional _typeCEE As String = "", Optional _steps As Int32 = 0, Optional _description As String = "")
        Dim temp As New ArrayList
        temp.Add(_element)
        temp.Add(_model)
        temp.Add(_numbElements)
        temp.Add(_power)
        temp.Add(_volt)
        temp.Add(_freq)
        temp.Add(_phases)
        temp.Add(_ampere)
        temp.Add(_sezCables)
        temp.Add(_PTO)
        temp.Add(_IP)
        temp.Add(_typeCEE)
        temp.Add(_steps)
        temp.Add(_description)

        AllElementsForPrint.Add(temp)
    End Sub

    ''' <summary>
    ''' Overwrites the cable section of the most recently added element; at least one element must
    ''' exist, and -1 puts a warning text in place of the number.
    ''' </summary>
    Public Sub AddSezCableLastItem(_mm2cable As Double)
        If _mm2cable = -1 Then
            AllElementsForPrint(AllElementsForPrint.Count - 1)(8) = "Attenzione - gruppo cablaggio non trovato"
        Else
            AllElementsForPrint(AllElementsForPrint.Count - 1)(8) = _mm2cable
        End If

    End Sub

    ''' <summary>
    ''' Duplicates are kept and printed as separate lines.
    ''' </summary>
    Public Sub AddAccessories(_accessorious As String)
        Accessories.Add(_accessorious)
    End Sub
    ''' <summary>
    ''' Add the elements that need the interblock
    ''' </summary>
    ''' <param name="_nameElement"></param>
    Public Sub AddNameElementsMand(_nameElement As String)
        ' Each name ends with ", "; StampExcelQE removes the last separator.
        elementsMand = elementsMand & _nameElement & ", " 'Elements that need to be interlock with the mandata
    End Sub
    Public Sub AddNameElementsRip(_nameElement As String)
        elementsRip = elementsRip & _nameElement & ", " 'Elements that need to be interlock with the ripresa
    End Sub

    ''' <summary>
    ''' An unknown type is ignored and a repeated component is added again.
    ''' </summary>
    Public Sub AddActiveIO(_IO As String, _component As String)
        Select Case _IO
            Case "DI"
                activeListDI.Add(_component)
            Case "AI"
                activeListAI.Add(_component)
            Case "DO"
                activeListDO.Add(_component)
            Case "AO"
                activeListAO.Add(_component)
        End Select
    End Sub

    ''' <summary>
    ''' Maps requested signals onto fixed channel slots: first by the table row order, then into
    ''' free slots, then records what could not be placed.
    ''' </summary>
    Public Sub ControlListIO()
        Dim ListActive As New ArrayList
        Dim listIO As New ArrayList
        Dim trovato As Boolean = False
        Dim startCycle As Int32 = 0
        Dim endCycle As Int32 = 0
        Dim tempArray As New ArrayList
        Dim tempArrayTab As New ArrayList
        ' Damper entries are merged before mapping, so the merged names are the ones looked up in
        ' the table.
        ControlDampersAEandE()
        ' The four types use tabExcelIO rows 0–17, 18–27, 28–45 and 46–51, and slot index is row
        ' minus the start.
        For contTypeIO = 0 To 3
            tempArray.Clear()
            Select Case contTypeIO
                Case 0
                    ' listIO refers to the same ArrayList as listDI, so slot writes land directly
                    ' in it; the reassignment at the end leaves it unchanged.
                    listIO = listDI
                    ListActive = activeListDI
                    startCycle = 0
                    endCycle = 17
                Case 1
                    listIO = listAI
                    ListActive = activeListAI
                    startCycle = 18
                    endCycle = 27
                Case 2
                    listIO = listDO
                    ListActive = activeListDO
                    startCycle = 28
                    endCycle = 45
                Case 3
                    listIO = listAO
                    ListActive = activeListAO
                    startCycle = 46
                    endCycle = 51
            End Select

            For contIO = startCycle To endCycle
                tempArrayTab = tabExcelIO(contIO)
                trovato = False
                For contListActive = 0 To tempArrayTab.Count - 1
                    ' The first active candidate on a row not yet placed takes that row's slot;
                    ' further active candidates on the same row are parked for the free-slot pass.
                    If ListActive.Contains(tempArrayTab(contListActive)) And Not (trovato) And Not (listIO.Contains(tempArrayTab(contListActive))) Then
                        'Procedura per avere il primo blocco libero   
                        trovato = True
                        listIO(contIO - startCycle) = tempArrayTab(contListActive)

                    ElseIf ListActive.Contains(tempArrayTab(contListActive)) And (trovato) Then 'Creo un array temporaneo e se poi trovo il blocco libero li inserisco altrimenti li scrivo in verde nel ListIO
                        tempArray.Add(tempArrayTab(contListActive))
                    Else

                    End If
                Next
            Next

            'Controllo che siano tutti inseriti se no prendo il primo che trovo e lo infilo nel primo posto free.
            For contRemast = 0 To tempArray.Count - 1
                If Not listIO.Contains(tempArray(contRemast)) Then
                    For contListInsert = 0 To listIO.Count - 1
                        ' A parked signal goes to the first empty slot of its type.
                        If listIO(contListInsert) = "" Then

                            ' For AI, signals without "Temperatura" or "Umidit" skip channels 4,
                            ' 5, 9 and 10: with channels 4 and 6 free, a pressure input lands on
                            ' 6.
                            If contTypeIO = 1 Then
                                Dim contRowListIO As String = tempArray(contRemast)
                                If contRowListIO.Contains("Temperatura") Or contRowListIO.Contains("Umidit") Then

                                Else
                                    Select Case contListInsert + 1
                                        Case 4, 5, 9, 10
                                            Continue For
                                        Case Else

                                    End Select
                                End If
                            End If

                            listIO(contListInsert) = tempArray(contRemast)
                            Exit For
                        End If
                    Next
                End If
            Next

            'Elimino quelle inserite e aggiungo quelle che non riesco ad inserire nella Lista _NotAssigned
            While tempArray.Count > 0
                Dim value As String = tempArray(0)
                If listIO.Contains(value) Then
                    Dim trovato2 As Boolean = True
                    While trovato2
                        tempArray.Remove(value)
                        If tempArray.Count > 0 Then
                            If Not tempArray.Contains(value) Then
                                trovato2 = False
                            End If
                        Else
                            trovato2 = False
                        End If
                    End While
                Else
                    If Not listNotAssigned.Contains(value) Then
                        listNotAssigned.Add(value)
                    End If
                    tempArray.Remove(value)
                End If
            End While

            'Control the IO that are not found in the table
            For contIO = 0 To ListActive.Count - 1
                If Not listIO.Contains(ListActive(contIO)) Then
                    If Not listIOnotFoundInTable.Contains(ListActive(contIO)) Then
                        listIOnotFoundInTable.Add(ListActive(contIO))
                    End If
                End If
            Next

            Select Case contTypeIO
                Case 0
                    listDI = listIO
                Case 1
                    listAI = listIO
                Case 2
                    listDO = listIO
                Case 3
                    listAO = listIO
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Merges exhaust and outside-air damper entries into one entry each in the DO and AO lists,
    ''' and pairs the ByPass dampers.
    ''' </summary>
    Public Sub ControlDampersAEandE()
        Dim SerrandaAEsterna As String = String.Empty
        Dim SerrandaEspulsione As String = String.Empty
        Dim SerrandaRicirc As String = String.Empty
        Dim DoActiveSplit As String = String.Empty
        Dim SerrandaEspulsioneRM As Boolean = False
        Dim SerrandaEsternaRM As Boolean = False
        Dim contByPass As Int32 = 0
        ' This suffix is carried into merged names whenever either source entry had it.
        Dim EndingTextSON As String = " (2 servocomandi per ogni serranda)"
        Dim SerrandaEsternaServoCom As Boolean = False
        Dim SerrandaEspulsioneServoCom As Boolean = False

        'Controllo che ci sia una serranda di aria esterna e espulsione, se ci sono e ho solo un bypass le rendo tutte R/M sare una riga t nascosta  con il testo (2 servocomandi per ogni serranda)
        Dim rowByPass As Int32 = -1
        Dim ChangebyPass As Boolean = False
        For contDo As Int32 = 0 To activeListDO.Count - 1
            DoActiveSplit = activeListDO(contDo)
            If DoActiveSplit.Contains("Espulsione") Then
                SerrandaEspulsione = DoActiveSplit
                If DoActiveSplit.Contains(EndingTextSON) Then
                    SerrandaEspulsioneServoCom = True
                End If
            End If
            If DoActiveSplit.Contains("Aria Esterna") Then
                SerrandaAEsterna = DoActiveSplit
                If DoActiveSplit.Contains(EndingTextSON) Then
                    SerrandaEsternaServoCom = True
                End If
            End If
            ' When at least two ByPass entries exist, the second is replaced by a "Nr 2" entry
            ' keeping its R/M and suffix; the removal shifts the list, so contDo is stepped back.
            If DoActiveSplit.Contains("ByPass") Then
                If rowByPass = -1 Then
                    rowByPass = contDo
                End If
                If contByPass = 1 Then
                    ChangebyPass = True
                    activeListDO.Remove(DoActiveSplit)
                    contDo -= 1
                    If DoActiveSplit.Contains(EndingTextSON) Then
                        If DoActiveSplit.Contains("R/M") Then
                            activeListDO.Add("NO-Serrande (Nr 2) O/F ByPass R/M" & EndingTextSON)
                        Else
                            activeListDO.Add("NO-Serrande (Nr 2) O/F ByPass" & EndingTextSON)
                        End If
                    Else
                        If DoActiveSplit.Contains("R/M") Then
                            activeListDO.Add("NO-Serrande (Nr 2) O/F ByPass R/M")
                        Else
                            activeListDO.Add("NO-Serrande (Nr 2) O/F ByPass")
                        End If
                    End If
                End If
                contByPass += 1
            End If
        Next

        ' After pairing, the first ByPass entry in list order is removed too, leaving the appended
        ' "Nr 2" entry.
        If rowByPass <> -1 And ChangebyPass = True Then
            For contDO2 As Int32 = 0 To activeListDO.Count - 1
                DoActiveSplit = activeListDO(contDO2)
                If DoActiveSplit.Contains("ByPass") Then
                    activeListDO.Remove(DoActiveSplit)
                    Exit For
                End If
            Next
        End If

        ' Merging happens only when both an exhaust and an outside-air entry were found; the last
        ' match of each in the list is the one tested.
        If SerrandaEspulsione = String.Empty Or SerrandaAEsterna = String.Empty Then
        Else
            If SerrandaAEsterna.Contains("R/M") Then
                SerrandaEsternaRM = True
            End If
            If SerrandaEspulsione.Contains("R/M") Then
                SerrandaEspulsioneRM = True
            End If

            ' Entries are removed by exact text, and the merged name keeps each side's R/M:
            ' "Espulsione R/M" with plain "Aria Esterna" gives "NO-Serrande O/F Aria Espulsione
            ' R/M + Esterna".
            If SerrandaEspulsioneRM And SerrandaEsternaRM = True Then
                activeListDO.Remove("NO-Serranda O/F Espulsione R/M")
                activeListDO.Remove("NO-Serranda O/F Espulsione R/M" & EndingTextSON)
                activeListDO.Remove("NO-Serranda O/F Aria Esterna R/M")
                activeListDO.Remove("NO-Serranda O/F Aria Esterna R/M" & EndingTextSON)
                If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione R/M + Esterna R/M" & EndingTextSON)
                Else
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione R/M + Esterna R/M")
                End If
            ElseIf SerrandaEspulsioneRM And SerrandaEsternaRM = False Then
                activeListDO.Remove("NO-Serranda O/F Espulsione R/M")
                activeListDO.Remove("NO-Serranda O/F Espulsione R/M" & EndingTextSON)
                activeListDO.Remove("NO-Serranda O/F Aria Esterna")
                activeListDO.Remove("NO-Serranda O/F Aria Esterna" & EndingTextSON)

                If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione R/M + Esterna" & EndingTextSON)
                Else
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione R/M + Esterna")
                End If
            ElseIf SerrandaEspulsioneRM = False And SerrandaEsternaRM = True Then
                activeListDO.Remove("NO-Serranda O/F Espulsione")
                activeListDO.Remove("NO-Serranda O/F Espulsione" & EndingTextSON)
                activeListDO.Remove("NO-Serranda O/F Aria Esterna R/M")
                activeListDO.Remove("NO-Serranda O/F Aria Esterna R/M" & EndingTextSON)
                If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione + Esterna R/M" & EndingTextSON)
                Else
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione + Esterna R/M")
                End If
            ElseIf SerrandaEspulsioneRM = False And SerrandaEsternaRM = False Then
                activeListDO.Remove("NO-Serranda O/F Espulsione")
                activeListDO.Remove("NO-Serranda O/F Espulsione" & EndingTextSON)
                activeListDO.Remove("NO-Serranda O/F Aria Esterna")
                activeListDO.Remove("NO-Serranda O/F Aria Esterna" & EndingTextSON)
                If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione + Esterna" & EndingTextSON)
                Else
                    activeListDO.Add("NO-Serrande O/F Aria Espulsione + Esterna")
                End If
            End If
        End If

        ' The flags are cleared so the AO pass starts fresh.
        SerrandaAEsterna = String.Empty
        SerrandaEspulsione = String.Empty
        SerrandaEsternaServoCom = False
        SerrandaEspulsioneServoCom = False
        SerrandaEsternaRM = False
        SerrandaEspulsioneRM = False
        For contAO As Int32 = 0 To activeListAO.Count - 1
            DoActiveSplit = activeListAO(contAO)
            If DoActiveSplit.Contains("Espulsione") Then
                SerrandaEspulsione = DoActiveSplit
                If DoActiveSplit.Contains(EndingTextSON) Then
                    SerrandaEspulsioneServoCom = True
                End If
            End If
            If DoActiveSplit.Contains("Aria Esterna") Then
                SerrandaAEsterna = DoActiveSplit
                If DoActiveSplit.Contains(EndingTextSON) Then
                    SerrandaEsternaServoCom = True
                End If
            End If
            ' "Ricircolo R/M" is tested first because the plain "Ricircolo" test also matches it.
            If DoActiveSplit.Contains("Ricircolo R/M") Then
                SerrandaRicirc = "Ricircolo R/M"
            ElseIf DoActiveSplit.Contains("Ricircolo") Then
                SerrandaRicirc = "Ricircolo"
            End If
        Next

        If SerrandaEspulsione = String.Empty Or SerrandaAEsterna = String.Empty Then

        Else
            ' Without a recirculation damper, or with partial recovery, only exhaust and outside
            ' air are merged as in the DO pass.
            If SerrandaRicirc = "" Or recuperoParziale Then
                If SerrandaAEsterna.Contains("R/M") Then
                    SerrandaEsternaRM = True
                End If
                If SerrandaEspulsione.Contains("R/M") Then
                    SerrandaEspulsioneRM = True
                End If

                If SerrandaEspulsioneRM And SerrandaEsternaRM = True Then
                    activeListAO.Remove("Serranda Mod Espulsione R/M")
                    activeListAO.Remove("Serranda Mod Espulsione R/M" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M")
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna R/M" & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna R/M")
                    End If
                ElseIf SerrandaEspulsioneRM And SerrandaEsternaRM = False Then
                    activeListAO.Remove("Serranda Mod Espulsione R/M")
                    activeListAO.Remove("Serranda Mod Espulsione R/M" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna")
                    activeListAO.Remove("Serranda Mod Aria Esterna" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna" & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna")
                    End If
                ElseIf SerrandaEspulsioneRM = False And SerrandaEsternaRM = True Then
                    activeListAO.Remove("Serranda Mod Espulsione")
                    activeListAO.Remove("Serranda Mod Espulsione" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M")
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna R/M" & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna R/M")
                    End If
                ElseIf SerrandaEspulsioneRM = False And SerrandaEsternaRM = False Then
                    activeListAO.Remove("Serranda Mod Espulsione")
                    activeListAO.Remove("Serranda Mod Espulsione" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna")
                    activeListAO.Remove("Serranda Mod Aria Esterna" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna" & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna")
                    End If
                End If
            Else

                If SerrandaAEsterna.Contains("R/M") Then
                    SerrandaEsternaRM = True
                End If
                If SerrandaEspulsione.Contains("R/M") Then
                    SerrandaEspulsioneRM = True
                End If
                ' With a recirculation damper it is removed as well and its name is appended to
                ' the merged entry, e.g. "... + Esterna + Ricircolo R/M".
                activeListAO.Remove("Serranda Mod Ricircolo")
                activeListAO.Remove("Serranda Mod Ricircolo R/M")

                If SerrandaEspulsioneRM And SerrandaEsternaRM = True Then
                    activeListAO.Remove("Serranda Mod Espulsione R/M")
                    activeListAO.Remove("Serranda Mod Espulsione R/M" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M")
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna R/M + " & SerrandaRicirc & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna R/M + " & SerrandaRicirc)
                    End If
                ElseIf SerrandaEspulsioneRM And SerrandaEsternaRM = False Then
                    activeListAO.Remove("Serranda Mod Espulsione R/M")
                    activeListAO.Remove("Serranda Mod Espulsione R/M" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna")
                    activeListAO.Remove("Serranda Mod Aria Esterna" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna + " & SerrandaRicirc & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione R/M + Esterna + " & SerrandaRicirc)
                    End If

                ElseIf SerrandaEspulsioneRM = False And SerrandaEsternaRM = True Then
                    activeListAO.Remove("Serranda Mod Espulsione")
                    activeListAO.Remove("Serranda Mod Espulsione" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M")
                    activeListAO.Remove("Serranda Mod Aria Esterna R/M" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna R/M + " & SerrandaRicirc & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna R/M + " & SerrandaRicirc)
                    End If
                ElseIf SerrandaEspulsioneRM = False And SerrandaEsternaRM = False Then
                    activeListAO.Remove("Serranda Mod Espulsione")
                    activeListAO.Remove("Serranda Mod Espulsione" & EndingTextSON)
                    activeListAO.Remove("Serranda Mod Aria Esterna")
                    activeListAO.Remove("Serranda Mod Aria Esterna" & EndingTextSON)
                    If SerrandaEsternaServoCom Or SerrandaEspulsioneServoCom Then
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna + " & SerrandaRicirc & EndingTextSON)
                    Else
                        activeListAO.Add("Serrande Mod Aria Espulsione + Esterna + " & SerrandaRicirc)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stame questo excel che sevie per la produzione
    ''' </summary>
    ''' <param name="_nOrder"></param>
    Public Sub StampExcelQE(_nOrder As String, _optionNoProcessor As Boolean, _sLangManual As String)
        ' Writes the production workbook from the template and saves it as a timestamped copy,
        ' then fills the I/O sheet of that copy.
        Dim cXls As New CXls
        Dim currenTime As Date = DateTime.Now
        Dim format As String = "yyyyMMdd_HHmm"
        Dim timeStr As String = currenTime.ToString(format)
        Dim flagIO2 As Boolean = False
        Dim flagIONoProc As Boolean = False
        'List saved
        If Not elementsMand = String.Empty Then
            AddAccessories("Il comando per " & elementsMand.Substring(0, (elementsMand.Length - 2)) & " dovrà essere interbloccato al flusso di mandata")
        End If
        If Not elementsRip = String.Empty Then
            AddAccessories("Il comando per " & elementsRip.Substring(0, (elementsRip.Length - 2)) & " dovrà essere interbloccato al flusso di ripresa")
        End If
        AddAccessories("QUADRO ELETTRICO - Tensione alimentazione: " & GeneralPropertyQE(4) & "V")
        AddAccessories("QUADRO ELETTRICO - Frequenza: " & GeneralPropertyQE(5) & "Hz")
        AddAccessories("QUADRO ELETTRICO - Fasi: " & GeneralPropertyQE(6))
        ' Slots are assigned here, before any output, so the sheet reflects the current active
        ' lists.
        ControlListIO()

        cXls.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\FastAQE.xlsm", "ScT_QE", False, "")
        'Clear the list
        cXls.Cell("B11:B29") = ""
        cXls.Cell("C37:C40") = ""
        cXls.Cell("B46:B208") = ""

        cXls.Cell("c2") = _nOrder
        cXls.Cell("C6") = _sLangManual
        'Exclusive for Appl of the Sauter
        If Not (appSauter = String.Empty) Then
            cXls.Cell("C7") = appSauter
        End If

        ' Accessory i goes to row 11 + i of column 2.
        For contAcc = 0 To Accessories.Count - 1
            cXls.CellIndex(contAcc + 11, 2) = Accessories(contAcc)
        Next

        ' A header goes to row 10 of column 7, and the fifth "|" field of each non-empty entry is
        ' written next to the accessory rows.
        If cableSteamHum.Count > 0 Then
            cXls.CellIndex(10, 7) = "Possibili codici mancanti cablaggio umidificatore a vapore. Controllare la scheda originale!"
            For contCable = 0 To cableSteamHum.Count - 1
                If cableSteamHum(contCable) <> "" Then
                    cXls.CellIndex(contCable + 11, 7) = Split(cableSteamHum(contCable), "|")(4)
                End If
            Next
        End If

        ' General entries 3 to 6 go to rows 37 to 40 of column 3, the range cleared above.
        For contDesc = 3 To GeneralPropertyQE.Count - 1
            cXls.CellIndex(contDesc + 34, 3) = GeneralPropertyQE(contDesc)
        Next

        ' Element blocks start at row 46, one row per printed value.
        Dim controRow As Int32 = 45

        ' A "Motore" element with power 5.5 and voltage 400 and nothing else takes six rows: name,
        ' model, fan count, the per-fan heading, power and voltage.
        For Each oneElement As ArrayList In AllElementsForPrint
            If oneElement.Count = 0 Then
                Continue For
            End If
            controRow += 1


            cXls.CellIndex(controRow, 2) = oneElement(0)
            If oneElement(13) <> "" Then
                cXls.CellIndex(controRow, 3) = oneElement(13)
            End If

            controRow += 1
            cXls.CellIndex(controRow, 2) = "Modello"
            cXls.CellIndex(controRow, 3) = oneElement(1)
            controRow += 1

            If oneElement(0).contains("Motore") Then
                cXls.CellIndex(controRow, 2) = "N° Ventilatori"
                cXls.CellIndex(controRow, 3) = oneElement(2)
                controRow += 1
                cXls.CellIndex(controRow, 2) = "Valori per ogni singolo ventilatore:"
                controRow += 1
            ElseIf oneElement(0).contains("UVC") Then
                cXls.CellIndex(controRow, 2) = "N° Lampade"
                cXls.CellIndex(controRow, 3) = oneElement(2)
                controRow += 1
            ElseIf oneElement(0).contains("Inverter") Then
                cXls.CellIndex(controRow, 2) = "N° Inverter"
                cXls.CellIndex(controRow, 3) = oneElement(2)
                controRow += 1
            End If
            For contoValue = 3 To oneElement.Count - 1

                Dim cellText As String = oneElement(contoValue).ToString

                ' Empty and zero values are skipped; index 13 has no label case, so the
                ' description is printed only on the name row.
                If cellText = "" Or cellText = "0" Then
                    Continue For
                End If

                Dim printVar As String = String.Empty
                Dim printVarMeasure As String = String.Empty

                Select Case contoValue

                    Case 3
                        printVar = "Potenza"
                        printVarMeasure = "kW"
                        If oneElement(0).contains("UVC - Stick") Then
                            printVar += " totale"
                        End If
                    Case 4
                        printVar = "Tensione"
                        printVarMeasure = "V"
                    Case 5
                        printVar = "Frequenza"
                        printVarMeasure = "Hz"
                    Case 6
                        printVar = "Numero Fasi"
                    Case 7
                        printVar = "Corrente"
                        printVarMeasure = "A"
                        If oneElement(0).contains("UVC - Stick") Then
                            printVar += " totale"
                        End If
                    Case 8
                        printVar = "Sezione Cablaggi"
                        printVarMeasure = "mm²"
                    Case 9
                        printVar = "PTO Motore"
                    Case 10
                        printVar = "Grado di Protezione IP"
                    Case 11
                        printVar = "Tipologia"
                    Case 12
                        printVar = "Numero Stadi"
                End Select

                If Not printVar = String.Empty Then
                    cXls.CellIndex(controRow, 2) = printVar
                    cXls.CellIndex(controRow, 3) = oneElement(contoValue) & " " & printVarMeasure
                    controRow += 1
                End If

            Next
        Next

        If IO.Directory.Exists("C:\Temp") = False Then
            IO.Directory.CreateDirectory("C:\Temp")
        End If

        ' The name uses the yyyyMMdd_HHmm time, the order and sVersion; if the save fails, a
        ' message is shown and the I/O sheet is not written.
        If cXls.SaveSheetAs("C:\Temp\Aqe_" & timeStr & "_" & _nOrder & "_" & sVersion & ".xlsm", -1) = False Then
            MsgBox("Chiudi il file Excel prima di salvare")
            cXls.CloseSheet()
        Else

            cXls.CloseSheet()

            'Determination if need the IO do you need the second platine or third platine
            If activeListDI.Count > 18 Or activeListAI.Count > 10 Or activeListDO.Count > 18 Or activeListAO.Count > 6 Then
                flagIO2 = True
                'Control if do you need the third platine
                If activeListDI.Count > 22 Or activeListAI.Count > 14 Or activeListDO.Count > 21 Or activeListAO.Count > 7 Then
                    flagIONoProc = True
                End If
            End If

            cXls.OpenSheet("C:\Temp\Aqe_" & timeStr & "_" & _nOrder & "_" & sVersion & ".xlsm", "ListIO", False, "")

            ' DI slot i is written to the row among 6 to 32 whose column 3 reads "ID" & (i + 1);
            ' column 6 gets a count from numbElementsForStampListIO for three signals, 1
            ' otherwise.
            For contIODI = 0 To listDI.Count - 1
                If listDI(contIODI) <> "" Then
                    For contFoundPosition = 6 To 32
                        If cXls.CellIndex(contFoundPosition, 3) = "ID" & contIODI + 1 Then
                            cXls.CellIndex(contFoundPosition, 4) = listDI(contIODI)
                            If listDI(contIODI).contains("Porta Aperta") Then 'If Is DI Porta Aperta   
                                cXls.CellIndex(contFoundPosition, 6) = numbElementsForStampListIO(0)
                            ElseIf listDI(contIODI).contains("Pressostato Filtri Rinnovo-Mandata") Then 'If Is DI Pressostato Filtri Rinnovo-Mandata   
                                cXls.CellIndex(contFoundPosition, 6) = numbElementsForStampListIO(1)
                            ElseIf listDI(contIODI).contains("Pressostato Filtri Ripresa-Espulsione") Then 'If Is DI Pressostato Filtri Ripresa-Espulsione
                                cXls.CellIndex(contFoundPosition, 6) = numbElementsForStampListIO(2)
                            Else
                                cXls.CellIndex(contFoundPosition, 6) = 1
                            End If
                            Exit For
                        End If
                    Next
                End If
            Next

            ' AI channels are labelled "U", on rows 35 to 51.
            For contIOAI = 0 To listAI.Count - 1
                If listAI(contIOAI) <> "" Then
                    For contFoundPosition = 35 To 51
                        If cXls.CellIndex(contFoundPosition, 3) = "U" & contIOAI + 1 Then
                            cXls.CellIndex(contFoundPosition, 4) = listAI(contIOAI)
                            cXls.CellIndex(contFoundPosition, 6) = 1
                            Exit For
                        End If
                    Next
                End If
            Next

            ' DO channels are labelled "NO", on rows 54 to 91; this scan has no Exit For and goes
            ' on after a match.
            For contIODO = 0 To listDO.Count - 1
                If listDO(contIODO) <> "" Then
                    For contFoundPosition = 54 To 91
                        If cXls.CellIndex(contFoundPosition, 3) = "NO" & contIODO + 1 Then
                            cXls.CellIndex(contFoundPosition, 4) = listDO(contIODO)
                            cXls.CellIndex(contFoundPosition, 6) = 1

                            'Codice per inserire la NC pasiva per le serrande
                            Dim contNC2 As String = listDO(contIODO)
                            ' A plain NO signal without R/M gets an NC entry, built from its text,
                            ' two rows below; Substring(0, 2) needs at least two characters.
                            If listDO(contIODO).substring(0, 2) = "NO" And Not listDO(contIODO).contains("R/M") Then
                                Dim contNC3 As String = contNC2
                                Dim contNC4 As String = StringEx.RemoveLeft(contNC3, 2)
                                contNC3 = "NC" & contNC4
                                cXls.CellIndex(contFoundPosition + 2, 4) = contNC3
                                cXls.CellIndex(contFoundPosition + 2, 6) = 1
                            End If
                            ' Merged entries with one R/M side get an NC line only for the side
                            ' without R/M.
                            If listDO(contIODO) = "NO-Serrande O/F Aria Espulsione R/M + Esterna" Then
                                cXls.CellIndex(contFoundPosition + 2, 4) = "NC-Serranda O/F Aria Esterna"
                                cXls.CellIndex(contFoundPosition + 2, 6) = 1
                            End If
                            If listDO(contIODO) = "NO-Serrande O/F Aria Espulsione + Esterna R/M" Then
                                cXls.CellIndex(contFoundPosition + 2, 4) = "NC-Serranda O/F Espulsione"
                                cXls.CellIndex(contFoundPosition + 2, 6) = 1
                            End If
                        End If
                    Next
                End If
            Next

            ' AO channels are labelled "Y", on rows 94 to 101.
            For contIOAO = 0 To listAO.Count - 1
                If listAO(contIOAO) <> "" Then
                    Dim contAO As String = listAO(contIOAO)
                    For contFoundPosition = 94 To 101
                        If cXls.CellIndex(contFoundPosition, 3) = "Y" & contIOAO + 1 Then
                            cXls.CellIndex(contFoundPosition, 4) = listAO(contIOAO)
                            cXls.CellIndex(contFoundPosition, 6) = 1
                            Exit For
                        End If
                    Next
                End If
            Next

            'Code that stamp the number of the digital input for the gauge party and number of the AI for the umidity control
            If numbElementsForStampListIO(3) <> "" Then
                cXls.CellIndex(110, 3) = numbElementsForStampListIO(3)
                cXls.CellIndex(110, 4) = numbElementsForStampListIO(4)
                cXls.CellIndex(110, 6) = 1
            End If

            If numbElementsForStampListIO(5) <> "" Then
                cXls.CellIndex(109, 3) = numbElementsForStampListIO(5)
                cXls.CellIndex(109, 4) = numbElementsForStampListIO(6)
                cXls.CellIndex(109, 6) = numbElementsForStampListIO(7)
            End If

            ' Unassigned signals are listed down column 10 from row 4 and missing ones down column
            ' 12, each with its header.
            For contIOnotAssign = 0 To listNotAssigned.Count - 1
                cXls.Cell("J3") = "I/O non assegnata"
                cXls.CellIndex(contIOnotAssign + 4, 10) = listNotAssigned(contIOnotAssign)
            Next

            For contIOnotfindInTable = 0 To listIOnotFoundInTable.Count - 1
                cXls.Cell("L3") = "I/O wrong"
                cXls.CellIndex(contIOnotfindInTable + 4, 12) = listIOnotFoundInTable(contIOnotfindInTable)
            Next

            ' With flagIONoProc nothing is cleared; with a second board rows 168 to 220 are
            ' cleared; otherwise rows 120 to 220.
            If flagIONoProc Then

            Else
                If flagIO2 And Not (flagIONoProc) Then
                    cXls.Cell("B168:F220") = ""
                Else
                    cXls.Cell("B120:F220") = ""
                End If
            End If

            ' Without a processor column B is emptied and only the sheet title is put back.
            If _optionNoProcessor Then
                cXls.Cell("B:B") = ""
                cXls.Cell("B3") = "Lista Ingressi/Uscite"
            End If
            cXls.Cell("H2") = "" 'QE Nome

            ' Saves into the copy written above, leaving the template untouched.
            cXls.SaveSheet()
            cXls.CloseSheet()
        End If
    End Sub

    ''' <summary>
    ''' Returns the assigned channels as "label~signal" lines joined by CRLF, e.g. "ID3~" followed
    ''' by the signal, using the template only to find labels and writing nothing.
    ''' </summary>
    Public Function GetIOList() As String
        Dim stringIO As String = String.Empty
        Dim cXls As New CXls
        Dim flagIO2 As Boolean = False
        Dim flagIONoProc As Boolean = False
        'List saved

        'Control if do you need the third platine
        ControlListIO()

        'Determination if need the IO do you need the second platine or third platine
        If activeListDI.Count > 18 Or activeListAI.Count > 10 Or activeListDO.Count > 18 Or activeListAO.Count > 6 Then
            flagIO2 = True
            If activeListDI.Count > 22 Or activeListAI.Count > 14 Or activeListDO.Count > 21 Or activeListAO.Count > 7 Then
                flagIONoProc = True
            End If
        End If

        cXls.OpenSheet("C:\configurator\aircalc2\DAT10041\RES\MSR\FastAQE.xlsm", "ListIO", False, "")

        For contIODI = 0 To listDI.Count - 1
            If listDI(contIODI) <> "" Then
                For contFoundPosition = 6 To 32
                    If cXls.CellIndex(contFoundPosition, 3) = "ID" & contIODI + 1 Then
                        stringIO = stringIO & cXls.CellIndex(contFoundPosition, 3) & "~" & listDI(contIODI) & vbCrLf
                        If listDI(contIODI).contains("Porta Aperta") Then 'If Is DI Porta Aperta   

                        ElseIf listDI(contIODI).contains("Pressostato Filtri Rinnovo-Mandata") Then 'If Is DI Pressostato Filtri Rinnovo-Mandata   
                        ElseIf listDI(contIODI).contains("Pressostato Filtri Ripresa-Espulsione") Then 'If Is DI Pressostato Filtri Ripresa-Espulsione

                        End If
                        Exit For
                    End If
                Next
            End If
        Next

        For contIOAI = 0 To listAI.Count - 1
            If listAI(contIOAI) <> "" Then
                For contFoundPosition = 35 To 51
                    If cXls.CellIndex(contFoundPosition, 3) = "U" & contIOAI + 1 Then
                        stringIO = stringIO & cXls.CellIndex(contFoundPosition, 3) & "~" & listAI(contIOAI) & vbCrLf
                        Exit For
                    End If
                Next
            End If
        Next

        For contIODO = 0 To listDO.Count - 1
            If listDO(contIODO) <> "" Then
                For contFoundPosition = 54 To 91
                    If cXls.CellIndex(contFoundPosition, 3) = "NO" & contIODO + 1 Then
                        ' Unlike StampExcelQE, the DO scan stops at the first matching row.
                        stringIO = stringIO & cXls.CellIndex(contFoundPosition, 3) & "~" & listDO(contIODO) & vbCrLf
                        'Codice per inserire la NC pasiva per le serrande
                        Dim contNC2 As String = listDO(contIODO)
                        If listDO(contIODO).substring(0, 2) = "NO" And Not listDO(contIODO).contains("R/M") Then
                            Dim contNC3 As String = contNC2
                            Dim contNC4 As String = StringEx.RemoveLeft(contNC3, 2)
                            contNC3 = "NC" & contNC4
                            ' The NC companion line takes its label from the row two below the
                            ' matched NO row.
                            stringIO = stringIO & cXls.CellIndex(contFoundPosition + 2, 3) & "~" & contNC3 & vbCrLf
                        End If
                        If listDO(contIODO) = "NO-Serrande O/F Aria Espulsione R/M + Esterna" Then
                            stringIO = stringIO & cXls.CellIndex(contFoundPosition + 2, 3) & "~" & "NC-Serranda O/F Aria Esterna" & vbCrLf
                        End If
                        If listDO(contIODO) = "NO-Serrande O/F Aria Espulsione + Esterna R/M" Then
                            stringIO = stringIO & cXls.CellIndex(contFoundPosition + 2, 3) & "~" & "NC-Serranda O/F Espulsione" & vbCrLf
                        End If
                        Exit For
                    End If
                Next
            End If
        Next

        For contIOAO = 0 To listAO.Count - 1
            If listAO(contIOAO) <> "" Then
                Dim contAO As String = listAO(contIOAO)
                For contFoundPosition = 94 To 101
                    If cXls.CellIndex(contFoundPosition, 3) = "Y" & contIOAO + 1 Then
                        stringIO = stringIO & cXls.CellIndex(contFoundPosition, 3) & "~" & listAO(contIOAO) & vbCrLf
                        Exit For
                    End If
                Next
            End If
        Next

        If numbElementsForStampListIO(3) <> "" Then
        End If

        If numbElementsForStampListIO(5) <> "" Then
        End If

        ' Only unassigned signals are added; signals missing from the table are not listed.
        For contIOnotAssign = 0 To listNotAssigned.Count - 1
            stringIO = stringIO & "I/O non assegnata~" & listNotAssigned(contIOnotAssign) & vbCrLf
        Next


        If flagIONoProc Then

        Else
            If flagIO2 And Not (flagIONoProc) Then

            Else

            End If
        End If

        cXls.CloseSheet()
        Return stringIO
    End Function

    ''' <summary>
    ''' Converting 0.5 to text uses the current culture, so the test sees its decimal separator:
    ''' with "0,5" a value "12.5" becomes "12,5"; with "0.5" commas become dots.
    ''' </summary>
    Public Function Sistema_Virgole(numero As Object) As Object 'Funzione che inserisce la virgola invece del punto nei numeri xls. Sistema i valori in gioco per gli ingressi con conversione seguendo le impostazioni locali
        Dim fSep As Double = 0.5
        If InStr(fSep, ",") <> 0 Then
            numero = Replace(numero, ".", ",")
        ElseIf InStr(fSep, ".") <> 0 Then
            numero = Replace(numero, ",", ".")
        End If
        ' A string is returned when a replacement ran, otherwise the original object.
        Return numero
    End Function

End Class
