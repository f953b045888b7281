' Stand-in for the DrakeUI.Framework user-interface library, which can't be had here. StringEx
' holds the string helpers that SELLENIX calls as shared functions; StringExtensions gives the
' ones that it calls on a String. StringEx is a class, so importing the namespace doesn't put
' its Split before Visual Basic's own.
Imports System.Runtime.CompilerServices

Namespace DrakeUI.Framework
    Public NotInheritable Class StringEx
        ''' <summary>The parts of the text between the separators; empty parts are kept unless bRemoveEmpty.</summary>
        Public Shared Function Split(ByVal sText As String, ByVal sSeparator As String, Optional ByVal bRemoveEmpty As Boolean = False) As String()
            If sText Is Nothing Then sText = ""
            Return sText.Split(New String() {sSeparator}, If(bRemoveEmpty, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None))
        End Function

        ''' <summary>Part iIndex (from 0) of the text between the separators, "" past the last part.</summary>
        Public Shared Function SplitIndex(ByVal sText As String, ByVal sSeparator As String, ByVal iIndex As Integer, Optional ByVal bRemoveEmpty As Boolean = False) As String
            Dim aParts() As String = Split(sText, sSeparator, bRemoveEmpty)
            If iIndex < 0 OrElse iIndex >= aParts.Length Then Return ""
            Return aParts(iIndex)
        End Function

        ''' <summary>The text before the last separator, or the whole text when there is none.</summary>
        Public Shared Function SplitBeforeLast(ByVal sText As String, ByVal sSeparator As String) As String
            If sText Is Nothing Then Return ""
            Dim iPos As Integer = sText.LastIndexOf(sSeparator, StringComparison.Ordinal)
            If iPos < 0 Then Return sText
            Return sText.Substring(0, iPos)
        End Function

        ''' <summary>The last iLength characters (the whole text when shorter).</summary>
        Public Shared Function Right(ByVal sText As String, ByVal iLength As Integer) As String
            If sText Is Nothing Then Return ""
            If iLength >= sText.Length Then Return sText
            Return sText.Substring(sText.Length - iLength)
        End Function

        ''' <summary>The text without its first iLength characters.</summary>
        Public Shared Function RemoveLeft(ByVal sText As String, ByVal iLength As Integer) As String
            If sText Is Nothing OrElse iLength >= sText.Length Then Return ""
            Return sText.Substring(iLength)
        End Function

        ''' <summary>The text without its last iLength characters.</summary>
        Public Shared Function RemoveRight(ByVal sText As String, ByVal iLength As Integer) As String
            If sText Is Nothing OrElse iLength >= sText.Length Then Return ""
            Return sText.Substring(0, sText.Length - iLength)
        End Function
    End Class

    Public Module StringExtensions
        <Extension>
        Public Function Right(ByVal sText As String, ByVal iLength As Integer) As String
            Return StringEx.Right(sText, iLength)
        End Function

        <Extension>
        Public Function RemoveLeft(ByVal sText As String, ByVal iLength As Integer) As String
            Return StringEx.RemoveLeft(sText, iLength)
        End Function

        <Extension>
        Public Function RemoveRight(ByVal sText As String, ByVal iLength As Integer) As String
            Return StringEx.RemoveRight(sText, iLength)
        End Function
    End Module
End Namespace
