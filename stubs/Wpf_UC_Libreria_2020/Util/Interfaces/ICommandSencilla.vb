' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Namespace Util.Interfaces

    ''' <summary>
    ''' A command without parameters: whether it can run, the work itself, and the notice that the
    ''' first has changed.
    ''' </summary>
    Public Interface ICommandSencilla
        Event CanExecuteChanged As EventHandler
        Function CanExecute() As Boolean
        Sub ExecuteTrabajo()
    End Interface

End Namespace
