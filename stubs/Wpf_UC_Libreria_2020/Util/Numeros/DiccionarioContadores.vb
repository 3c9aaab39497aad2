' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Namespace Util.Numeros

    ''' <summary>
    ''' Counters by name, for the files a search looked at, accepted and refused.
    ''' </summary>
    Public Class DiccionarioContadores
        Inherits Dictionary(Of String, Integer)

        Public Const TRATADOS As String = "Tratados"
        Public Const ACEPTADOS As String = "Aceptados"
        Public Const RECHAZADOS As String = "Rechazados"

        Public Sub Sumar(paramClave As String)
            Dim valor As Integer
            TryGetValue(paramClave, valor)
            Me(paramClave) = valor + 1
        End Sub

        Private Function Total(paramClave As String) As Integer
            Dim valor As Integer
            TryGetValue(paramClave, valor)
            Return valor
        End Function

        Public ReadOnly Property ZGetTotalTratados As Integer
            Get
                Return Total(TRATADOS)
            End Get
        End Property

        Public ReadOnly Property ZGetTotalAceptados As Integer
            Get
                Return Total(ACEPTADOS)
            End Get
        End Property

        Public ReadOnly Property ZGetTotalRechazados As Integer
            Get
                Return Total(RECHAZADOS)
            End Get
        End Property

    End Class

End Namespace
