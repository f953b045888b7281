''' <summary>Plays the host's part for a test: loads a data file, creates CMain, sets O and calls Startup.</summary>
Friend Class HostRun
    Public ReadOnly Host As New CAclMkrHelper
    Public ReadOnly Macro As New SELLENIX.CMain
    Public LastArg As CMacroArgs
    Public LastFound As Boolean

    Public Sub New(Optional ByVal sData As String = "host.txt")
        Host.LoadData(DataPath(sData))
        Macro.O = Host
        Host.Macro = Macro
        Macro.Startup()
    End Sub

    Public Shared Function DataPath(ByVal sName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    ''' <summary>Runs a command as the host does and gives its result; LastArg and LastFound keep the rest.</summary>
    Public Function Run(ByVal sCommand As String, ByVal ParamArray aArgs() As Object) As Object
        LastArg = New CMacroArgs(aArgs)
        Return Macro.Execute(sCommand, LastArg, LastFound)
    End Function

    ''' <summary>The X_Flag of each row of the host's selection list, in its stored order.</summary>
    Public Function Flags() As Integer()
        Return Host.Table("RECORDSET").Rows.Cast(Of DataRow).Select(Function(r) CInt(r("X_Flag"))).ToArray
    End Function
End Class
