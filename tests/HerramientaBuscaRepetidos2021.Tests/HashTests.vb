Imports System.Security.Cryptography
Imports System.Threading.Tasks
Imports HerramientaBuscaRepetidos2021.Util.Criptografia
Imports HerramientaBuscaRepetidos2021.Util.Criptografia.HashUtil2021

Public Class HashTests
    Inherits PruebasConCarpeta

    ''' <summary>
    ''' 8192 is two whole blocks of 4096, 10000 leaves a partial last block.
    ''' </summary>
    <Theory>
    <InlineData(8192, HashMetodosE.Md5Hash, "MD5")>
    <InlineData(10000, HashMetodosE.Sha256Hash, "SHA256")>
    Public Sub HashDeUnFichero_DaElDigestDeCryptography(paramLongitud As Integer, paramAlgoritmo As HashMetodosE, paramNombreAlgoritmo As String)
        ' The bytes cycle 0 to 250; a 251-byte cycle does not line up with the 4096-byte blocks,
        ' so a misplaced block would change the digest.
        Dim datos = Enumerable.Range(0, paramLongitud).Select(Function(i) CByte(i Mod 251)).ToArray()
        Using tarea As New HashDeUnFicheroCqsTask2021(Fichero("datos.bin", datos), paramAlgoritmo)
            tarea.ExecuteTrabajo()

            Assert.Equal(TaskStatus.RanToCompletion, tarea.TaskStatus)
            ' The expected digest comes from System.Security.Cryptography by name, as uppercase
            ' hex with no hyphens.
            Assert.Equal(Digest(HashAlgorithm.Create(paramNombreAlgoritmo), datos), tarea.ValorHashCalculado)
        End Using
    End Sub

    <Fact>
    Public Sub HashDeUnFichero_SinFicheroVacioOSinAlgoritmo_Deja0x0000()
        ' Three failing inputs: a missing file, a zero-length file, and no algorithm.
        Dim tareas = {New HashDeUnFicheroCqsTask2021(Path.Combine(Carpeta, "no_existe.bin"), HashMetodosE.Md5Hash),
                      New HashDeUnFicheroCqsTask2021(Fichero("vacio.bin", New Byte() {}), HashMetodosE.Md5Hash),
                      New HashDeUnFicheroCqsTask2021(Fichero("lleno.bin", Bytes("abc")), HashMetodosE.None)}
        For Each tarea In tareas
            tarea.ExecuteTrabajo()
            ' None of these throw; each leaves the "0x0000" value, ends Faulted and clears IsBusy.
            Assert.Equal("0x0000", tarea.ValorHashCalculado)
            Assert.Equal(TaskStatus.Faulted, tarea.TaskStatus)
            Assert.False(tarea.IsBusy)
            ' The loop is not in a Using block, so each task is disposed here.
            tarea.Dispose()
        Next
        Dim sinNombre = HashDeUnFicheroCqsTask2021.CreateNew()
        ' Unlike the cases above, a task with no file name lets ArgumentNullException escape
        ' ExecuteTrabajo, yet it must still end Faulted with IsBusy cleared.
        Assert.Throws(Of ArgumentNullException)(Sub() sinNombre.ExecuteTrabajo())
        Assert.Equal(TaskStatus.Faulted, sinNombre.TaskStatus)
        Assert.False(sinNombre.IsBusy)
    End Sub

    ''' <summary>
    ''' Past 2 GB the bytes done, block number times block size, no longer fit in an Integer. The
    ''' file is sparse, so it takes no room on disk.
    ''' </summary>
    <Fact>
    Public Sub HashDeUnFichero_MayorDe2GBConProgreso_Termina()
        Dim ruta = Path.Combine(Carpeta, "grande.bin")
        Using fichero As New FileStream(ruta, FileMode.CreateNew)
            ' The 2L keeps the sum in Long: 2147483647 + 2 gives 2147483649 bytes, one byte past
            ' 2^31.
            fichero.SetLength(Integer.MaxValue + 2L)
        End Using
        ' With 1 << 20 = 1048576-byte blocks the file is 2048 whole blocks plus 1 byte, and 2048 ×
        ' 1048576 = 2^31 is already past Integer.MaxValue. The progress argument makes the task
        ' compute these byte counts for its reports.
        Using tarea As New HashDeUnFicheroCqsTask2021(New FileInfo(ruta), HashMetodosE.Md5Hash, 1 << 20, New ProgresoAnotado, Nothing)
            tarea.ExecuteTrabajo()
            Assert.Equal(TaskStatus.RanToCompletion, tarea.TaskStatus)
        End Using
    End Sub

    ''' <summary>
    ''' A known MD5 vector; a blank string is not hashed.
    ''' </summary>
    <Theory>
    <InlineData("abc", "900150983CD24FB0D6963F7D28E17F72")>
    <InlineData("   ", "0x0000")>
    Public Sub HashDeUnaCadena_VectorConocidoYCadenaEnBlanco(paramCadena As String, paramEsperado As String)
        ' "abc" must give the known MD5 in uppercase hex; a string of spaces counts as blank and
        ' leaves "0x0000".
        Using tarea As New HashDeUnaCadenaCqs2021(paramCadena, HashMetodosE.Md5Hash)
            tarea.ExecuteTrabajo()
            Assert.Equal(paramEsperado, tarea.ValorHashCalculado)
        End Using
    End Sub

End Class
