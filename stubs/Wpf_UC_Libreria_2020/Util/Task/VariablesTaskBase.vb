' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros

Namespace Util.Task

    ''' <summary>
    ''' State shared by the program's tasks: status, busy flag, progress reporter, cancellation
    ''' token and the progress values they report.
    ''' </summary>
    Public Class VariablesTaskBase
        Implements IDisposable

        Public Property TaskStatus As TaskStatus
        Public Property IsBusy As Boolean
        Public Property Progress As IProgress(Of PorcentajeRealizadoEventArgs)
        Public Property TokenCancelacion As CancellationToken
        Public Property ProcentajeEvent As PorcentajeRealizadoEventArgs

        Protected campoPorcentajeValor100x100Trabajo As Long
        Protected campoPorcentajeTareaRealizada As Long
        Protected campoPorcentajeTextoInformacion As String

        Protected Sub New()
            Me.New(Nothing, Nothing)
        End Sub

        Protected Sub New(paramProgress As IProgress(Of PorcentajeRealizadoEventArgs), paramTokenCancelacion As CancellationToken)
            Progress = paramProgress
            TokenCancelacion = paramTokenCancelacion
            TaskStatus = TaskStatus.Created
            ProcentajeEvent = New PorcentajeRealizadoEventArgs(0, 100, String.Empty)
        End Sub

#Region "IDisposable Support"
        Public ReadOnly Property IsDisposed As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.IsDisposed Then
                Me._IsDisposed = True
                Progress = Nothing
                ProcentajeEvent = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
