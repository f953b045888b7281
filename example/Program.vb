' The host example: plays the host's part for SELLENIX and no more. It loads the host data file,
' creates CMain, sets O, calls Startup, runs each command of its command line through Execute
' and prints what came back and what the command set in the host, then calls EndUp.

Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.WriteLine("usage: SellenixHost.exe DATAFILE ""COMMAND ARG1 ARG2..."" ...")
            Return 2
        End If
        Dim oHost As New CAclMkrHelper
        oHost.LoadData(args(0))
        Dim oMacro As New SELLENIX.CMain
        oMacro.O = oHost
        oHost.Macro = oMacro
        oMacro.Startup()
        For Each sLine As String In args.Skip(1)
            Dim aParts() As String = sLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim oArg As New CMacroArgs(aParts.Skip(1).Cast(Of Object).ToArray)
            Dim sRsBefore As String = RecordsetText(oHost)
            oHost.Changed.Clear()
            oHost.CalcFlags.Clear()
            Dim iScripts As Integer = oHost.Scripts.Count
            Dim bFound As Boolean
            Dim oResult As Object = oMacro.Execute(aParts(0), oArg, bFound)
            Console.WriteLine("> " & sLine)
            Console.WriteLine("  result:  " & ShowValue(oHost, oResult))
            Console.WriteLine("  bFound:  " & bFound)
            Console.WriteLine("  Command: " & oArg.Command)
            For Each sKey As String In oHost.Changed
                Console.WriteLine("  set " & sKey & " = " & ShowValue(oHost, oHost.GetValue(sKey)))
            Next
            For Each sFlag As String In oHost.CalcFlags
                Console.WriteLine("  calc flag: " & sFlag)
            Next
            For Each sScript As String In oHost.Scripts.Skip(iScripts)
                Console.WriteLine("  script:  " & sScript.Replace(vbCrLf, " | "))
            Next
            oHost.ShowErrors()
            Dim sRsAfter As String = RecordsetText(oHost)
            If sRsAfter <> sRsBefore Then Console.Write(sRsAfter)
        Next
        oMacro.EndUp()
        Return 0
    End Function

    Private Function ShowValue(ByVal oHost As CAclMkrHelper, ByVal oValue As Object) As String
        If oValue Is Nothing Then Return "(Nothing)"
        If TypeOf oValue Is Array Then Return "{" & String.Join(", ", CType(oValue, Array).Cast(Of Object).Select(Function(v) oHost.ToStr(v))) & "}"
        Return oHost.ToStr(oValue)
    End Function

    ''' <summary>The rows of the recordset that the host hands to the macros, one line each.</summary>
    Private Function RecordsetText(ByVal oHost As CAclMkrHelper) As String
        Dim oTable As DataTable = Nothing
        If Not oHost.Tables.TryGetValue("RECORDSET", oTable) Then Return ""
        Dim oText As New System.Text.StringBuilder
        oText.AppendLine("  recordset: " & String.Join(";", oTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        For Each oRow As DataRow In oTable.Rows
            oText.AppendLine("    " & String.Join(";", oRow.ItemArray.Select(Function(v) oHost.ToStr(v))))
        Next
        Return oText.ToString
    End Function
End Module
