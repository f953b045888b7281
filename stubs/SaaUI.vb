' Stand-in for the SaaUI user-interface library, which can't be had here: the glowing frame and the
' toggle switch that formReg uses, derived from the standard Windows Forms controls, with just the
' properties that it sets. The toggle is a check box shown as a button; its Colors give the back
' colour for on and off; the shape settings (Flat, iOS, Skewed) are kept and not drawn.
Namespace SaaUI
    Public Enum ToggleStyle
        Flat
        iOS
        Skewed
    End Enum
    Public Enum ToggleFlatHeadColorType
        [Default]
        Custom
    End Enum
    Public Enum ToggleRadius
        Radius
        Ellipse
    End Enum
    Public Enum CheckBoxMouseClick
        MouseDown
        MouseUp
    End Enum

    ''' <summary>A frame drawn in Color around its area.</summary>
    Public Class SaaGlowing
        Inherits Control
        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub
        Public Property Color As Color = Color.Red
        Public Property ForceTransparence As Boolean
        Public Property GrowingSpeed As Integer
        Public Property [Stop] As Boolean
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using p As New Pen(Color, 3)
                e.Graphics.DrawRectangle(p, 1, 1, Width - 3, Height - 3)
            End Using
        End Sub
    End Class

    Public Class SaaToggle
        Inherits CheckBox
        Public Event CheckChanged As EventHandler
        Public Sub New()
            Appearance = Appearance.Button
            MyBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        End Sub
        Public Property Colors As New Properties.SaaToggleColors
        Public Shadows Property FlatStyle As Properties.Flat
        Public Property iOSStyle As Properties.iOS
        Public Property SkewedStyle As Properties.Skewed
        Public Property ToggleStyle As ToggleStyle
        Public Property MouseClicks As CheckBoxMouseClick
        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            MyBase.OnCheckedChanged(e)
            BackColor = If(Checked, Colors.OnBackColor, Colors.OffBackColor)
            RaiseEvent CheckChanged(Me, e)
        End Sub
    End Class
End Namespace

Namespace SaaUI.Properties
    Public Class SaaToggleColors
        Public Property OffBackColor As Color = Color.LightGray
        Public Property OffForeColor As Color
        Public Property OffHeadColor As Color
        Public Property OnBackColor As Color = Color.LightGreen
        Public Property OnForeColor As Color
        Public Property OnHeadColor As Color
    End Class
    Public Class Radius
    End Class
    Public Class Flat
        Public Property Border As Integer
        Public Property HeadColorType As ToggleFlatHeadColorType
        Public Property HeadOffSize As Size
        Public Property HeadRadius As Radius
        Public Property OffHeadOffset As Point
        Public Property Offset As Point
        Public Property OffSize As Size
        Public Property OnHeadOffset As Point
        Public Property Radius As Radius
        Public Property RadiusStyle As ToggleRadius
        Public Property Speed As Integer
    End Class
    Public Class iOS
        Public Property HeadOffSize As Size
        Public Property HeadRadius As Radius
        Public Property OffHeadOffset As Point
        Public Property Offset As Point
        Public Property OffSize As Size
        Public Property OnHeadOffset As Point
        Public Property Radius As Radius
        Public Property RadiusStyle As ToggleRadius
        Public Property Speed As Integer
    End Class
    Public Class ToggleSkewedCoordinates
        Public Property BottomLeft As Point
        Public Property BottomRight As Point
        Public Property TopLeft As Point
        Public Property TopRight As Point
    End Class
    Public Class Skewed
        Public Property Coordinates As ToggleSkewedCoordinates
        Public Property OffFont As Font
        Public Property OffSet As Point
        Public Property OffText As String
        Public Property OnFont As Font
        Public Property OnText As String
        Public Property SizeOffSet As Size
        Public Property Speed As Integer
    End Class
End Namespace
