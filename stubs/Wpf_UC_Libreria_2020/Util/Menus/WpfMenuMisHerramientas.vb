' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Imports System.Diagnostics
Imports System.Windows

Namespace Util.Menus

    ''' <summary>
    ''' The Herramientas menu: starts calc, Notepad and the default web browser. A program that
    ''' can't be started is reported in a message box.
    ''' </summary>
    Public NotInheritable Class WpfMenuMisHerramientas

        Private Sub New()
        End Sub

        Private Shared Sub Lanzar(paramPrograma As String)
            Try
                Process.Start(paramPrograma)?.Dispose()
            Catch ex As Exception
                MessageBox.Show(ex.Message, $"No se puede iniciar [{paramPrograma}]", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Shared Sub AccionMenuHerramientasCalculadora()
            Lanzar("calc.exe")
        End Sub

        Public Shared Sub AccionMenuHerramientasBlokDeNotas()
            Lanzar("notepad.exe")
        End Sub

        ''' <summary>
        ''' A blank page in the temp folder, opened through the shell, starts the default web browser.
        ''' </summary>
        Public Shared Sub AccionMenuHerramientasNavegador()
            Dim pagina = Path.Combine(Path.GetTempPath(), "PaginaEnBlanco.html")
            File.WriteAllText(pagina, "<!DOCTYPE html><title>Navegador</title>")
            Lanzar(pagina)
        End Sub

    End Class

End Namespace
