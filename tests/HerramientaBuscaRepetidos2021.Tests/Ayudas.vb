Imports System.Security.Cryptography
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros

''' <summary>
''' Each test class gets its own temp folder, removed at the end.
''' </summary>
Public MustInherit Class PruebasConCarpeta
    Implements IDisposable

    ''' <summary>
    ''' Each test class instance creates its own uniquely named folder under the system temp path,
    ''' and xUnit builds a new instance for each test, so tests never see one another's files; the
    ''' "N" format gives the GUID as 32 hex digits with no hyphens.
    ''' </summary>
    Protected ReadOnly Carpeta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "BuscaRepetidos_" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>
    ''' WriteAllBytes creates or overwrites the file, and the returned FileInfo points at the new
    ''' file in this instance's folder.
    ''' </summary>
    Protected Function Fichero(paramNombre As String, paramContenido As Byte()) As FileInfo
        Dim ruta = Path.Combine(Carpeta, paramNombre)
        File.WriteAllBytes(ruta, paramContenido)
        Return New FileInfo(ruta)
    End Function

    ''' <summary>
    ''' The text is repeated and then ASCII-encoded, so Bytes("ab", 3) gives the 6 bytes of
    ''' "ababab".
    ''' </summary>
    Protected Shared Function Bytes(paramTexto As String, Optional paramVeces As Integer = 1) As Byte()
        Return Text.Encoding.ASCII.GetBytes(String.Concat(Enumerable.Repeat(paramTexto, paramVeces)))
    End Function

    ''' <summary>
    ''' The algorithm passed in is disposed here. BitConverter gives uppercase pairs such as
    ''' "90-01-50", which become "900150", the form the tested hashes are compared in.
    ''' </summary>
    Protected Shared Function Digest(paramAlgoritmo As HashAlgorithm, paramDatos As Byte()) As String
        Using paramAlgoritmo
            Return BitConverter.ToString(paramAlgoritmo.ComputeHash(paramDatos)).Replace("-", "")
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes every file the test wrote.
        Directory.Delete(Carpeta, True)
    End Sub

End Class

''' <summary>
''' Keeps every progress report, synchronously.
''' </summary>
Public Class ProgresoAnotado
    Implements IProgress(Of PorcentajeRealizadoEventArgs)

    Public ReadOnly Textos As New List(Of String)

    Public Sub Report(value As PorcentajeRealizadoEventArgs) Implements IProgress(Of PorcentajeRealizadoEventArgs).Report
        ' Only the text of each report is kept; the percentages are dropped, so tests can check
        ' which steps were reported but not how far each got.
        Textos.Add(value.Identificador)
    End Sub

End Class
