' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Namespace Util.Numeros

    ''' <summary>
    ''' Progress of a task: the part done of a total, a text, and the time left estimated from the
    ''' time spent since the object was created.
    ''' </summary>
    Public Class PorcentajeRealizadoEventArgs
        Inherits EventArgs

        Private ReadOnly campoInicio As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()

        Public Property ValorParcial As Long
        Public Property Valor100Por100 As Long
        Public Property Identificador As String

        Public Sub New(paramValorParcial As Long, paramValor100Por100 As Long, paramIdentificador As String)
            ValorParcial = paramValorParcial
            Valor100Por100 = paramValor100Por100
            Identificador = paramIdentificador
        End Sub

        ''' <summary>
        ''' Percent of ValorParcial over Valor100Por100, 0 while the total is not above 0.
        ''' </summary>
        Public ReadOnly Property ProcentajeRealizado As Double
            Get
                If Valor100Por100 <= 0 Then Return 0
                Return 100.0 * ValorParcial / Valor100Por100
            End Get
        End Property

        ''' <summary>
        ''' The time spent so far, scaled by the part still to do over the part done.
        ''' </summary>
        Public ReadOnly Property TiempoRestanteParaAcabarToString As String
            Get
                If ValorParcial <= 0 OrElse Valor100Por100 <= 0 Then Return "Tiempo restante: calculando..."
                Dim pendiente = Math.Max(0L, Valor100Por100 - ValorParcial)
                Dim restante = TimeSpan.FromTicks(CLng(campoInicio.Elapsed.Ticks * (pendiente / ValorParcial)))
                Return $"Tiempo restante: {restante:hh\:mm\:ss}"
            End Get
        End Property

    End Class

End Namespace
