Imports System.Diagnostics.CodeAnalysis
Imports System.Windows
Imports System.Windows.Controls
Imports Dll_Wpf_UC_Libreria_2020

Public NotInheritable Class TextBoxLoadNombreFicheroCommand : Inherits DelegateCommand

    ''' <summary>
    ''' Constructor asigna el metodo de ejecucion y el de validacion del comando
    ''' </summary>
    Public Sub New()
        MyBase.New(AddressOf cmdExecute, Function(param) cmdCanExecute(param))
        ComandoNombre = GetType(TextBoxLoadNombreFicheroCommand).Name
        ComandoDescripcion = "Buscar un nombre de fichero en el disco duro con un cuadro [OpenFileDialog] y " + vbCrLf +
                                      "                                          cargarlo en un control TextBox recibido por parámetro"
        KeyGesture = New Input.KeyGesture(Input.Key.A, Input.ModifierKeys.Control, "Examinar disco [Ctrl+A]")
    End Sub

    ''' <summary>
    ''' Evento lanzado desde la llamada al boton con su comando asociado Of Menu
    ''' </summary>
    ''' <param name="parameter">TextBox a mostrar nombre de ficero</param>
    <SuppressMessage("Microsoft.Performance", "CA1801:ReviewUnusedParameters", MessageId:="sender")>
    Private Shared Sub cmdExecute(ByVal parameter As Object)
        If Not parameter Is Nothing Then
            ' TryCast gives Nothing for any parameter that is not a TextBox, so the command
            ' then does nothing.
            Dim textBox = TryCast(parameter, TextBox)
            If textBox IsNot Nothing Then
                Dim dlg As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()

                dlg.Title = "Abrir archivo ..."
                If Not String.IsNullOrEmpty(textBox.Text) Then
                    ' Seeding FileName with the typed text opens the dialog on that name. It
                    ' is skipped when the box is empty.
                    dlg.FileName = textBox.Text
                End If
                dlg.Filter = "Todos los archivos (*.*)|*.*"
                dlg.FilterIndex = 1
                dlg.CheckPathExists = True
                dlg.ValidateNames = True
                ' ShowDialog returns a Nullable Boolean, and If treats Nothing the same as
                ' False, so the box is only overwritten when the user confirms a file.
                If dlg.ShowDialog() Then
                    textBox.Text = dlg.FileName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Indexer para obtener si se puede ejcutar el comando (ejem: textBox not null)
    ''' </summary>
    ''' <param name="parameter">Parametro del comando</param>
    Private Shared ReadOnly Property cmdCanExecute(ByVal parameter As Object) As Boolean
        Get
            ' The command is always enabled, so cmdExecute is the only place that checks the
            ' parameter.
            Return True
        End Get
    End Property

#Region "IDisposable Support"
    ''' <summary>
    ''' To detect redundant calls
    ''' </summary>
    Private _disposedValue As Boolean

    ''' <summary>
    ''' This code added to correctly implement the disposable pattern.
    ''' </summary>
    ''' <param name="disposing"></param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If (Not Me._disposedValue) Then
            ' The flag is set first, so any later Dispose call skips the base Dispose.
            Me._disposedValue = True

            If disposing Then
            End If

            MyBase.Dispose(True)
        End If
    End Sub
#End Region

End Class
