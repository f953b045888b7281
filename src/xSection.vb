''' <summary>
''' Stores one section's dimensions, flags and battery data, together with a list of components,
''' each a two-string array of name and quantity. Add appends entries, and the lookup methods either
''' scan the list by name or read it by index. The constructor gives every field a zero, empty or
''' False default except direction, which starts at 1. A new instance therefore accepts Add calls at
''' once, with no further setup.
''' </summary>
Public Class xSection
    '***************************************************************************************************************
    '!!! QUESTA CLASSE NON CONTROLLA IN NESSUN MODO GLI ERRORI !!!
    '!!! OCCORRE SEMPRE UN TEST PREVENTIVO SULLE CONDIZIONI !!!
    '***************************************************************************************************************

    'QUESTA CLASSE MEMORIZZA LE CARATTERISTICHE DI UNA SEZIONE

    Private _UN As Integer
    Private _name As String
    Private _numberSection As Integer
    Private _length As Double   'IN METRI
    Private _width As Double    'IN METRI
    Private _height As Double    'IN METRI
    ''' <summary>
    ''' Items are the String() arrays passed to Add. The name-based lookups cast each item to
    ''' String(), so putting anything else into the list through the components property makes them
    ''' throw InvalidCastException.
    ''' </summary>
    Private _components As ArrayList 'ARRAY MONODIMENSIONALE CHE CONTIENE GLI ELEMENTI E LE QUANTITA'
    Private _firstSE As Boolean
    Private _lastSE As Boolean
    Private _batteryType As String
    Private _preBattery As Boolean
    Private _postBattery As Boolean
    Private _promBattery As Boolean
    Private _numberBatteryInOrder As Integer
    Private _predForSatProbe As Boolean
    Private _predForFreezeProbe As Boolean
    Private _numberOfCEE As Integer
    Private _ElectricalPanel As Boolean
    Private _antiFreezeRecBa As Boolean
    Private _direction As Integer       '+1 RISPETTO A ULTIMA SE, -1 VERSO ULTIMA SE
    Private _initialPos As String       'FRONTALE,POSTERIORE,SOPRA,SOTTO

    Public Property UN() As Integer
        Get
            Return Me._UN
        End Get
        Set(ByVal value As Integer)
            Me._UN = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property

    Public Property numberSection() As Integer
        Get
            Return Me._numberSection
        End Get
        Set(ByVal value As Integer)
            Me._numberSection = value
        End Set
    End Property

    Public Property length() As Double
        Get
            Return Me._length
        End Get
        Set(ByVal value As Double)
            Me._length = value
        End Set
    End Property

    Public Property width() As Double
        Get
            Return Me._width
        End Get
        Set(ByVal value As Double)
            Me._width = value
        End Set
    End Property

    Public Property height() As Double
        Get
            Return Me._height
        End Get
        Set(ByVal value As Double)
            Me._height = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to Nothing makes Add, Count, ComponentAt and the name lookups throw
    ''' NullReferenceException. NumberOfComponentAt instead returns -1.
    ''' </summary>
    Public Property components() As ArrayList
        Get
            Return Me._components
        End Get
        Set(ByVal value As ArrayList)
            Me._components = value
        End Set
    End Property

    Public Property firstSE() As Boolean
        Get
            Return Me._firstSE
        End Get
        Set(ByVal value As Boolean)
            Me._firstSE = value
        End Set
    End Property

    Public Property lastSE() As Boolean
        Get
            Return Me._lastSE
        End Get
        Set(ByVal value As Boolean)
            Me._lastSE = value
        End Set
    End Property

    Public Property batteryType() As String
        Get
            Return Me._batteryType
        End Get
        Set(ByVal value As String)
            Me._batteryType = value
        End Set
    End Property

    Public Property preBattery() As Boolean
        Get
            Return Me._preBattery
        End Get
        Set(ByVal value As Boolean)
            Me._preBattery = value
        End Set
    End Property

    Public Property postBattery() As Boolean
        Get
            Return Me._postBattery
        End Get
        Set(ByVal value As Boolean)
            Me._postBattery = value
        End Set
    End Property

    Public Property promBattery() As Boolean
        Get
            Return Me._promBattery
        End Get
        Set(ByVal value As Boolean)
            Me._promBattery = value
        End Set
    End Property

    Public Property numberBatteryInOrder() As Integer
        Get
            Return Me._numberBatteryInOrder
        End Get
        Set(ByVal value As Integer)
            Me._numberBatteryInOrder = value
        End Set
    End Property

    Public Property predForSatProbe() As Boolean
        Get
            Return Me._predForSatProbe
        End Get
        Set(ByVal value As Boolean)
            Me._predForSatProbe = value
        End Set
    End Property

    Public Property predForFreezeProbe() As Boolean
        Get
            Return Me._predForFreezeProbe
        End Get
        Set(ByVal value As Boolean)
            Me._predForFreezeProbe = value
        End Set
    End Property

    Public Property numberOfCEE() As Integer
        Get
            Return Me._numberOfCEE
        End Get
        Set(ByVal value As Integer)
            Me._numberOfCEE = value
        End Set
    End Property

    Public Property ElectricalPanel() As Boolean
        Get
            Return Me._ElectricalPanel
        End Get
        Set(ByVal value As Boolean)
            Me._ElectricalPanel = value
        End Set
    End Property

    Public Property antiFreezeRecBa() As Boolean
        Get
            Return Me._antiFreezeRecBa
        End Get
        Set(ByVal value As Boolean)
            Me._antiFreezeRecBa = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any integer; the values +1 and -1 are the ones described on the field.
    ''' </summary>
    Public Property direction() As Integer
        Get
            Return Me._direction
        End Get
        Set(ByVal value As Integer)
            Me._direction = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any string, including ones outside the four listed on the field.
    ''' </summary>
    Public Property initialPos() As String
        Get
            Return Me._initialPos
        End Get
        Set(ByVal value As String)
            Me._initialPos = value
        End Set
    End Property


    Public Sub New()
        '********************************************************
        'INIZIALIZZA LA CLASSE
        '********************************************************

        Me.UN = 0
        Me.name = String.Empty
        Me.numberSection = 0
        Me.length = 0.0
        Me.width = 0.0
        Me.height = 0.0
        ' Each instance gets its own new ArrayList, so sections share a component list only if one
        ' is assigned through the property.
        Me.components = New ArrayList
        Me.firstSE = False
        Me.lastSE = False
        Me.batteryType = String.Empty
        Me.preBattery = False
        Me.postBattery = False
        Me.promBattery = False
        Me.numberBatteryInOrder = 0
        Me.predForSatProbe = False
        Me.predForFreezeProbe = False
        Me.numberOfCEE = 0
        Me.ElectricalPanel = False
        Me.antiFreezeRecBa = False
        ' This is the only field with a non-zero default.
        Me.direction = 1
        Me.initialPos = String.Empty
    End Sub

    ''' <summary>
    ''' The array reference itself is stored, so later changes to the caller's array show up in the
    ''' list. Nothing checks the array's length, and entries with an existing name are appended
    ''' alongside, not merged.
    ''' </summary>
    Public Sub Add(ByVal _elemento() As String)
        '********************************************************
        'AGGIUNGE UN ELEMENTO ALL'ARRAY COMPONENTS
        'UN ELEMENTO E' FORMATO DA UN ARRAY MONO CON COSI FATTI VALORI
        '_elemento(0)="NOME DEL COMPONENTE"
        '_elemento(1)="QUANTITA' DEL COMPONENTE"
        '********************************************************
        Me.components.Add(_elemento)
    End Sub

    Public Function Contains(ByVal _elemento As String) As Boolean
        '********************************************************
        'VERIFICA LA PRESENZA DI UN ELEMENTO DI COMPONENTS E RITORNA UN BOOLEANO
        'UN ELEMENTO E' FORMATO DA UN ARRAY MONO CON COSI FATTI VALORI
        '_elemento(0)="NOME DEL COMPONENTE"
        '_elemento(1)="QUANTITA' DEL COMPONENTE"
        '********************************************************
        Dim blnRet As Boolean = False
        ' Returns on the first entry whose name matches. An entry array with no elements throws
        ' IndexOutOfRangeException here.
        For Each elem() As String In Me.components
            If elem(0) = _elemento Then
                blnRet = True
                Return blnRet
            End If
        Next
        Return blnRet
    End Function

    Public Function HowMuchElement(ByVal _elemento As String) As Integer
        '********************************************************
        'CONTA GLI ELEMENTI DI COMPONENTS CON IL NOME SPECIFICATO
        'UN ELEMENTO E' FORMATO DA UN ARRAY MONO CON COSI FATTI VALORI
        '_elemento(0)="NOME DEL COMPONENTE"
        '_elemento(1)="QUANTITA' DEL COMPONENTE"
        '********************************************************
        Dim intRet As Integer = 0
        ' Counts entries, not quantities. Example: entries ("X","3") and ("X","5") give 2, not 8.
        For Each elem() As String In Me.components
            If elem(0) = _elemento Then
                intRet += 1
            End If
        Next
        Return intRet
    End Function

    ''' <summary>
    ''' Counts entries in the list, with no regard to their quantity strings.
    ''' </summary>
    Public Function Count() As Integer
        '********************************************************
        'RITORNA IL NUMERO DI ELEMENTI ATTUALMENTE PRESENTI NELL'ARRAY
        'COMPONENTS
        '********************************************************
        Return Me.components.Count
    End Function

    Public Function ComponentAt(ByVal _indice As Integer) As String
        '********************************************************
        'RITORNA IL NOME DEL COMPONENTE ALL'INDICE SPECIFICATO
        '********************************************************
        Dim strRet As String = String.Empty
        ' An index outside the list throws ArgumentOutOfRangeException from the ArrayList, and it
        ' is not caught here.
        Dim arrElemento() As String = CType(Me.components(_indice), String())
        strRet = arrElemento(0)
        Return strRet
    End Function

    Public Function NumberOfComponentAt(ByVal _indice As Integer) As Integer
        '********************************************************
        'RITORNA IL NUMERO DI COMPONENTI ALL'INDICE SPECIFICATO
        '********************************************************
        Dim noaRet As Integer = -1
        ' -1 is the failure value. A bad index, a missing second element or a quantity that CInt
        ' cannot convert all end up in the empty Catch.
        Try
            Dim arrElemento() As String = CType(Me.components(_indice), String())
            ' CInt converts the quantity text using the current culture and rounds it, so "3"
            ' gives 3.
            noaRet = CInt(arrElemento(1))
        Catch ex As Exception

        End Try
        Return noaRet
    End Function

    Public Function NumberOfComponentOf(ByVal _nameOfComponent As String) As Integer
        '********************************************************
        'RITORNA IL NUMERO DI COMPONENTI DEL COMPONENTE SPECIFICATO
        '********************************************************
        Dim noaRet As Integer = -1
        ' Returns -1 when no entry has this name. Only the first match's quantity is returned, so
        ' later entries with the same name are ignored. Unlike NumberOfComponentAt, a quantity
        ' that CInt cannot convert throws here.
        For Each elem() As String In Me.components
            If elem(0) = _nameOfComponent Then
                noaRet = CInt(elem(1))
                Return noaRet
            End If
        Next
        Return noaRet
    End Function

    Public Function GetRif() As String
        '********************************************************
        'RESTITUISCE IL RIFERIMENTO DELLA SEZIONE (SE + NUMERO)
        '********************************************************
        Dim strRet As String = String.Empty
        ' The number is appended as text: numberSection 3 gives "SE3", and the default 0 gives
        ' "SE0".
        strRet = "SE" & Me.numberSection
        Return strRet
    End Function

    ''' <summary>
    ''' Has the same effect as setting batteryType directly.
    ''' </summary>
    Public Sub SetBatteryType(ByVal _string As String)
        Me.batteryType = _string
    End Sub

End Class
