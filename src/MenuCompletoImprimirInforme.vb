Option Strict On
Option Explicit On
Option Infer Off

Imports Dll_Wpf_UC_Libreria_2020.Util.Ficheros
Imports HerramientaBuscaRepetidos2021.LayerModelo
Imports System.Globalization

''' <summary>
''' Clase que va a imprimir, un informe de texto mostrando los ficheros que tenemos agrupados por el 
''' mismo HASH 
''' La idea es pasarla a proyectos de libreria y asi poderla reutilizar, o bien sobre cargar la funcion
''' </summary>
Public Class MenuCompletoImprimirInforme

    ''' <summary>
    ''' Funcion que va a imprimir un informe de los ficheros que se hay agrupado por el mismo hash.
    ''' Los datos se muestran en un bloc de notas.
    ''' 
    ''' --
    ''' 
    ''' 
    ''' 1. INformar por que directorio ha comenzado el seacheo de ficheros
    ''' 2. Indicar los flages de muestra usados en la busqueda 
    ''' 
    ''' </summary>
    ''' <param name="paramObjOpcionesVO">Opciones con las que se va a realizar el informe. Si permite Busquedas recursivas o no, tamaños máximos y minimos</param>
    Public Shared Function Imprimir(ByRef paramObjOpcionesVO As Dll_Wpf_UC_Libreria_2020.Util.Ficheros.Busquedas.OpcionesDeBusquedaVO,
                                    ByRef paramDirectorioInicialString As String,
                                    ByRef paramColeccionObservable As ColeccionObservableFicheros) As String
        ' El nombre del directorio, muestra el texto asociado a la unidad.

        Dim datosColeccion As IEnumerable(Of ItemUnFicheroConHash) = From aFile In paramColeccionObservable
                                                                     Order By aFile.NombreCompletoFichero.FullName() Ascending
                                                                     Order By aFile.NombreCompletoFichero.NombreFicheroFileInfo.Length Descending

        ' Only hashes shared by two or more files are kept, so unique files never appear. Because
        ' Enumerable.OrderBy is stable, the second Order By leaves the files sorted by size
        ' descending, with ties by full name ascending. Groups follow the first appearance of each
        ' hash in that order, and each group keeps that order too.
        Dim grupos As IEnumerable(Of IEnumerable(Of ItemUnFicheroConHash)) = From aFile In datosColeccion
                                                                             Group By ValorMd5Hash = aFile.ValorMd5Hash Into grupoMismoHash = Group
                                                                             Where grupoMismoHash.Count >= 2
                                                                             Select grupoMismoHash

        ' Runs the query once before writing starts. An empty collection still produces the full
        ' settings block, followed by a listing with no groups.
        Dim gruposLista As List(Of IEnumerable(Of ItemUnFicheroConHash)) = grupos.ToList()

        Dim bufferInforme As String
        ' The current culture decides how the size values are formatted in the text.
        Using objWriter As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
            objWriter.WriteLine("----")
            objWriter.WriteLine("Listado de ficheros repetidos, agrupados  por el mimo Hash")
            objWriter.WriteLine("----")
            objWriter.WriteLine("Parámetros de búsqueda de ficheros")
            ' Width 35 only pads labels shorter than 35 characters. These labels are longer, so
            ' they line up through their own trailing spaces, while the shorter size labels are
            ' padded to 35.
            objWriter.WriteLine("{0,-35}: [{1}]", " - Directorio Inicial De Búsqueda               ", paramDirectorioInicialString)
            objWriter.WriteLine("----")
            objWriter.WriteLine("{0,-35}: [{1}]", " - Buscar (recursivamente) En Subdirectorios    ", paramObjOpcionesVO.PermitirBusquedasRecursivasEnSubdirectorios)
            objWriter.WriteLine("{0,-35}: [{1}]", " - Permitir Directorios Raíz De Unidades        ", paramObjOpcionesVO.PermitirDirectoriosRaizDeUnidades)
            objWriter.WriteLine("{0,-35}: [{1}]", " - Permitir Directorios ReadOnly                ", paramObjOpcionesVO.PermitirDirectoriosReadOnly)
            objWriter.WriteLine("{0,-35}: [{1}]", " - Permitir Directorios Ocultos                 ", paramObjOpcionesVO.PermitirDirectoriosOcultos)
            objWriter.WriteLine("{0,-35}: [{1}]", " - Permitir Directorios Vacíos                  ", paramObjOpcionesVO.PermitirDirectoriosVacios)
            objWriter.WriteLine("----")
            objWriter.WriteLine("{0,-35}: [{1}]", " - Permitir Ficheros ReadOnly                   ", paramObjOpcionesVO.PermitirFicherosReadOnly)
            objWriter.WriteLine("{0,-35}: [{1}]", " - Permitir Ficheros Ocultos                    ", paramObjOpcionesVO.PermitirFicherosOcultos)
            objWriter.WriteLine("{0,-35}: [{1}]", " - Permitir Ficheros Vacíos                     ", paramObjOpcionesVO.PermitirFicherosVacios)
            objWriter.WriteLine("----")
            objWriter.WriteLine("{0,-35}: ", " - Observación, un tamaño máximo=0, y/o mínimo = 0, no se trata  ")
            objWriter.WriteLine("{0,-35}: [{1}]", " - Tamaño máximo permitido  ", paramObjOpcionesVO.TamañoMaximo)
            objWriter.WriteLine("{0,-35}: [{1}]", " - Tamaño mínimo permitido  ", paramObjOpcionesVO.TamañoMinimo)
            objWriter.WriteLine("----")
            objWriter.WriteLine("----")
            objWriter.WriteLine("----")
            objWriter.WriteLine("Listado agrupado de ficheros")
            Dim iGrupoContador As Integer = 0
            For Each itemGrupoActual As IEnumerable(Of ItemUnFicheroConHash) In gruposLista
                objWriter.WriteLine("----")
                objWriter.WriteLine("----")
                iGrupoContador += 1
                ' Group numbers start at 1 and follow the order of gruposLista.
                objWriter.WriteLine("Grupo [{0}] con [{1}] ficheros ", iGrupoContador, itemGrupoActual.Count)
                For Each aFichero As ItemUnFicheroConHash In itemGrupoActual
                    ' The hash is left-aligned in 32 columns, the length of an MD5 value written
                    ' as hex.
                    objWriter.WriteLine(" -- [{0,-32}] - [{1}]", aFichero.ValorMd5Hash, aFichero.NombreCompletoFichero.FullName)
                Next
            Next
            objWriter.WriteLine("----")
            objWriter.WriteLine(" /Eof informe")
            objWriter.Flush()
            bufferInforme = objWriter.ToString()
        End Using
        ' Besides being shown in Notepad, the same text is returned so the caller can reuse it.
        Dll_Wpf_UC_Libreria_2020.Util.Lanzar.WpfLanzarNotepad.MostarTextoToNotePad(bufferInforme)
        Return bufferInforme

    End Function

    ''' <summary>
    ''' Imprimir cuando no existe nada.
    ''' </summary>
    Public Shared Function NoImprimirNada() As String

        ' Uses the same header as Imprimir, so both reports start alike when there is nothing to
        ' list.
        Dim bufferInforme As String
        Using objWriter As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
            objWriter.WriteLine("----")
            objWriter.WriteLine("Listado de ficheros repetidos, agrupados  por el mimo Hash")
            objWriter.WriteLine("----")
            objWriter.WriteLine("No existe ningún dato parea realizar el informe")
            objWriter.WriteLine("----")
            objWriter.WriteLine(" /Eof informe")
            objWriter.Flush()
            bufferInforme = objWriter.ToString()
        End Using
        Dll_Wpf_UC_Libreria_2020.Util.Lanzar.WpfLanzarNotepad.MostarTextoToNotePad(bufferInforme)
        Return bufferInforme

    End Function


End Class
