' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Imports System.Collections
Imports System.ComponentModel

Namespace Util.Interfaces

    ''' <summary>
    ''' Base of the models: property change and data error notification, and the Dispose pattern.
    ''' </summary>
    Public Class ImplementacionINotifyDataErrorInfo
        Implements INotifyPropertyChanged, INotifyDataErrorInfo, IDisposable

        Private ReadOnly campoErrores As New Dictionary(Of String, List(Of String))

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

        Protected Sub OnPropertyChanged(paramNombrePropiedad As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(paramNombrePropiedad))
        End Sub

        ''' <summary>
        ''' Replaces the errors of a property; an empty list clears them.
        ''' </summary>
        Protected Sub SetErrores(paramNombrePropiedad As String, paramErrores As List(Of String))
            If paramErrores Is Nothing OrElse paramErrores.Count = 0 Then
                campoErrores.Remove(paramNombrePropiedad)
            Else
                campoErrores(paramNombrePropiedad) = paramErrores
            End If
            RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(paramNombrePropiedad))
        End Sub

        Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
            Get
                Return campoErrores.Count > 0
            End Get
        End Property

        Public Function GetErrors(paramNombrePropiedad As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
            Dim errores As List(Of String) = Nothing
            If paramNombrePropiedad IsNot Nothing AndAlso campoErrores.TryGetValue(paramNombrePropiedad, errores) Then Return errores
            Return New List(Of String)
        End Function

#Region "IDisposable Support"
        Public ReadOnly Property IsDisposed As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.IsDisposed Then
                Me._IsDisposed = True
                campoErrores.Clear()
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
