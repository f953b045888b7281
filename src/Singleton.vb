''' <summary>
''' Keeps one lazily created instance holding 1000 untyped slots, which are read and written by
''' integer index through the default property. GetInstance builds that instance under a lock on its
''' first call, but the public constructor still allows separate instances.
''' </summary>
Friend Class Singleton
    'ISTANZA SINGOLETTO
    Private Shared instance As Singleton = Nothing
    Private Shared ReadOnly mylock As New Object

    ' Funzioni Constructor 
    Public Sub New()
        ' Valid indexes are 0 through 999; any other index throws IndexOutOfRangeException.
        ReDim mCampo(999)
    End Sub

    'DICHIARAZIONI
    Private mCampo() As Object
    Default Public Property Campo(ByVal iIndice As Integer) As Object
        Get
            Campo = mCampo(iIndice)
        End Get
        Set(ByVal Value As Object)
            mCampo(iIndice) = Value
        End Set
    End Property


    Public Shared Function GetInstance() As Singleton
        SyncLock (mylock)
            If (instance Is Nothing) Then
                instance = New Singleton()
            End If
        End SyncLock


        Return instance
    End Function

    Public Sub Startup(ByVal O As airCalcMacroWrapper.CAclMkrHelper)
        ' O è l'oggetto CAclMkrHelper necessario della libreria esterna.
        '------------------------------ NON MODIFICARE - INIZIO -------------------------------
        '------------------------------ NON MODIFICARE - FINE  --------------------------------
    End Sub
End Class
