' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Imports System.Globalization

Namespace Util.Ini

    ''' <summary>
    ''' A settings file [name].ini in the user's local application data folder, with [sections] and
    ''' key=value lines. Numbers are written and read culture-independent; a missing or unreadable
    ''' value gives the default.
    ''' </summary>
    Public Class IniFile
        Implements IDisposable

        Private ReadOnly campoRuta As String
        Private ReadOnly campoSecciones As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Public Sub New(paramNombre As String)
            campoRuta = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), paramNombre & ".ini")
            If Not File.Exists(campoRuta) Then Return
            Dim seccion As Dictionary(Of String, String) = Nothing
            For Each linea In File.ReadAllLines(campoRuta).Select(Function(l) l.Trim())
                If linea.StartsWith("[") AndAlso linea.EndsWith("]") Then
                    seccion = ObtenerSeccion(linea.Substring(1, linea.Length - 2))
                ElseIf seccion IsNot Nothing AndAlso linea.Contains("=") Then
                    Dim posicion = linea.IndexOf("="c)
                    seccion(linea.Substring(0, posicion).Trim()) = linea.Substring(posicion + 1).Trim()
                End If
            Next
        End Sub

        Private Function ObtenerSeccion(paramSeccion As String) As Dictionary(Of String, String)
            If Not campoSecciones.ContainsKey(paramSeccion) Then campoSecciones(paramSeccion) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Return campoSecciones(paramSeccion)
        End Function

        Public Function GetString(paramSeccion As String, paramClave As String, paramPorDefecto As String) As String
            Dim seccion As Dictionary(Of String, String) = Nothing
            Dim valor As String = Nothing
            If campoSecciones.TryGetValue(paramSeccion, seccion) AndAlso seccion.TryGetValue(paramClave, valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Function GetDouble(paramSeccion As String, paramClave As String, paramPorDefecto As Double) As Double
            Dim valor As Double
            If Double.TryParse(GetString(paramSeccion, paramClave, Nothing), NumberStyles.Float, CultureInfo.InvariantCulture, valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Function GetInt32(paramSeccion As String, paramClave As String, paramPorDefecto As Integer) As Integer
            Dim valor As Integer
            If Integer.TryParse(GetString(paramSeccion, paramClave, Nothing), NumberStyles.Integer, CultureInfo.InvariantCulture, valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Function GetBoolean(paramSeccion As String, paramClave As String, paramPorDefecto As Boolean) As Boolean
            Dim valor As Boolean
            If Boolean.TryParse(GetString(paramSeccion, paramClave, Nothing), valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Object)
            ObtenerSeccion(paramSeccion)(paramClave) = Convert.ToString(paramValor, CultureInfo.InvariantCulture)
        End Sub

        ''' <summary>
        ''' Writes all sections to the file.
        ''' </summary>
        Public Sub Flush()
            Using escritor As New StreamWriter(campoRuta, False)
                For Each seccion In campoSecciones
                    escritor.WriteLine("[{0}]", seccion.Key)
                    For Each valor In seccion.Value
                        escritor.WriteLine("{0}={1}", valor.Key, valor.Value)
                    Next
                Next
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            campoSecciones.Clear()
        End Sub

    End Class

End Namespace
