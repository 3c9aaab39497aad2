' Supplies shared pieces for WPF view models: an event-args type that carries a command's
' parameter together with any exception it raised, a base model whose Dispose runs its cleanup
' only once, and an ICommand that delegates to an action and a predicate. DelegateCommand keeps no
' list of its own listeners. Subscribers go straight to CommandManager.RequerySuggested, so WPF
' drives when CanExecute is asked again.
Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces

Public Class DelegateCommandEjecutadoEventArgs
    Inherits EventArgs

    Private _ex As Exception = Nothing
    Private _parameter As Object = Nothing

    Public ReadOnly Property [Exception] As Object     ' nos devuelve la referencia del objeto

        Get
            Return _ex
        End Get


    End Property

    Public ReadOnly Property Parameter As Object       ' nos devuelve la referencia del objeto
        Get
            Return _parameter
        End Get
    End Property

    ''' <summary>
    ''' True exactly when no exception was passed to the constructor, so a run that finished without
    ''' error is reported by passing Nothing as ex.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            If _ex Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Sub New(parameter As Object, ex As Exception)
        _ex = ex
        _parameter = parameter
    End Sub

End Class

Public Class ModeloBase
    Inherits ImplementacionINotifyDataErrorInfo


    Protected Sub New()
        MyBase.New()

    End Sub

#Region "IDisposable Support"

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The flag is set before the base call, so a second Dispose returns at once and the base
        ' cleanup runs a single time.
        If Not Me.disposedValue Then
            Me.disposedValue = True
            If disposing Then
            End If

            MyBase.Dispose(True)
        End If
    End Sub
    Private disposedValue As Boolean ' To detect redundant calls
#End Region '"IDisposable Support"

End Class

''' <summary>
''' ICommand built from the action that executes it and the function that says whether it can
''' execute. WPF asks CanExecute again whenever the CommandManager suggests it.
''' </summary>
Public Class DelegateCommand
    Implements Input.ICommand, IDisposable

    Private campoExecute As Action(Of Object)
    Private campoCanExecute As Func(Of Object, Boolean)

    Public Property ComandoNombre As String
    Public Property ComandoDescripcion As String
    Public Property KeyGesture As Input.KeyGesture

    Public Sub New(paramExecute As Action(Of Object), paramCanExecute As Func(Of Object, Boolean))
        campoExecute = paramExecute
        campoCanExecute = paramCanExecute
    End Sub

    Public Custom Event CanExecuteChanged As EventHandler Implements Input.ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            ' Handlers are stored on the static CommandManager event, not on this instance, so
            ' removing one must go through the same event.
            AddHandler Input.CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler Input.CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
            ' Raising the event only asks WPF to requery every command; sender and e are ignored.
            Input.CommandManager.InvalidateRequerySuggested()
        End RaiseEvent
    End Event

    Public Function CanExecute(parameter As Object) As Boolean Implements Input.ICommand.CanExecute
        ' A command built without a predicate, or one already disposed, is always enabled.
        Return campoCanExecute Is Nothing OrElse campoCanExecute(parameter)
    End Function

    Public Sub Execute(parameter As Object) Implements Input.ICommand.Execute
        ' After Dispose the action is Nothing, so Execute then silently does nothing.
        campoExecute?.Invoke(parameter)
    End Sub

#Region "IDisposable Support"
    Protected Overridable Sub Dispose(disposing As Boolean)
        campoExecute = Nothing
        campoCanExecute = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
