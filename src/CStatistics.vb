''' <summary>
''' Builds one worksheet of per-position results. Startup creates the workbook and header row, each
''' WriteStatistic call adds one row, and EndUp saves and closes Excel.
''' </summary>
Public Class CStatistics
    Friend Property MacroWrapper As airCalcMacroWrapper.CAclMkrHelper
    Private ReadOnly Property O As airCalcMacroWrapper.CAclMkrHelper
        Get
            Return MacroWrapper
        End Get
    End Property
    Private ReadOnly Property Mtu() As Object
        Get
            Return MacroWrapper.Mkr.Mtu
        End Get
    End Property
    Private ReadOnly Property Mkr() As Object
        Get
            Return MacroWrapper.Mkr.Mkr
        End Get
    End Property
    Private ReadOnly Property Hlp() As Object
        Get
            Return MacroWrapper.Hlp
        End Get
    End Property


    Private mExcel As ISCXLSVB6.CXls
    Private msFileName As String = ""
    Private miLastLine As Integer = 0
    ''' <summary>
    ''' Returns "ABORT" when the save dialog is cancelled, and then no workbook is created.
    ''' </summary>
    Public Function Startup(ByVal oArg As Object) As String
        oArg.Command = "/OK"
        Dim Dlg As New System.Windows.Forms.SaveFileDialog
        msFileName = ""
        With Dlg
            .Title = "Choose statisc file name"
            .InitialDirectory = "C:\"
            .Filter = "Excel files (*.xlsx)|*.xlsx"
            .FilterIndex = 1
            .RestoreDirectory = True
            If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                msFileName = .FileName
            End If
        End With
        Dlg = Nothing
        If msFileName = "" Then
            Return "ABORT"
        End If

        mExcel = New ISCXLSVB6.CXls
        mExcel.CreateExcel()
        mExcel.OpenWookBook("NEW", "")
        mExcel.OpenWorkSheetIndex(1)
        mExcel.RenameWorkSheet("Statistcs")


        'Riempimento testata
        mExcel.Cell("A1") = "ProID"
        mExcel.Cell("B1") = "PosID"
        mExcel.Cell("C1") = "PosZN"
        mExcel.Cell("D1") = "Year"
        mExcel.Cell("E1") = "Month"
        mExcel.Cell("F1") = "Day"
        mExcel.Cell("G1") = "Combined"
        mExcel.Cell("H1") = "HRS"
        mExcel.Cell("I1") = "EtaHRS"
        ' Each unit gets a block of nine columns starting at 10 + (i - 1) * 9. Unit 1 uses columns
        ' 10 to 18 and unit 2 uses 19 to 27; WriteStatistic writes into the same positions.
        For i = 1 To 2
            mExcel.CellIndex(1, 10 + (i - 1) * 9) = "UN" & i & "UnSize"
            mExcel.CellIndex(1, 11 + (i - 1) * 9) = "UN" & i & "Airflow"
            mExcel.CellIndex(1, 12 + (i - 1) * 9) = "UN" & i & "dPExt"
            mExcel.CellIndex(1, 13 + (i - 1) * 9) = "UN" & i & "dPStat"
            mExcel.CellIndex(1, 14 + (i - 1) * 9) = "UN" & i & "FanKw"
            mExcel.CellIndex(1, 15 + (i - 1) * 9) = "UN" & i & "EtaSys"
            mExcel.CellIndex(1, 16 + (i - 1) * 9) = "UN" & i & "PMain"
            mExcel.CellIndex(1, 17 + (i - 1) * 9) = "UN" & i & "Velo"
            mExcel.CellIndex(1, 18 + (i - 1) * 9) = "UN" & i & "dPERG"
        Next
        ' Row 1 holds the headers, and WriteStatistic increments before writing, so the first data
        ' row is 2.
        miLastLine = 1

        Return "NOUPDATE"
    End Function
    Public Function EndUp(ByVal oArg As Object) As String
        oArg.Command = "/OK"
        ' Does nothing when Startup aborted or never ran.
        If Not mExcel Is Nothing Then
            mExcel.SaveSheetAs(msFileName, 9002)
            mExcel.CloseWorkSheet()
            mExcel.CloseWorkbook()
            mExcel.QuitExcel()
            mExcel = Nothing
            msFileName = ""
        End If

        Return "OK"
    End Function

    ''' <summary>
    ''' Requires a successful Startup, because mExcel must already exist.
    ''' </summary>
    Public Function WriteStatistic(ByVal oArg As Object) As String
        miLastLine += 1
        ' Scrittura dello zoccolo comune e testata 
        mExcel.CellIndex(miLastLine, 1) = "'" & O.GetValue("HDR.PRO.OID")
        mExcel.CellIndex(miLastLine, 2) = "'" & O.GetValue("HDR.POS.PosID")
        mExcel.CellIndex(miLastLine, 3) = "'" & O.GetValue("HDR.POS.PosZN")
        Dim aDate = CDate(O.GetValue("HDR.POS.ModDta"))
        mExcel.CellIndex(miLastLine, 4) = Year(aDate)
        mExcel.CellIndex(miLastLine, 5) = Month(aDate)
        ' Stores the weekday number, with Monday = 1 through Sunday = 7.
        mExcel.CellIndex(miLastLine, 6) = DatePart(DateInterval.Weekday, aDate, FirstDayOfWeek.Monday, FirstWeekOfYear.Jan1)
        ' When FMode is above 1, both units are written. Otherwise only unit 1 is written, and the
        ' unit 2 cells are left empty.
        If O.GetValue("GD.DES.FMode") > 1 Then mExcel.CellIndex(miLastLine, 7) = 1 Else mExcel.CellIndex(miLastLine, 7) = 0
        Dim iMax As Integer = IIf(O.GetValue("GD.DES.FMode") > 1, 2, 1)

        For iUn = 1 To iMax
            mExcel.CellIndex(miLastLine, 10 + (iUn - 1) * 9) = "'" & O.GetValue("UN" & iUn & ".US.ModelF")
            mExcel.CellIndex(miLastLine, 11 + (iUn - 1) * 9) = O.GetValue("UN" & iUn & ".Airflow")
            mExcel.CellIndex(miLastLine, 15 + (iUn - 1) * 9) = O.GetValue("UN" & iUn & ".NRG.etatot")
            mExcel.CellIndex(miLastLine, 16 + (iUn - 1) * 9) = O.GetValue("UN" & iUn & ".NRG.Pmainse")
            mExcel.CellIndex(miLastLine, 17 + (iUn - 1) * 9) = O.GetValue("UN" & iUn & ".NRG.VVelo")
        Next

        For Each CO As String In O.Mkr.Mtu.GetCollectionIDsEx("CO").ToString.Split(",")
            Dim sClassKz As String = O.GetValue("CO" & CO & ".OUT.ClassKz")
            Select Case sClassKz
                ' Substring(1) drops the leading "C", so "CRT" becomes "RT". Columns 18 and 27 are
                ' the dPERG columns of units 1 and 2. If several of these components exist, the
                ' last one wins.
                Case "CRT", "CPTD", "CPTB", "CPT", "CKV"
                    mExcel.CellIndex(miLastLine, 8) = sClassKz.Substring(1)
                    mExcel.CellIndex(miLastLine, 9) = O.GetValue("CO" & CO & ".OUT.NRG.EtaT")
                    mExcel.CellIndex(miLastLine, 18) = O.GetValue("CO" & CO & ".OUT.dPa1")
                    mExcel.CellIndex(miLastLine, 27) = O.GetValue("CO" & CO & ".OUT.dPa2")
                Case "CFANF", "CFANR"
                    ' The SE.UN value picks the unit block. For example, idUN = 2 writes to
                    ' columns 21, 22 and 23. This is written even when only one unit was selected
                    ' above.
                    Dim idUN As Integer = O.GetValue("CO" & CO & ".SE.UN")
                    mExcel.CellIndex(miLastLine, 14 + (idUN - 1) * 9) = O.GetValue("CO" & CO & ".OUT.SPwr")
                    mExcel.CellIndex(miLastLine, 12 + (idUN - 1) * 9) = O.GetValue("CO" & CO & ".OUT.DpExt")
                    mExcel.CellIndex(miLastLine, 13 + (idUN - 1) * 9) = O.GetValue("CO" & CO & ".OUT.Dpas")
            End Select
        Next

        oArg.Command = "/OK"
        Return "OK"
    End Function


End Class
