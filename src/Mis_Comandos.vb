Imports System.Windows.Input

''' <summary>
''' Comandos propios de los menús de WindowMenuCompleto, que no tienen comando de WPF.
''' </summary>
Public NotInheritable Class Mis_Comandos

    ''' <summary>
    ''' The constructor is private, so the class is never instantiated and only serves as a holder
    ''' for the shared command fields below.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each command gets the same string as both its Text and its Name, with Mis_Comandos as its
    ''' owner type. For example, Crear("AyudaAcercaDe") gives a command whose Text and Name are both
    ''' "AyudaAcercaDe". The command's own text is therefore the identifier, not a readable caption.
    ''' </summary>
    Private Shared Function Crear(paramNombre As String) As RoutedUICommand
        Return New RoutedUICommand(paramNombre, paramNombre, GetType(Mis_Comandos))
    End Function

    ''' <summary>
    ''' NameOf keeps each command's name equal to its field name, so renaming a field renames its
    ''' command too. These are Shared ReadOnly fields, so each command is created once and every
    ''' binding to it shares that one instance.
    ''' </summary>
    Public Shared ReadOnly VentanaSiempreVisible As RoutedUICommand = Crear(NameOf(VentanaSiempreVisible))
    Public Shared ReadOnly HerramientasCalculadora As RoutedUICommand = Crear(NameOf(HerramientasCalculadora))
    Public Shared ReadOnly HerramientasNotepad As RoutedUICommand = Crear(NameOf(HerramientasNotepad))
    Public Shared ReadOnly HerramientasNavegador As RoutedUICommand = Crear(NameOf(HerramientasNavegador))

    ''' <summary>
    ''' These commands back menu entries that have no matching WPF command. Each is built the same
    ''' way as the ones above.
    ''' </summary>
    Public Shared ReadOnly AyudaInformacionSistemaWinInstalado As RoutedUICommand = Crear(NameOf(AyudaInformacionSistemaWinInstalado))
    Public Shared ReadOnly AyudaInformacionSistemaDxDiag As RoutedUICommand = Crear(NameOf(AyudaInformacionSistemaDxDiag))
    Public Shared ReadOnly AyudaInformarError As RoutedUICommand = Crear(NameOf(AyudaInformarError))
    Public Shared ReadOnly AyudaProporcionarSugerencia As RoutedUICommand = Crear(NameOf(AyudaProporcionarSugerencia))
    Public Shared ReadOnly AyudaAcercaDe As RoutedUICommand = Crear(NameOf(AyudaAcercaDe))
    Public Shared ReadOnly AyudaMonitorDeRecursos As RoutedUICommand = Crear(NameOf(AyudaMonitorDeRecursos))
    Public Shared ReadOnly AyudaMonitorDeRendimiento As RoutedUICommand = Crear(NameOf(AyudaMonitorDeRendimiento))
    Public Shared ReadOnly AyudaPanelDeControl As RoutedUICommand = Crear(NameOf(AyudaPanelDeControl))
    Public Shared ReadOnly AyudaSimboloDelSistema As RoutedUICommand = Crear(NameOf(AyudaSimboloDelSistema))
    Public Shared ReadOnly AyudaVersionWindows As RoutedUICommand = Crear(NameOf(AyudaVersionWindows))

End Class
