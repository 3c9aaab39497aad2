' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Namespace Util.Lanzar

    Public NotInheritable Class WpfLanzarNotepad

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Writes the text to a new file in the temp folder and opens it in Notepad. Where Notepad
        ''' can't be started, the file stays there for the reader.
        ''' </summary>
        Public Shared Sub MostarTextoToNotePad(paramTexto As String)
            Dim fichero = Path.Combine(Path.GetTempPath(), $"Informe_{DateTime.Now:yyyyMMdd_HHmmss_fffffff}.txt")
            File.WriteAllText(fichero, paramTexto, Text.Encoding.UTF8)
            Try
                Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("notepad.exe", $"""{fichero}""") With {.UseShellExecute = False})?.Dispose()
            Catch ex As ComponentModel.Win32Exception
                ' Notepad can't be started here: the file stays for the reader.
            End Try
        End Sub

    End Class

End Namespace
