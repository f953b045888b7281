' Partial form class holding designer plumbing and shared state. The constructor builds the
' controls, and Dispose releases the designer's component container. The fields hold culture,
' index and flag state, three parallel caption tables in Italian, English and French, and values
' for moving or resizing the form.
Imports System.Globalization
Imports DrakeUI.Framework

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class formReg
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the container throws.
        Try
            ' Components are released only on an explicit Dispose(True) with an existing
            ' container, so the finalizer path leaves managed objects alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Private systemCulture As CultureInfo
    Private indiceQ As Integer
    Private treeRefresh As Boolean
    Private arrayError As ArrayList

    Dim savedSelection As Boolean
    Dim uploadAllData As Boolean
    Dim lastIndexQ As Integer
    Dim forceNewRG As Boolean
    ''' <summary>
    ''' The three language tables are parallel, with 16 entries each in the same order, so one index
    ''' gives the same caption in every language; for example, index 7 is Salva, Save or
    ''' Sauvegarder.
    ''' </summary>
    Dim languageButtonTextIta() As String = {"Marca Regolazione:", "Succesivo", "Precedente", "Prezzo QE", "Dettagli QE", "Prezzo Manuale QE:", "Gestione errori", "Salva", "Esci", "Compara versioni", "Stampa AQE", "Recupera config RG2/RG4", "Vedi ultima config", "Resetta config", "Esporta config", "Importa config"}
    Dim languageButtonTextENG() As String = {"Brand Adjustment", "Forward", "Previous", "Price QE", "Details QE", "QE Manual Price", "Error Handling", "Save", "Exit", "Compare Versions", "Stamp QE", "Recover RG2/RG4 config", "View previous config", "Reset config", "Download config", "Upload Config"}
    Dim languageButtonTextFRA() As String = {"Sélection de la marque", "Suivant", "Précèdent", "Price QE", "Details QE", "QE Manual Price", "Gestion des erreurs", "Sauvegarder", "Sortir", "Compare Versions", "Stamp QE", "Récupérer configuration RG2/RG4", "Voir configuration précédente", "Reset configuration", "Download config", "Upload Config"}
    ''' <summary>
    ''' Starts with exactly the English captions, in the same 16-entry order.
    ''' </summary>
    Dim translateVector() As String = {"Brand Adjustment", "Forward", "Previous", "Price QE", "Details QE", "QE Manual Price", "Error Handling", "Save", "Exit", "Compare Versions", "Stamp QE", "Recover RG2/RG4 config", "View previous config", "Reset config", "Download config", "Upload Config"}

#Region "Language Form 1"

    Private newpoint As Point
    Private xpos1 As Integer
    Private ypos1 As Integer
    Private GripDrag As Boolean
    Private InitialSizeX As Integer  ' Storage For The Size Of The Form
    Private InitialSizeY As Integer  ' Storage For The Size Of The Form

#End Region
End Class
