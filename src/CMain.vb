Imports System.ComponentModel.Design
Imports System.Net.Mail
Imports airCalcMacroWrapper

Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Runtime
Imports System.Data.DataTable
Imports System.Data.DataView

Public Class CMain
#Region " enumerations used in macro commands "


#End Region

#Region " common variables used in the macro "
    Private _MacroWrapper As CAclMkrHelper
    Public Property O() As CAclMkrHelper
        Get
            Return _MacroWrapper
        End Get
        Set(ByVal value As CAclMkrHelper)
            _MacroWrapper = value
        End Set
    End Property
    Private ReadOnly Property Mtu
        Get
            Return _MacroWrapper.Mkr.Mtu
        End Get
    End Property
    Private ReadOnly Property Mkr
        Get
            Return _MacroWrapper.Mkr.Mkr
        End Get
    End Property
    Private ReadOnly Property Hlp
        Get
            Return _MacroWrapper.Hlp
        End Get
    End Property
#End Region


    'Command management improvment [2011-11-21]
    Dim moCommon As New CCOMMON
    Dim moEXX As New CEXTENSIONS
    Dim moStatistic As New CStatistics
    Dim moProduction As New CProduction
    Dim moPrio As New CPrioritySelect

#Region " macro main functions "
    ''' <summary>
    ''' O must be set first, because the handlers get the wrapper only here and a later change to O
    ''' does not reach them.
    ''' </summary>
    Public Function Startup() As Boolean
        'Command management improvment [2011-11-21]
        moCommon.MacroWrapper = _MacroWrapper
        moEXX.MacroWrapper = _MacroWrapper
        moStatistic.MacroWrapper = _MacroWrapper
        moProduction.MacroWrapper = _MacroWrapper
        moPrio.MacroWrapper = _MacroWrapper
        Singleton.GetInstance.Startup(_MacroWrapper)

        Return True
    End Function

    Public Sub EndUp()
    End Sub
    ''' <summary>
    ''' macro execution method called by ACL. Used to route macro commands to
    ''' appropriate functions
    ''' </summary>
    ''' <param name="sCommand">macro command to be executed</param>
    ''' <param name="oArg">single command argument, normally a string</param>
    ''' <param name="bFound">set to True if the command is supported by this macro, False otherwise</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Important: for a unknown reason, this method has to declared as public AND have exactly
    ''' this argument lists to be able to detect and call it from ACL. Do not modify its declaration!
    ''' </remarks>
    Public Function Execute(ByVal sCommand As String, ByVal oArg As Object, ByRef bFound As Boolean) As Object

        'Command management improvment [2011-11-21]
        Dim ret_value As Object = VariantType.Empty
        ' bFound stays True for every outcome except a MissingMemberException, so a failing
        ' handler still counts as a supported command.
        bFound = True
        Try
            ' The prefix picks the handler and is stripped before the call, e.g. "STAT_Load" calls
            ' Load on moStatistic. "PRIO_" does not start with "P_", so the order of these checks
            ' does not matter.
            If (sCommand.StartsWith("P_")) Then
                ret_value = CallByName(moProduction, sCommand.Substring(2), CallType.Method, oArg)
            ElseIf (sCommand.StartsWith("STAT_")) Then
                ret_value = CallByName(moStatistic, sCommand.Substring(5), CallType.Method, oArg)
            ElseIf (sCommand.StartsWith("E_")) Then
                ret_value = CallByName(moEXX, sCommand.Substring(2), CallType.Method, oArg)
            ElseIf (sCommand.StartsWith("PRIO_")) Then
                ret_value = CallByName(moPrio, sCommand.Substring(5), CallType.Method, oArg)
            Else
                ' Names with none of the prefixes go unchanged to the common handler.
                ret_value = CallByName(moCommon, sCommand, CallType.Method, oArg)
            End If

        Catch ex As System.MissingMemberException
            ' This includes a MissingMemberException thrown inside a handler, not only an unknown
            ' name.
            bFound = False
        Catch ex As System.Exception
            ' Other errors are shown rather than rethrown, and the caller gets the initial
            ' ret_value.
            MsgBox("Error on execute macro: " & sCommand)
            MsgBox(ex.ToString)
        End Try
        Return ret_value
    End Function

#End Region

End Class
