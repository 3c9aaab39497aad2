' A WPF window that restores its position, size, topmost flag, window state and a starting search
' directory from an INI file when it initializes, and writes them back when it closes. Both
' methods build the INI file name from the running module's file name and the section name from
' this class's name, so reads and writes meet in the same section. The starting directory lives in
' ControlBuscaRepetidos.ControlBuscaFicherosTask.ZDirectorioInicialString: it is loaded at
' startup, emptied by the New command and saved at close. The remaining handlers route menu
' commands to the printing helper, tool launchers and help actions.
Imports System.Windows

Public Class WindowMenuCompleto

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initialized is raised before the window is first shown, so the restored bounds and state
    ''' apply before the first layout rather than making the window jump after it appears.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        LeerDatosVentanaDeIni()
    End Sub

    ''' <summary>
    ''' Any INI write failure is rethrown from inside the Closing event.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        GuardarDatosVentanaEnIni()
    End Sub

    Private Sub LeerDatosVentanaDeIni()
        Try
            ' The module's file name without its extension becomes the INI name, so a module named
            ' "Buscador.exe" reads "Buscador". The section is the declaring type's name,
            ' "WindowMenuCompleto". GuardarDatosVentanaEnIni derives both values the same way, so
            ' the two methods must stay in this class to share a section.
            Dim aIniFile = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodInfo.GetCurrentMethod.Module.Name)
            Dim aKey = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name

            Using aLeerIni As New Dll_Wpf_UC_Libreria_2020.Util.Ini.IniFile(aIniFile)

                ' A missing Left key returns the 0.0 default, which acts as the "nothing saved
                ' yet" test, so the XAML sizes stay in force on first run. A stored Left of 0 or
                ' less also skips restoring both position and size.
                If aLeerIni.GetDouble(aKey, NameOf(Me.Left), 00.0) > 0 Then
                    ' When the window is centred on its owner, only the size is restored so the
                    ' centring is kept.
                    If Me.WindowStartupLocation <> Windows.WindowStartupLocation.CenterOwner Then
                        Me.Left = aLeerIni.GetDouble(aKey, NameOf(Me.Left), 00.0)
                        Me.Top = aLeerIni.GetDouble(aKey, NameOf(Me.Top), 00.0)
                    End If
                    Me.Width = aLeerIni.GetDouble(aKey, NameOf(Me.Width), 00.0)
                    Me.Height = aLeerIni.GetDouble(aKey, NameOf(Me.Height), 00.0)
                End If

                Me.Topmost = aLeerIni.GetBoolean(aKey, NameOf(Me.Topmost), False)
                Me.WindowState = aLeerIni.GetInt32(aKey, NameOf(Me.WindowState), 0)
                Me.ControlBuscaRepetidos.ControlBuscaFicherosTask.ZDirectorioInicialString = aLeerIni.GetString(aKey, "DirectorioInicialString", String.Empty)
            End Using
        Catch ex As Exception
            ' The original message is framed by "---" and " /Eof" lines, and the original
            ' exception is kept as InnerException.
            Using mensaje = New System.IO.StringWriter()
                mensaje.WriteLine("---")
                mensaje.WriteLine("Ocurrió durante el proceso de Lectura de datos de 'INI' ")
                mensaje.WriteLine(ex.Message)
                mensaje.WriteLine(" /Eof")
                mensaje.Flush()
                Throw New Exception(mensaje.ToString, ex)
            End Using
        End Try
    End Sub

    Private Sub GuardarDatosVentanaEnIni()
        Try
            Dim aIniFile = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodInfo.GetCurrentMethod.Module.Name)
            Dim aKey = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name

            Using aGrabarIni As New Dll_Wpf_UC_Libreria_2020.Util.Ini.IniFile(aIniFile)

                ' While the window is maximized or minimized, Left, Top, Width and Height do not
                ' hold the normal-state bounds. RestoreBounds supplies them instead, so a window
                ' saved maximized reopens with its normal size underneath and is then re-maximized
                ' from the separately stored WindowState.
                If Me.WindowState = System.Windows.WindowState.Normal Then
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Left), Me.Left)
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Top), Me.Top)
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Width), Me.Width)
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Height), Me.Height)
                Else
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Left), Me.RestoreBounds.Left)
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Top), Me.RestoreBounds.Top)
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Width), Me.RestoreBounds.Width)
                    aGrabarIni.WriteValue(aKey, NameOf(Me.Height), Me.RestoreBounds.Height)
                End If

                aGrabarIni.WriteValue(aKey, NameOf(Me.Topmost), Me.Topmost)
                aGrabarIni.WriteValue(aKey, NameOf(Me.WindowState), CInt(Me.WindowState))
                ' This saves whatever directory the search control holds at close, including an
                ' empty one left by the New command.
                aGrabarIni.WriteValue(aKey, "DirectorioInicialString", Me.ControlBuscaRepetidos.ControlBuscaFicherosTask.ZDirectorioInicialString)
                aGrabarIni.Flush()
            End Using
        Catch ex As Exception
            Using mensaje = New System.IO.StringWriter()
                mensaje.WriteLine("---")
                mensaje.WriteLine("Ocurrió durante el proceso de escritura de datos de 'INI' ")
                mensaje.WriteLine(ex.Message)
                mensaje.WriteLine(" /Eof")
                mensaje.Flush()
                Throw New Exception(mensaje.ToString, ex)
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Always enables the commands bound to it. Marking the event handled stops the CanExecute
    ''' query from routing further up the tree.
    ''' </summary>
    Private Sub OpcionMenuSiempreSeEjecutaCmd_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Save As is always enabled in the same way.
    ''' </summary>
    Private Sub MenuFicheroSaveAsCmd_CanExecuted(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only the starting directory is reset here. Because it is written at close, the empty value
    ''' also persists to the next run.
    ''' </summary>
    Private Sub MenuFicheroNewCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Me.ControlBuscaRepetidos.ControlBuscaFicherosTask.ZDirectorioInicialString = String.Empty
        e.Handled = True
    End Sub

    Private Sub MenuFicheroPrintCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Dim LocalOpcionesDeBusquedaVO As Dll_Wpf_UC_Libreria_2020.Util.Ficheros.Busquedas.OpcionesDeBusquedaVO
        Dim LocalDirectorioInicialString As String
        Dim LocalColeccionObservableFicheros As LayerModelo.ColeccionObservableFicheros
        LocalOpcionesDeBusquedaVO = Me.ControlBuscaRepetidos.ControlBuscaFicherosTask.ZOpcionesDeBusqueda.ToVO
        LocalDirectorioInicialString = Me.ControlBuscaRepetidos.ControlBuscaFicherosTask.ZDirectorioInicialString
        ' A report is printed only when the search control, its content object and its observable
        ' collection all exist. Otherwise NoImprimirNada is called instead.
        If Me.ControlBuscaRepetidos IsNot Nothing AndAlso Me.ControlBuscaRepetidos.ObjContenidoBuscadorFicherosIguales IsNot Nothing AndAlso Me.ControlBuscaRepetidos.ObjContenidoBuscadorFicherosIguales.ColeccionObservable IsNot Nothing Then
            LocalColeccionObservableFicheros = Me.ControlBuscaRepetidos.ObjContenidoBuscadorFicherosIguales.ColeccionObservable
            MenuCompletoImprimirInforme.Imprimir(LocalOpcionesDeBusquedaVO, LocalDirectorioInicialString, LocalColeccionObservableFicheros)
        Else
            MenuCompletoImprimirInforme.NoImprimirNada()
        End If

        e.Handled = True
    End Sub

    Private Sub MenuFicheroClose_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' Close raises Closing, so this path also saves the window data to the INI file.
        Me.Close()
        e.Handled = True
    End Sub

    Private Sub MenuVentanaSiempreVisibleCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' Topmost follows the menu item's check state, which the item has already toggled by the
        ' time the command executes.
        Me.Topmost = Me.MenuVentanaSiempreVisible.IsChecked
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasCalculadoraCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' The tool launchers are shared methods of the library's menu class, so no instance or
        ' owner window is passed.
        Dll_Wpf_UC_Libreria_2020.Util.Menus.WpfMenuMisHerramientas.AccionMenuHerramientasCalculadora()
        e.Handled = True
    End Sub


    Private Sub MenuHerramientasNotepadCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Dll_Wpf_UC_Libreria_2020.Util.Menus.WpfMenuMisHerramientas.AccionMenuHerramientasBlokDeNotas()
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasNavegadorCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Dll_Wpf_UC_Libreria_2020.Util.Menus.WpfMenuMisHerramientas.AccionMenuHerramientasNavegador()
        e.Handled = True
    End Sub

    Private Sub MenuAyudaContenidosCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' Each help handler builds a short-lived WpfMenuAyuda that receives this window, runs one
        ' action and is disposed when the Using block ends.
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.AccionMenuAyudaContenidos()
        End Using
    End Sub

    Private Sub MenuAyudaWikipediaPaginaInicioCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.AccionMenuAyudaWikypedia()
        End Using
    End Sub

    Private Sub MenuAyudaLicenciaCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.AccionMenuAyudaLicencia()
        End Using
    End Sub

    Private Sub MenuAyudaSoporteTecnicoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.AccionMenuAyudaSoporteTecnico()
        End Using
    End Sub

    Private Sub MenuAyudaInformacionSistemaWinInstaladoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.WpfLanzarAyudaHerramientaInformacionDelSistema()
        End Using
    End Sub

    Private Sub MenuAyudaInformacionSistemaDxDiagCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.WpfLanzarAyudaHerramientaDiagnosticoDirectX()
        End Using
    End Sub

    Private Sub MenuAyudaMonitorDeRecursosCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.WpfLanzarAyudaHerramientaMonitorDeRecursos()
        End Using
    End Sub

    Private Sub MenuAyudaMonitorDeRendimientoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.WpfLanzarAyudaHerramientaMonitorDeRendimiento()
        End Using
    End Sub

    Private Sub MenuAyudaPanelDeControlCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.WpfLanzarAyudaHerramientaPanelDeControl()
        End Using
    End Sub

    Private Sub MenuAyudaSimboloDelSistemaCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.WpfLanzarAyudaHerramientaSimboloDelSistema()
        End Using
    End Sub

    Private Sub MenuAyudaVersionWindowsCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.WpfLanzarAyudaHerramientaVersionWindows()
        End Using
    End Sub

    Private Sub MenuAyudaInformarErrorCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.AccionMenuAyudaInformarError()
        End Using
    End Sub

    ''' <summary>
    ''' The suggestion item runs the same AccionMenuAyudaInformarError action as the error-report
    ''' item above.
    ''' </summary>
    Private Sub MenuAyudaProporcionarSugerenciaCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.AccionMenuAyudaInformarError()
        End Using
    End Sub

    ''' <summary>
    ''' The About action also receives this window as owner, through the same disposable helper
    ''' pattern.
    ''' </summary>
    Private Sub MenuAyudaAcercaDeCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using WpfMenuAyudaLocal As WpfMenuAyuda = New WpfMenuAyuda(Me)
            WpfMenuAyudaLocal.AccionMenuAyudaAcercaDe()
        End Using
    End Sub

End Class
