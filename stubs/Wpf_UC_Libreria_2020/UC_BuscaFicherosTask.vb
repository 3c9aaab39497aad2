' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports Dll_Wpf_UC_Libreria_2020.Util.Ficheros.Busquedas

''' <summary>
''' Search control: a start folder, a search button, a cancel button, a progress bar and an
''' information box. The search itself is BuscadorDeFicheros.
''' </summary>
Public Class UC_BuscaFicherosTask
    Inherits UserControl

    Private ReadOnly TextBoxDirectorioInicial As New TextBox With {.Margin = New Thickness(2)}
    Private ReadOnly ButtonBuscar As New Button With {.Content = "Buscar", .Margin = New Thickness(2), .Padding = New Thickness(8, 0, 8, 0)}
    Private ReadOnly ButtonCancelar As New Button With {.Content = "Cancelar", .Margin = New Thickness(2), .Padding = New Thickness(8, 0, 8, 0)}
    Private ReadOnly ProgressBarBusqueda As New ProgressBar With {.Height = 12, .Margin = New Thickness(2), .Maximum = 100}
    Private ReadOnly TextBoxInformacion As New TextBox With {.IsReadOnly = True, .Margin = New Thickness(2), .TextWrapping = TextWrapping.Wrap}
    Private campoFuenteCancelacion As CancellationTokenSource

    ''' <summary>
    ''' Raised when a search has filled ZColeccionObservableFicherosEncontradosFI.
    ''' </summary>
    Public Event ZTaskCompletado As RoutedEventHandler
    Public Event ZTaskBotonCancelarPulsado As RoutedEventHandler

    Public ReadOnly Property ZAccesoAlBuscadorDeFicheros As New BuscadorDeFicheros
    Public ReadOnly Property ZColeccionObservableFicherosEncontradosFI As New ObservableCollection(Of FileInfo)

    Public ReadOnly Property ZOpcionesDeBusqueda As OpcionesDeBusqueda
        Get
            Return ZAccesoAlBuscadorDeFicheros.Opciones
        End Get
    End Property

    Public Property ZDirectorioInicialString As String
        Get
            Return TextBoxDirectorioInicial.Text
        End Get
        Set(value As String)
            TextBoxDirectorioInicial.Text = value
        End Set
    End Property

    Public Property ZAccesoProgressBarValue As Double
        Get
            Return ProgressBarBusqueda.Value
        End Get
        Set(value As Double)
            ProgressBarBusqueda.Value = value
        End Set
    End Property

    Public Property ZAccesoTextBoxInformacionText As String
        Get
            Return TextBoxInformacion.Text
        End Get
        Set(value As String)
            TextBoxInformacion.Text = value
        End Set
    End Property

    Public Sub New()
        Dim rejilla As New Grid
        rejilla.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        rejilla.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
        rejilla.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
        For fila = 0 To 3
            rejilla.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        Next
        Colocar(rejilla, New Label With {.Content = "Directorio inicial de búsqueda"}, 0, 0, 3)
        Colocar(rejilla, TextBoxDirectorioInicial, 1, 0, 1)
        Colocar(rejilla, ButtonBuscar, 1, 1, 1)
        Colocar(rejilla, ButtonCancelar, 1, 2, 1)
        Colocar(rejilla, ProgressBarBusqueda, 2, 0, 3)
        Colocar(rejilla, TextBoxInformacion, 3, 0, 3)
        Me.Content = rejilla
        AddHandler ButtonBuscar.Click, AddressOf ButtonBuscar_Click
        AddHandler ButtonCancelar.Click, AddressOf ButtonCancelar_Click
    End Sub

    Private Shared Sub Colocar(paramRejilla As Grid, paramControl As UIElement, paramFila As Integer, paramColumna As Integer, paramColumnas As Integer)
        Grid.SetRow(paramControl, paramFila)
        Grid.SetColumn(paramControl, paramColumna)
        Grid.SetColumnSpan(paramControl, paramColumnas)
        paramRejilla.Children.Add(paramControl)
    End Sub

    Private Async Sub ButtonBuscar_Click(sender As Object, e As RoutedEventArgs)
        ButtonBuscar.IsEnabled = False
        campoFuenteCancelacion = New CancellationTokenSource
        Dim token = campoFuenteCancelacion.Token
        Dim directorio = ZDirectorioInicialString
        ZColeccionObservableFicherosEncontradosFI.Clear()
        ZAccesoProgressBarValue = 0
        ZAccesoTextBoxInformacionText = $"Buscando ficheros en [{directorio}]..."
        Try
            Dim encontrados = Await Task.Run(Function() ZAccesoAlBuscadorDeFicheros.Buscar(directorio, token))
            For Each fichero In encontrados
                ZColeccionObservableFicherosEncontradosFI.Add(fichero)
            Next
            ZAccesoTextBoxInformacionText = $"Encontrados [{encontrados.Count}] ficheros"
            RaiseEvent ZTaskCompletado(Me, New RoutedEventArgs)
        Catch ex As OperationCanceledException
            ZAccesoTextBoxInformacionText = "Búsqueda cancelada por el usuario"
        Catch ex As Exception
            ZAccesoTextBoxInformacionText = ex.Message
        Finally
            campoFuenteCancelacion.Dispose()
            campoFuenteCancelacion = Nothing
            ButtonBuscar.IsEnabled = True
        End Try
    End Sub

    Private Sub ButtonCancelar_Click(sender As Object, e As RoutedEventArgs)
        campoFuenteCancelacion?.Cancel()
        RaiseEvent ZTaskBotonCancelarPulsado(Me, New RoutedEventArgs)
    End Sub

End Class
