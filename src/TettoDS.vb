Public Class TettoDS
    Friend Property MacroWrapper As airCalcMacroWrapper.CAclMkrHelper
    Private ReadOnly Property O As airCalcMacroWrapper.CAclMkrHelper
        Get
            Return MacroWrapper
        End Get
    End Property

    Public Property materialeTetto() As Integer
    Public Property PPGG() As String
    Public Property pezzi As Dictionary(Of String, Sezione)

    Public Sub New()
        materialeTetto = Nothing
        PPGG = ""
        pezzi = New Dictionary(Of String, Sezione)
    End Sub

    Public Sub New(_materialeTetto As Integer, _PPGG As String)
        'definizione della dimensione degli spioventi1, spioventi2, displuvio
        Dim dimSpiov1 As String = O.GetValue("DS.OUT.ROP.edge1")
        Dim dimSpiov2 As String = O.GetValue("DS.OUT.ROP.edge2")
        Dim dimBase As String = O.GetValue("DS.OUT.ROP.edge3")
        Dim dimDispluvio As String = O.GetValue("DS.OUT.ROP.edge4")

        'ancora tetto
        Dim materialeTetto_sover As String = O.GetValue("DS.OUT.ROP.sover")

        'copertura tetto
        Dim materialeTetto_xroof As String = O.GetValue("DS.OUT.ROP.sover")

        materialeTetto = _materialeTetto
        PPGG = _PPGG
    End Sub
    ''' <summary>
    ''' Reads one instruction per line, with fields separated by "§". Field 0 is the instruction
    ''' kind.
    ''' </summary>
    Public Sub New(_istuzioni As String)
        Dim istruzione As String = String.Empty
        Dim parametri_istruzione() As String = Nothing
        Dim nuovaSezione As Sezione = Nothing

        Dim altre_istruzoni As New ArrayList
        Try


            'istuzione formata da: 
            'Vano/Tipo elemento/codice cervici/Automatico-Manule-MemoProfili/tipo vano/opzioni
            For Each _istr As String In _istuzioni.Split(vbCrLf)
                ' Split(vbCrLf) passes only the carriage return as the separator. Every line after
                ' the first therefore starts with a line feed, which is removed here.
                _istr = _istr.Replace(vbLf, "")
                parametri_istruzione = _istr.Split("§")
                istruzione = parametri_istruzione(0)

                Select Case istruzione
                    Case "GD"
                        ' Field 2 is converted to Integer, so a non-numeric value throws.
                        materialeTetto = parametri_istruzione(2)
                    Case "DS"
                        ' DS lines not marked HIDDEN need at least 12 fields, because index 11 is
                        ' read.
                        If parametri_istruzione(4) = "HIDDEN" Then
                            Continue For
                        End If
                        ' Fields 8, 7 and 6 go in before fields 4 and 5, so keep this order when
                        ' changing the Sezione parameters.
                        nuovaSezione = New Sezione(parametri_istruzione(1), parametri_istruzione(2), parametri_istruzione(3), parametri_istruzione(8), parametri_istruzione(7), parametri_istruzione(6), parametri_istruzione(4), parametri_istruzione(5), parametri_istruzione(9), parametri_istruzione(10), parametri_istruzione(11))
                    ' VT and OP lines are kept for a second pass. This way they run after every GD
                    ' and DS line, wherever they appear in the text.
                    Case "VT", "OP"
                        altre_istruzoni.Add(_istr)
                    Case Else
                        'altre istruzioni da parsare.(operazioni varie come profili pezzi)
                End Select
            Next

            ''ALTRE ISTRUZIONI
            For Each altraIstruzione As String In altre_istruzoni
                parametri_istruzione = altraIstruzione.Split("§")
                istruzione = parametri_istruzione(0)

                Select Case istruzione
                    Case "VT"
                        addVano(parametri_istruzione(1), parametri_istruzione(2))
                    Case "OP"
                        ' OP lines need at least five fields.
                        addOP(parametri_istruzione(1), parametri_istruzione(2), parametri_istruzione(3), parametri_istruzione(4))
                    Case Else
                        'altre istruzioni da parsare.(operazioni varie come profili pezzi)
                End Select
            Next

        Catch ex As Exception
            ' Any error stops both passes. Values already assigned are kept.
            MsgBox(ex.Message)
        End Try

    End Sub

    Function SezConut() As Integer

    End Function

    ''' <summary>
    ''' Aggiunge un L ad una sezione
    ''' </summary>
    ''' <param name="_idSez">sezione</param>
    ''' <param name="_vano">vano L da aggiungere</param>
    Sub addVano(_idSez As Integer, _vano As String)
        If _idSez > 0 Then
        End If
    End Sub

    ''' <summary>
    ''' aggiunge un foro
    ''' </summary>
    ''' <param name="_idSez">2 sezione sella quale effettuare l'operazione</param>
    ''' <param name="_B">Base del Foro</param>
    ''' <param name="_H">Altezza del foro</param>
    ''' <param name="_I">Impostazzione del rotismo del foro. es. Interassi o fuduciali partenza</param>
    Sub addOP(_idSez As Integer, _B As String, _H As String, _I As String)
        ' For example, "100", "50" and "0" give "100x50,EST".
        Dim description As String = _B & "x" & _H & ","
        ' _I is compared as a number, so "0" gives EST and any other number gives INT. Text that
        ' is not a number throws.
        If _I = 0 Then
            description &= "EST"
        Else
            description &= "INT"
        End If
        If _idSez > 0 Then
        End If
    End Sub
End Class
