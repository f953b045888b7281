' Stand-in for the MagicUI user-interface library (MagicUI.MagicControl), which can't be had here: the
' radio button and the combo box that formReg uses, built on the standard Windows Forms controls, with
' just the properties and events that it uses.
Namespace MagicUI.MagicControl
    ''' <summary>A radio button whose text takes CheckedColor when checked, UnCheckedColor when not.</summary>
    Public Class MagicRadioButton
        Inherits RadioButton
        Public Property CheckedColor As Color = Color.MediumSlateBlue
        Public Property UnCheckedColor As Color = Color.Gray
        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            MyBase.OnCheckedChanged(e)
            Invalidate()
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim iSize As Integer = Math.Min(14, Height - 2)
            Dim iTop As Integer = (Height - iSize) \ 2
            Using b As New SolidBrush(BackColor)
                e.Graphics.FillRectangle(b, 0, 0, iSize + 4, Height)
            End Using
            Using p As New Pen(If(Checked, CheckedColor, UnCheckedColor), 2)
                e.Graphics.DrawEllipse(p, 1, iTop, iSize, iSize)
            End Using
            If Checked Then
                Using b As New SolidBrush(CheckedColor)
                    e.Graphics.FillEllipse(b, 4, iTop + 3, iSize - 6, iSize - 6)
                End Using
            End If
        End Sub
    End Class

    ''' <summary>A combo box in a frame; Texts is the text it shows, OnSelectedIndexChanged tells a new choice.</summary>
    Public Class MagicComboBox
        Inherits UserControl
        Private ReadOnly cmbList As New ComboBox
        Private bSetting As Boolean
        Public Event OnSelectedIndexChanged As EventHandler
        Public Sub New()
            cmbList.Dock = DockStyle.Fill
            cmbList.FlatStyle = FlatStyle.Flat
            Controls.Add(cmbList)
            AddHandler cmbList.SelectedIndexChanged, Sub(s, e) If Not bSetting Then RaiseEvent OnSelectedIndexChanged(Me, e)
        End Sub
        Public Property BorderColor As Color
        Public Property BorderSize As Integer
        Public Property IconColor As Color
        Public Property ListBackColor As Color
            Get
                Return cmbList.BackColor
            End Get
            Set(value As Color)
                cmbList.BackColor = value
            End Set
        End Property
        Public Property ListTextColor As Color
            Get
                Return cmbList.ForeColor
            End Get
            Set(value As Color)
                cmbList.ForeColor = value
            End Set
        End Property
        Public Property DropDownStyle As ComboBoxStyle
            Get
                Return cmbList.DropDownStyle
            End Get
            Set(value As ComboBoxStyle)
                cmbList.DropDownStyle = value
            End Set
        End Property
        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return cmbList.Items
            End Get
        End Property
        Public ReadOnly Property SelectedItem As Object
            Get
                Return cmbList.SelectedItem
            End Get
        End Property
        ''' <summary>Shows the item of this text, without telling it as a new choice.</summary>
        Public Property Texts As String
            Get
                Return cmbList.Text
            End Get
            Set(value As String)
                bSetting = True
                cmbList.SelectedIndex = cmbList.Items.IndexOf(value)
                bSetting = False
            End Set
        End Property
    End Class
End Namespace
