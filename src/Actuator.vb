''' <summary>
''' Actuator of a control section. It holds its type, element numbers, terminal-card position,
''' floor, UN and attached I/O components; all start at 0 or empty.
''' </summary>
Public Class Actuator
    Private type As String = String.Empty ' pid thermistor or not-pid or on/off
    Private number As Integer = 0 ' number of element (1/2/3)
    Private number2 As Integer = 0 ' number of element if 2 of 4-way/one modulant of 3-way
    Private positionOnCO As Integer = 0 ' position on terminal card
    Private floor As Integer ' position on terminal card
    Private UN As Integer = 0 'UN number 1-8 or 0 = no UN
    Protected Property listIO As ArrayList = New ArrayList ' list of components for every actuator

    Public Sub New()
    End Sub

    Public Function ActuatorGetType() As String
        Return Me.type
    End Function

    Public Function ActuatorGetNumber() As Integer
        Return Me.number
    End Function

    Public Function ActuatorGetNumber2() As Integer
        Return Me.number2
    End Function

    Public Function ActuatorGetPositionOnCO() As Integer
        Return Me.positionOnCO
    End Function

    Public Function ActuatorGetFloor() As Integer
        Return Me.floor
    End Function

    Public Function ActuatorGetUN() As Integer
        Return Me.UN
    End Function

    ''' <summary>
    ''' Every component gets a "~" in front, so the result starts with "~", as in "~A~B". An empty
    ''' list gives an empty string.
    ''' </summary>
    Public Function ActuatorGetListIO() As String
        Dim str As String = String.Empty

        For i As Integer = 0 To Me.listIO.Count - 1
            str &= "~" & Me.listIO.Item(i)
        Next

        Return str
    End Function

    Public Sub ActuatorSetType(ByVal _value As String)
        Me.type = _value
    End Sub

    Public Sub ActuatorSetNumber(ByVal _value As Integer)
        Me.number = _value
    End Sub

    Public Sub ActuatorSetNumber2(ByVal _value As Integer)
        Me.number2 = _value
    End Sub

    Public Sub ActuatorSetPositionOnCO(ByVal _value As Integer)
        Me.positionOnCO = _value
    End Sub

    Public Sub AddActiveIO(ByVal _component As String)
        Me.listIO.Add(_component) ' index = c + 1
    End Sub

    Public Sub ActuatorSetFloor(ByVal _value As Integer)
        Me.floor = _value
    End Sub

    Public Sub ActuatorSetUN(ByVal _value As Integer)
        Me.UN = _value
    End Sub

End Class
