' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Namespace Util.Log

    Public Interface ILogSencillo2020
        Sub WriteEntry(paramFormato As String, ParamArray paramArgumentos() As Object)
        Sub WriteEntryInfo(paramFormato As String, ParamArray paramArgumentos() As Object)
        Sub WriteEntryWarning(paramFormato As String, ParamArray paramArgumentos() As Object)
        Sub WriteEntryError(paramFormato As String, ParamArray paramArgumentos() As Object)
        Sub Close()
    End Interface

    ''' <summary>
    ''' Appends time-stamped entries to the file [name].log in the temp folder.
    ''' </summary>
    Public Class LogSencillo2020
        Implements ILogSencillo2020

        Private campoEscritor As StreamWriter

        Public Sub New(paramNombre As String)
            campoEscritor = New StreamWriter(Path.Combine(Path.GetTempPath(), paramNombre & ".log"), True)
        End Sub

        Private Sub Escribir(paramNivel As String, paramFormato As String, paramArgumentos() As Object)
            Dim texto = If(paramArgumentos Is Nothing OrElse paramArgumentos.Length = 0, paramFormato, String.Format(paramFormato, paramArgumentos))
            campoEscritor.WriteLine("{0:yyyy-MM-dd HH:mm:ss.fff} {1,-7} {2}", DateTime.Now, paramNivel, texto)
        End Sub

        Public Sub WriteEntry(paramFormato As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntry
            Escribir("", paramFormato, paramArgumentos)
        End Sub

        Public Sub WriteEntryInfo(paramFormato As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntryInfo
            Escribir("INFO", paramFormato, paramArgumentos)
        End Sub

        Public Sub WriteEntryWarning(paramFormato As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntryWarning
            Escribir("WARNING", paramFormato, paramArgumentos)
        End Sub

        Public Sub WriteEntryError(paramFormato As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntryError
            Escribir("ERROR", paramFormato, paramArgumentos)
        End Sub

        Public Sub Close() Implements ILogSencillo2020.Close
            campoEscritor?.Dispose()
            campoEscritor = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Takes the same calls as LogSencillo2020 and writes nothing.
    ''' </summary>
    Public Class LogSencillo2020Null
        Implements ILogSencillo2020

        Public Sub WriteEntry(paramFormato As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntry, ILogSencillo2020.WriteEntryInfo, ILogSencillo2020.WriteEntryWarning, ILogSencillo2020.WriteEntryError
        End Sub

        Public Sub Close() Implements ILogSencillo2020.Close
        End Sub

    End Class

End Namespace
