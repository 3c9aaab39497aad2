Imports System.Collections.ObjectModel
Imports System.Security.Cryptography
Imports Dll_Wpf_UC_Libreria_2020.Util.Ficheros.Busquedas
Imports HerramientaBuscaRepetidos2021.LayerModelo

Public Class InformeTests
    Inherits PruebasConCarpeta

    <Fact>
    Public Sub Imprimir_ListaLasOpcionesYLosGruposEnSuOrden()
        ' Two sizes, 2 and 4 bytes, each with a pair; the files are added in reverse name order,
        ' so any order in the report must come from its own sorting.
        Dim lista As New ObservableCollection(Of FileInfo) From {
            Fichero("b_pequeno.txt", Bytes("ab")), Fichero("a_pequeno.txt", Bytes("ab")),
            Fichero("b_grande.txt", Bytes("abcd")), Fichero("a_grande.txt", Bytes("abcd"))}
        Using busqueda As New BusquedaFicherosIguales(lista)
            busqueda.ExecuteTrabajo()
            ' Only TamañoMaximo is set in the options, and the temp folder is passed as the
            ' starting directory.
            Dim informe = MenuCompletoImprimirInforme.Imprimir(New OpcionesDeBusquedaVO With {.TamañoMaximo = 1234}, Carpeta, busqueda.ColeccionObservable)

            ' These are exact substrings, so the padding spaces in the report's labels must match
            ' as written.
            Assert.Contains($" - Directorio Inicial De Búsqueda               : [{Carpeta}]", informe)
            Assert.Contains(" - Tamaño máximo permitido         : [1234]", informe)
            ' Each file line shows the MD5 in uppercase hex and then the full path.
            Assert.Contains($" -- [{Digest(MD5.Create(), Bytes("abcd"))}] - [{Path.Combine(Carpeta, "a_grande.txt")}]", informe)
            ' Largest size first, then by full name.
            Dim posiciones = {"Grupo [1] con [2] ficheros", "a_grande.txt", "b_grande.txt", "Grupo [2] con [2] ficheros", "a_pequeno.txt", "b_pequeno.txt"}.Select(Function(t) informe.IndexOf(t)).ToList()
            ' IndexOf gives -1 for missing text, so every expected line must be present before the
            ' order is checked.
            Assert.DoesNotContain(-1, posiciones)
            ' The positions must already be ascending, so the report lists the 4-byte group before
            ' the 2-byte group, each sorted by name.
            Assert.Equal(posiciones.OrderBy(Function(p) p), posiciones)
        End Using
    End Sub

    <Fact>
    Public Sub NoImprimirNada_DaSuTexto()
        ' The literal must match the report text character for character.
        Assert.Contains("No existe ningún dato parea realizar el informe", MenuCompletoImprimirInforme.NoImprimirNada())
    End Sub

End Class
