Imports HerramientaBuscaRepetidos2021.Util.Menus

''' <summary>
''' Acciones del menú Ayuda de una ventana, que es la propietaria de sus mensajes. Un programa que no
''' se puede iniciar se comunica al usuario.
''' </summary>
Public Class WpfMenuAyuda
    Implements IDisposable

    ''' <summary>
    ''' This window is passed as the owner of every message box shown by this class. Dispose is the
    ''' only place that clears it.
    ''' </summary>
    Private campoVentanaPropietaria As Window

    Public Sub New(paramVentanaPropietaria As Window)
        campoVentanaPropietaria = paramVentanaPropietaria
    End Sub

#Region "Mensajes"
    ''' <summary>
    ''' Every informational message goes through here: one OK button, the Information icon, and the
    ''' stored window as owner.
    ''' </summary>
    Private Sub MostrarMensaje(paramTexto As String, paramTitulo As String)
        MessageBox.Show(campoVentanaPropietaria, paramTexto, paramTitulo, MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' The GetVersionInfo instance is disposed as soon as its text has been read. Licencia, Soporte
    ''' técnico and Enviar comentarios all show only this version text, each under its own title.
    ''' </summary>
    Private Sub MostrarVersion(paramTitulo As String)
        Using info As New GetVersionInfo
            MostrarMensaje(info.GetNombreVersionFechaCompilacion, paramTitulo)
        End Using
    End Sub

    Public Sub AccionMenuAyudaContenidos()
        MostrarMensaje(TextoDescripcionAplicacion.GetDescripcion, "Temas de ayuda")
    End Sub

    ''' <summary>
    ''' Joins the version text and the description with a line break, so one box shows what
    ''' MostrarVersion and AccionMenuAyudaContenidos show separately.
    ''' </summary>
    Public Sub AccionMenuAyudaAcercaDe()
        Using info As New GetVersionInfo
            MostrarMensaje(info.GetNombreVersionFechaCompilacion & Environment.NewLine & TextoDescripcionAplicacion.GetDescripcion, "Acerca de esta aplicación")
        End Using
    End Sub

    Public Sub AccionMenuAyudaLicencia()
        MostrarVersion("Licencia")
    End Sub

    Public Sub AccionMenuAyudaSoporteTecnico()
        MostrarVersion("Soporte técnico")
    End Sub

    ''' <summary>
    ''' Both Enviar comentarios entries come here.
    ''' </summary>
    Public Sub AccionMenuAyudaInformarError()
        MostrarVersion("Enviar comentarios")
    End Sub
#End Region

#Region "Programas"
    ''' <summary>
    ''' Process.Start can return Nothing when no new process is started, hence the ?. before
    ''' Dispose. Disposing the Process object only frees the handle and leaves the program running.
    ''' Any exception, such as a program that cannot be found, becomes a warning box titled with the
    ''' program name instead of reaching the menu handler.
    ''' </summary>
    Private Sub Lanzar(paramPrograma As String)
        Try
            Diagnostics.Process.Start(paramPrograma)?.Dispose()
        Catch ex As Exception
            MessageBox.Show(campoVentanaPropietaria, ex.Message, $"No se puede iniciar [{paramPrograma}]", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Sub AccionMenuAyudaWikypedia()
        ' The address is handed to Lanzar like a program name. If it cannot be opened, the warning
        ' box shows the address in its title.
        Lanzar("https://es.wikipedia.org/")
    End Sub

    Public Sub WpfLanzarAyudaHerramientaInformacionDelSistema()
        ' Each tool here is given by bare file name, with no folder. Any failure to start it ends
        ' in Lanzar's warning box.
        Lanzar("msinfo32.exe")
    End Sub

    Public Sub WpfLanzarAyudaHerramientaDiagnosticoDirectX()
        Lanzar("dxdiag.exe")
    End Sub

    Public Sub WpfLanzarAyudaHerramientaMonitorDeRecursos()
        Lanzar("resmon.exe")
    End Sub

    Public Sub WpfLanzarAyudaHerramientaMonitorDeRendimiento()
        Lanzar("perfmon.exe")
    End Sub

    Public Sub WpfLanzarAyudaHerramientaPanelDeControl()
        Lanzar("control.exe")
    End Sub

    Public Sub WpfLanzarAyudaHerramientaSimboloDelSistema()
        Lanzar("cmd.exe")
    End Sub

    Public Sub WpfLanzarAyudaHerramientaVersionWindows()
        Lanzar("winver.exe")
    End Sub
#End Region

    ''' <summary>
    ''' Dispose only drops the reference to the window, since the class holds nothing else that
    ''' needs releasing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        campoVentanaPropietaria = Nothing
    End Sub

End Class
