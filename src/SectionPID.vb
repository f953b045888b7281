''' <summary>
''' Holds one PID section: its UN, progressive number, controller type, air direction, floor and
''' controller count, plus an ordered list of Actuator objects. I/O components reach the actuator
''' added most recently, so an actuator must be added before its components.
''' </summary>
Public Class SectionPID
    Private UN As Integer = 1

    Private numberSE As Integer = 0 ' identificativo progressivo delle Section PID in ogni singola UN

    Private typeCO As String = String.Empty ' CO on-off, CO modulant, pid
    Private actuators As ArrayList = New ArrayList ' quali attuatori sono presenti
    Private airDirection As Integer = 1 ' 1 = mand./2 = estr.
    Private floor As Integer = 0 ' da floor transfer
    Private numbsCO As Integer = 1 ' numero dei diversi CO in ogni SE

    Public Sub New()
    End Sub

    Public Sub AddActuator(ByVal _actuator As Actuator)

        Me.actuators.Add(_actuator)

    End Sub

    Public Sub AddActiveIO(ByVal _value As String)

        ' If no actuator has been added yet, the component is dropped without error.
        If Me.actuators.Count < 1 Then
            Exit Sub
        End If

        Dim a As Actuator

        ' Only the last actuator receives the component, so adding another actuator redirects all
        ' later calls to it.
        a = CType(Me.actuators.Item(Me.actuators.Count - 1), Actuator)
        a.AddActiveIO(_value)

    End Sub

    ''' <summary>
    ''' A fresh list replaces the old one, so a list obtained earlier from GetActuators still holds
    ''' the removed actuators.
    ''' </summary>
    Public Sub RemoveAllActuators()

        Me.actuators = New ArrayList

    End Sub

    Public Sub RemoveActuatorAt(ByVal _posInArray As Integer)

        Me.actuators.RemoveAt(_posInArray)

    End Sub

    Public Sub RemoveActuator(ByVal _type As String)

        ' Walking backwards keeps the indexes still to visit valid after RemoveAt, so every
        ' actuator of that type is removed, not just the first.
        For i As Integer = Me.actuators.Count - 1 To 0 Step -1
            Dim att As Actuator = CType(Me.actuators.Item(i), Actuator)
            If att.ActuatorGetType() = _type Then
                Me.actuators.RemoveAt(i)
            End If
        Next

    End Sub

    Public Function GetUN() As Integer
        Return Me.UN
    End Function


    Public Function GetNumberSE() As Integer
        Return Me.numberSE
    End Function

    Public Function GetTypeCO() As String
        Return Me.typeCO
    End Function

    Public Function GetAirDirection() As Integer
        Return Me.airDirection
    End Function

    ''' <summary>
    ''' The section's own list is returned, not a copy, so any change the caller makes to it changes
    ''' the section.
    ''' </summary>
    Public Function GetActuators() As ArrayList
        Return Me.actuators
    End Function

    Public Function GetFloor() As Integer
        Return Me.floor
    End Function

    Public Function GetNumbsCO() As Integer
        Return Me.numbsCO
    End Function


    Public Sub SetUN(ByVal _value As Integer)
        Me.UN = _value
    End Sub

    Public Sub SetNumberSE(ByVal _value As Integer)
        Me.numberSE = _value
    End Sub

    Public Sub SetTypeCO(ByVal _value As String)
        Me.typeCO = _value
    End Sub

    Public Sub SetAirDirection(ByVal _value As Integer)
        Me.airDirection = _value
    End Sub

    Public Sub SetFloor(ByVal _value As Integer)
        Me.floor = _value
    End Sub

    Public Sub SetNumbsCO(ByVal _value As Integer)
        Me.numbsCO = _value
    End Sub

End Class
