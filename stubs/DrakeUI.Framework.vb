' Stand-in for the DrakeUI.Framework user-interface library, which can't be had here. StringEx
' holds the string helpers that SELLENIX calls as shared functions; StringExtensions gives the
' ones that it calls on a String. StringEx is a class, so importing the namespace doesn't put
' its Split before Visual Basic's own. The controls that formReg uses derive from the standard
' Windows Forms ones, with just the properties that it sets; their colours become the base
' control's colours, the symbol numbers are kept and not drawn.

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

    Public Enum UIStyle
        Custom
        Blue
    End Enum

    ''' <summary>A flat button; FillColor is its back colour. Its Click, also from PerformClick, carries MouseEventArgs.</summary>
    Public Class DrakeUIButtonIcon
        Inherits Button
        Public Sub New()
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderSize = 0
            TextImageRelation = TextImageRelation.ImageBeforeText
        End Sub
        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(If(TypeOf e Is MouseEventArgs, e, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        End Sub
        Public Property FillColor As Color
            Get
                Return BackColor
            End Get
            Set(value As Color)
                BackColor = value
            End Set
        End Property
        Public Property FillDisableColor As Color
        Public Property FillHoverColor As Color
        Public Property FillPressColor As Color
        Public Property FillSelectedColor As Color
        Public Property ForeDisableColor As Color
        Public Property ForeHoverColor As Color
        Public Property ForePressColor As Color
        Public Property ForeSelectedColor As Color
        Public Property RectColor As Color
        Public Property RectDisableColor As Color
        Public Property RectHoverColor As Color
        Public Property RectPressColor As Color
        Public Property RectSelectedColor As Color
        Public Property TipsColor As Color
        Public Property TipsFont As Font
        Public Property TagString As String = ""
        Public Property CircleRectWidth As Integer
        Public Property ImageInterval As Integer
        Public Property IsCircle As Boolean
        Public Property Radius As Integer
        Public Property Style As UIStyle
        Public Property Symbol As Integer
        Public Property SymbolSize As Integer
    End Class

    Public Class DrakeUILabel
        Inherits Label
        Public Property Style As UIStyle
        Public Property StyleCustomMode As Boolean
    End Class

    Public Class DrakeUISymbolLabel
        Inherits Label
        Public Property Style As UIStyle
        Public Property Symbol As Integer
        Public Property SymbolColor As Color
        Public Property SymbolSize As Integer
    End Class

    ''' <summary>A round mark; FillColor is its back colour.</summary>
    Public Class DrakeUIAvatar
        Inherits Label
        Public Property FillColor As Color
            Get
                Return BackColor
            End Get
            Set(value As Color)
                BackColor = value
            End Set
        End Property
        Public Property Style As UIStyle
        Public Property Symbol As Integer
        Public Property SymbolSize As Integer
    End Class

    ''' <summary>A line drawn by its background.</summary>
    Public Class DrakeWidth_W
        Inherits Panel
    End Class

    Public Class DrakeUILoadingBar
        Inherits Label
        Public Property Style As UIStyle
    End Class

    ''' <summary>A text box for a number; IntValue and DoubleValue read and write its text.</summary>
    Public Class DrakeUITextBox
        Inherits TextBox
        Public Enum UIEditType
            [String]
            [Integer]
            [Double]
        End Enum
        Public Property Type As UIEditType
        Public Property DecLength As Integer
        Public Property EnterAsTab As Boolean
        Public Property HasMinimum As Boolean
        Public Property Maximum As Double
        Public Property Minimum As Double
        Public Property FillColor As Color
        Public Property RectColor As Color
        Public Property RectDisableColor As Color
        Public Property Style As UIStyle
        Public Property TextAlignment As ContentAlignment
        Public Property IntValue As Integer
            Get
                Return CInt(Val(Text))
            End Get
            Set(value As Integer)
                Text = value.ToString()
            End Set
        End Property
        Public Property DoubleValue As Double
            Get
                Return Val(Text)
            End Get
            Set(value As Double)
                Text = value.ToString(Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property
    End Class
End Namespace
