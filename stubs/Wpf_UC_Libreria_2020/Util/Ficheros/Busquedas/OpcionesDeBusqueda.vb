' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Namespace Util.Ficheros.Busquedas

    ''' <summary>
    ''' The options of a file search. A size limit of 0 is not applied.
    ''' </summary>
    Public Class OpcionesDeBusquedaVO
        Public Property PermitirBusquedasRecursivasEnSubdirectorios As Boolean = True
        Public Property PermitirDirectoriosRaizDeUnidades As Boolean = True
        Public Property PermitirDirectoriosReadOnly As Boolean = True
        Public Property PermitirDirectoriosOcultos As Boolean = False
        Public Property PermitirDirectoriosVacios As Boolean = True
        Public Property PermitirFicherosReadOnly As Boolean = True
        Public Property PermitirFicherosOcultos As Boolean = False
        Public Property PermitirFicherosVacios As Boolean = False
        Public Property TamañoMaximo As Long
        Public Property TamañoMinimo As Long
    End Class

    ''' <summary>
    ''' The options a search control works with; ToVO gives a copy of their values as they are now.
    ''' </summary>
    Public Class OpcionesDeBusqueda
        Inherits OpcionesDeBusquedaVO

        Public Function ToVO() As OpcionesDeBusquedaVO
            Return CType(Me.MemberwiseClone(), OpcionesDeBusquedaVO)
        End Function
    End Class

End Namespace
