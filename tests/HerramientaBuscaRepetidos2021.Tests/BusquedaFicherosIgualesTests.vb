Imports System.Collections.ObjectModel
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Threading.Tasks
Imports HerramientaBuscaRepetidos2021.LayerModelo

Public Class BusquedaFicherosIgualesTests
    Inherits PruebasConCarpeta

    ''' <summary>
    ''' Three copies of one content, two files of one size with different contents, and one file
    ''' of a size of its own.
    ''' </summary>
    Private Function ListaDePrueba() As ObservableCollection(Of FileInfo)
        ' Sizes are 18, 18, 18, 4, 4 and 10 bytes. The two 4-byte files share a size but not a
        ' hash, and the 10-byte file has no size match, so only the three copies should form a
        ' group.
        Return New ObservableCollection(Of FileInfo) From {
            Fichero("copia1.txt", Bytes("contenido repetido")), Fichero("copia2.txt", Bytes("contenido repetido")),
            Fichero("copia3.txt", Bytes("contenido repetido")), Fichero("mismo_tamano1.txt", Bytes("AAAA")),
            Fichero("mismo_tamano2.txt", Bytes("BBBB")), Fichero("unico.txt", Bytes("sin pareja"))}
    End Function

    <Fact>
    Public Sub ExecuteTrabajo_AgrupaLasCopiasPorTamanoYHash()
        Dim progreso As New ProgresoAnotado
        ' Nothing for the token gives the default CancellationToken, which is never cancelled.
        Using busqueda As New BusquedaFicherosIguales(ListaDePrueba(), progreso, Nothing)
            busqueda.ExecuteTrabajo()

            Assert.Equal(TaskStatus.RanToCompletion, busqueda.TaskStatus)
            ' One group holding the three copies; the 4-byte pair must not count as a group.
            Assert.Equal(1, busqueda.ContadorDeGrupos)
            Assert.Equal(3, busqueda.ContadorDeFicherosRepetidos)
            ' The result order is not asserted, so the names are sorted before they are compared.
            Assert.Equal({"copia1.txt", "copia2.txt", "copia3.txt"}, busqueda.ColeccionObservable.Select(Function(i) i.NombreCompletoFichero.Name).OrderBy(Function(n) n))
            Dim md5Esperado = Digest(MD5.Create(), Bytes("contenido repetido"))
            Assert.All(busqueda.ColeccionObservable, Sub(i) Assert.Equal(md5Esperado, i.ValorMd5Hash))
            ' The run must report this step by this exact text through the progress passed in.
            Assert.Contains("Comprobación lista agrupada ficheros con mismo hash", progreso.Textos)
        End Using
    End Sub

    <Fact>
    Public Sub ListaVacia_NoSeEjecutaYDejaElResultadoAnterior()
        ' Built without progress or token, and the first run fills the results that the rest of
        ' the test expects to stay.
        Using busqueda As New BusquedaFicherosIguales(ListaDePrueba())
            busqueda.ExecuteTrabajo()
            busqueda.ListaInicialFicheros = New ObservableCollection(Of FileInfo)

            ' With an empty list CanExecute is false, and the second ExecuteTrabajo must then
            ' leave the status, the 3 items and the group count from the first run untouched.
            Assert.False(busqueda.CanExecute())
            busqueda.ExecuteTrabajo()
            Assert.Equal(TaskStatus.RanToCompletion, busqueda.TaskStatus)
            Assert.Equal(3, busqueda.ColeccionObservable.Count)
            Assert.Equal(1, busqueda.ContadorDeGrupos)
        End Using
    End Sub

    <Fact>
    Public Sub TokenCancelado_TerminaCanceled()
        Using fuente As New CancellationTokenSource
            ' The token is cancelled before the search is built, so the work starts on an already
            ' cancelled token.
            fuente.Cancel()
            Using busqueda As New BusquedaFicherosIguales(ListaDePrueba(), New ProgresoAnotado, fuente.Token)
                busqueda.ExecuteTrabajo()

                ' A cancelled run ends as Canceled with no results and must still clear IsBusy.
                Assert.Equal(TaskStatus.Canceled, busqueda.TaskStatus)
                Assert.Empty(busqueda.ColeccionObservable)
                Assert.False(busqueda.IsBusy)
            End Using
        End Using
    End Sub

End Class
