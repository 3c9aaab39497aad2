Imports System.Globalization

Namespace Util.Menus

    ''' <summary>
    ''' Fecha de compilación del ensamblado, que GetVersionInfo muestra como "Compilada:". La pone el
    ''' proyecto al compilar, como texto ISO 8601 (UTC).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Assembly)>
    Public NotInheritable Class FechaCompilacionAttribute
        Inherits Attribute

        Public ReadOnly Property FechaDeCompilacion As DateTime

        Public Sub New(paramFechaDeCompilacion As String)
            Me.FechaDeCompilacion = DateTime.Parse(paramFechaDeCompilacion, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal)
        End Sub

    End Class

End Namespace
