' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros

Namespace Util.Ficheros.Busquedas

    ''' <summary>
    ''' Walks a folder by the options and counts the files it looked at, accepted and refused.
    ''' </summary>
    Public Class BuscadorDeFicheros

        Public Property Opciones As New OpcionesDeBusqueda
        Public Property ContadoresFicheros As New DiccionarioContadores

        ''' <summary>
        ''' The accepted files under paramDirectorioInicial. A drive's root folder gives none unless
        ''' the options allow it; folders that can't be read are passed over.
        ''' </summary>
        Public Function Buscar(paramDirectorioInicial As String, paramToken As CancellationToken) As List(Of FileInfo)
            Dim encontrados As New List(Of FileInfo)
            ContadoresFicheros = New DiccionarioContadores
            Dim directorio As New DirectoryInfo(paramDirectorioInicial)
            If Not directorio.Exists Then Throw New DirectoryNotFoundException($"No existe el directorio [{paramDirectorioInicial}]")
            If directorio.Parent IsNot Nothing OrElse Opciones.PermitirDirectoriosRaizDeUnidades Then
                Explorar(directorio, encontrados, paramToken)
            End If
            Return encontrados
        End Function

        Private Sub Explorar(paramDirectorio As DirectoryInfo, paramEncontrados As List(Of FileInfo), paramToken As CancellationToken)
            paramToken.ThrowIfCancellationRequested()
            Try
                For Each fichero In paramDirectorio.GetFiles()
                    ContadoresFicheros.Sumar(DiccionarioContadores.TRATADOS)
                    If FicheroAceptado(fichero) Then
                        paramEncontrados.Add(fichero)
                        ContadoresFicheros.Sumar(DiccionarioContadores.ACEPTADOS)
                    Else
                        ContadoresFicheros.Sumar(DiccionarioContadores.RECHAZADOS)
                    End If
                Next
                If Opciones.PermitirBusquedasRecursivasEnSubdirectorios Then
                    For Each subdirectorio In paramDirectorio.GetDirectories()
                        If DirectorioAceptado(subdirectorio) Then Explorar(subdirectorio, paramEncontrados, paramToken)
                    Next
                End If
            Catch ex As UnauthorizedAccessException
                ' A folder that can't be read is passed over.
            End Try
        End Sub

        Private Function DirectorioAceptado(paramDirectorio As DirectoryInfo) As Boolean
            Return Permitido(paramDirectorio.Attributes, FileAttributes.Hidden, Opciones.PermitirDirectoriosOcultos) AndAlso
                   Permitido(paramDirectorio.Attributes, FileAttributes.ReadOnly, Opciones.PermitirDirectoriosReadOnly) AndAlso
                   (Opciones.PermitirDirectoriosVacios OrElse paramDirectorio.EnumerateFileSystemInfos().Any())
        End Function

        Private Function FicheroAceptado(paramFichero As FileInfo) As Boolean
            Dim longitud = paramFichero.Length
            Return Permitido(paramFichero.Attributes, FileAttributes.Hidden, Opciones.PermitirFicherosOcultos) AndAlso
                   Permitido(paramFichero.Attributes, FileAttributes.ReadOnly, Opciones.PermitirFicherosReadOnly) AndAlso
                   (Opciones.PermitirFicherosVacios OrElse longitud > 0) AndAlso
                   (Opciones.TamañoMaximo = 0 OrElse longitud <= Opciones.TamañoMaximo) AndAlso
                   (Opciones.TamañoMinimo = 0 OrElse longitud >= Opciones.TamañoMinimo)
        End Function

        Private Shared Function Permitido(paramAtributos As FileAttributes, paramAtributo As FileAttributes, paramPermitir As Boolean) As Boolean
            Return paramPermitir OrElse (paramAtributos And paramAtributo) = 0
        End Function

    End Class

End Namespace
