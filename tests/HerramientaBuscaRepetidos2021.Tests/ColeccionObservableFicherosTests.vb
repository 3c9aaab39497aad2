Imports HerramientaBuscaRepetidos2021.LayerModelo

Public Class ColeccionObservableFicherosTests
    Inherits PruebasConCarpeta

    Private Function Item(paramNombre As String, paramHash As String, paramSeleccionado As Boolean) As ItemUnFicheroConHash
        ' Only the path is used, so the file need not exist; the hash and selection are set by the
        ' initializer.
        Return New ItemUnFicheroConHash(Path.Combine(Carpeta, paramNombre)) With {.ValorMd5Hash = paramHash, .SeleccionadoParaBorrar = paramSeleccionado}
    End Function

    <Fact>
    Public Sub Add_ElMismoFicheroDosVeces_LoSustituyeEnSuSitio()
        ' The collection initializer calls Add for each item, so both list items and the later
        ' item go through the same Add.
        Dim coleccion As New ColeccionObservableFicheros From {Item("a.txt", "A", False), Item("b.txt", "A", False)}
        Dim otraVez = Item("a.txt", "B", False)
        ' a.txt is added again with a different hash; the collection must replace the item at
        ' index 0 instead of appending, so Count stays 2.
        coleccion.Add(otraVez)

        Assert.Equal(2, coleccion.Count)
        Assert.Same(otraVez, coleccion(0))
    End Sub

    <Fact>
    Public Sub Contajes_DelNodoDeLosSeleccionadosYUnSelectAll()
        Dim coleccion As New ColeccionObservableFicheros From {
            Item("1.txt", "A", True), Item("2.txt", "A", True), Item("3.txt", "A", False), Item("4.txt", "B", True)}

        ' The node of 3.txt is every item with hash "A": 1, 2 and 3 give 3, and two of them are
        ' selected. Across all hashes 1, 2 and 4 are selected, so 3, and UnSelectAll returns that
        ' same count of cleared items.
        Assert.Equal(3, coleccion.CountFicherosNodo(coleccion(2)))
        Assert.Equal(2, coleccion.CountFicherosSeleccionados(coleccion(2)))
        Assert.Equal(3, coleccion.CountTodosLosFicherosSeleccionados())
        Assert.Equal(3, coleccion.UnSelectAll())
        Assert.Equal(0, coleccion.CountTodosLosFicherosSeleccionados())
    End Sub

    <Fact>
    Public Sub BorrarElementosSeleccionados_LosQuitaDelDiscoYDeLaLista()
        ' These files are really written to disk, because the deletion must remove them from the
        ' folder as well as from the list.
        Dim borrado As New ItemUnFicheroConHash(Fichero("borrado.txt", Bytes("x"))) With {.SeleccionadoParaBorrar = True}
        Dim queda As New ItemUnFicheroConHash(Fichero("queda.txt", Bytes("x")))
        Dim coleccion As New ColeccionObservableFicheros From {borrado, queda}

        Assert.Equal(1, coleccion.BorrarElementosSeleccionadosParaBorrar())
        Assert.Same(queda, Assert.Single(coleccion))
        Assert.False(File.Exists(Path.Combine(Carpeta, "borrado.txt")))
        Assert.True(File.Exists(Path.Combine(Carpeta, "queda.txt")))
    End Sub

    <Fact>
    Public Sub IsEmpty_SoloParaElElementoVacio()
        ' Only the item from Empty() counts as empty; an item built on a real file does not.
        Assert.True(ItemUnFicheroConHash.Empty().IsEmpty())
        Assert.False(New ItemUnFicheroConHash(Fichero("a.txt", Bytes("a"))).IsEmpty())
    End Sub

End Class
