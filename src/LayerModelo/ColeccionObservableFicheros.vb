Imports System.Collections.ObjectModel
Imports Dll_Wpf_UC_Libreria_2020.Util.NomFic
Namespace LayerModelo
''' <summary>
''' Esta coleccion de ficheros lo que nos va a asegurar es que siempre existe un uniuco item en la coleccion para
''' representar a un mismo fichero. Esta claro que los item son libres para ser inicializados pero a la hora de ponerse
''' en la coleccion, aqui solo se va a poder insertar con la funcion Add() un unico y dierente elemento.
''' </summary>
    Public Class ColeccionObservableFicheros
        Inherits ObservableCollection(Of ItemUnFicheroConHash)
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' These constructors copy the source as given without going through Add, so duplicate file
        ''' names in it are kept.
        ''' </summary>
        Public Sub New(paramCollection As IEnumerable(Of ItemUnFicheroConHash))
            MyBase.New(paramCollection)
        End Sub
        Public Sub New(paramList As List(Of ItemUnFicheroConHash))
            MyBase.New(paramList)
        End Sub
#Region "Add & Update"
        ''' <summary>
        ''' Añade un nuevo fichero con su Hash a la coleccion actual de ficheros:
        ''' - Si existe ya, se actualiza su valor Hash.
        ''' - Si no existe, lógicamente se incorpora como un nuevo elemento de la coleccion.
        ''' </summary>
        ''' <param name="paramItemFicheroNuevo">Nuevo elemento item fichero-Hash a incluir en la colección</param>
        Public Sub Add(paramItemFicheroNuevo As ItemUnFicheroConHash)
            ' This Add hides the base Add without overriding it. Calls made through a
            ' Collection(Of T), IList or ICollection reference reach the base Add and skip the
            ' duplicate check, as Insert does.
            UpdateFichero(paramItemFicheroNuevo)
        End Sub
        ''' <summary>
        ''' Actualiza un nuevo fichero con su Hash a la coleccion de ficheros:
        ''' La unica posibilidad de razon de llamada a esta funcion, es que el fichero ya exista y tanto la ruta, como el valor
        ''' del hash coincidan en ambos. Basicamente lo pongo asi para hacer una llamada ya cuando estoy seguro de que el el mismo
        ''' fichero.
        ''' </summary>
        ''' <param name="paramItemFicheroNuevo">nuevo item del fichero a buscar y actualizar</param>
        Public Sub UpdateFichero(paramItemFicheroNuevo As ItemUnFicheroConHash)
            '1- Comparamos los nombres
            '2- Hacemos un bucle for para buscarlo, notese que NombreDeFichero2020 hereda de object y por tanto, plenamente
            ' utilizable con el metodo estático

            Dim MiNuevoNomFichCompleto As NombreDeFichero2020 = paramItemFicheroNuevo.NombreCompletoFichero
            Dim NomFichCompletoWhile As NombreDeFichero2020
            ' The index starts at -1 and is incremented before each comparison, so after Exit For
            ' it is the position of the match. On an empty collection CoincideElFichero keeps its
            ' default False.
            Dim IxCoincide As Integer = -1
            Dim CoincideElFichero As Boolean
            For Each ItemFicheroWhile In Me
                IxCoincide += 1
                NomFichCompletoWhile = ItemFicheroWhile.NombreCompletoFichero
                CoincideElFichero = NombreDeFichero2020.Equals(MiNuevoNomFichCompleto, NomFichCompletoWhile)

                If CoincideElFichero Then
                    Exit For
                End If
            Next

            ' SetItem keeps the existing position and raises a Replace notification instead of
            ' Add.
            If CoincideElFichero Then
                MyBase.SetItem(IxCoincide, paramItemFicheroNuevo)
            Else
                MyBase.Add(paramItemFicheroNuevo)
            End If
        End Sub
#End Region
#Region "Contaje sencillo de repetidos"
        ''' <summary>
        ''' Cuenta cuantos ficheros existen ya con ese mismo hash. Hay una una escepcion de importancia. Si esta vacio el
        ''' campo del valor del Md5Hash, no puede partir de el, la busqueda. si esta vacío, no encontrará jamas el valor.
        ''' </summary>
        ''' <param name="paramFichero"></param>
        ''' <returns></returns>
        Public Function CountFicherosNodo(paramFichero As ItemUnFicheroConHash) As Integer
            Dim ValorHashFichero As String = paramFichero.ValorMd5Hash
            Dim ContaRepetidos As Integer = 0
            ' Only a blank hash returns 0. The default "0x0000" from Reset is not blank, so items
            ' never hashed all match each other: three fresh items each count 3. The item itself
            ' is counted when it is in the collection, and the comparison is ordinal and
            ' case-sensitive.
            If Not String.IsNullOrWhiteSpace(ValorHashFichero) Then
                For Each ItemWhile In Me
                    If String.Equals(ItemWhile.ValorMd5Hash, ValorHashFichero) Then
                        ContaRepetidos += 1
                    End If
                Next
            End If
            Return ContaRepetidos
        End Function
        ''' <summary>
        ''' Cuenta cuantos de los ficheros que hay actualmente seleccionados.
        ''' </summary>
        ''' <param name="paramFichero"></param>
        ''' <returns></returns>
        Public Function CountFicherosSeleccionados(paramFichero As ItemUnFicheroConHash) As Integer
            ' Only items that share the given hash and are marked are counted, and a blank hash
            ' returns 0.
            Dim ValorHashFichero As String = paramFichero.ValorMd5Hash
            Dim ContaRepetidos As Integer = 0
            If Not String.IsNullOrWhiteSpace(ValorHashFichero) Then
                For Each ItemWhile In Me
                    If String.Equals(ItemWhile.ValorMd5Hash, ValorHashFichero) Then
                        If ItemWhile.SeleccionadoParaBorrar Then
                            ContaRepetidos += 1
                        End If
                    End If
                Next
            End If
            Return ContaRepetidos
        End Function
        ''' <summary>
        ''' Cuenta los ficheros actualmente Seleccionados , sin mirar repetidos.
        ''' </summary>
        ''' <returns></returns>
        Public Function CountTodosLosFicherosSeleccionados() As Integer
            Dim ContaSeleccionados As Integer = 0
            For Each ItemWhile As ItemUnFicheroConHash In Me
                If ItemWhile.SeleccionadoParaBorrar Then
                    ContaSeleccionados += 1
                End If
            Next
            Return ContaSeleccionados
        End Function
        ''' <summary>
        ''' Deselecciona todos los ficheros en la coleccion. Evidentemente sin mirar si estan repetidos o no. devolvera el
        ''' total de ficheros que se han dejado de estar seleccionados.
        ''' </summary>
        ''' <returns></returns>
        Public Function UnSelectAll() As Integer
            ' Only items that actually change are counted, and each change raises PropertyChanged
            ' for that item.
            Dim ContaUnSelected As Integer = 0
            For Each ItemWhile As ItemUnFicheroConHash In Me
                If ItemWhile.SeleccionadoParaBorrar Then
                    ItemWhile.SeleccionadoParaBorrar = False
                    ContaUnSelected += 1
                End If
            Next
            Return ContaUnSelected
        End Function
        Public Function BorrarElementosSeleccionadosParaBorrar() As Integer
            Dim ContaBorrado As Integer = 0
            ' The query is deferred, so it is copied with ToList first. Removing items while
            ' enumerating the collection itself would throw InvalidOperationException.
            Dim ConsultaAEliminar = From aFile In Me
                                    Where aFile.SeleccionadoParaBorrar
                                    Select aFile
            Dim ListaAEliminar = ConsultaAEliminar.ToList

            Dim Elem = ListaAEliminar.Count
            ' Items are taken from a separate list, so walking backwards is not needed for
            ' indexing, and any order removes the same items.
            For ix = Elem To 1 Step -1
                Dim aItemBorrar = ListaAEliminar(ix - 1)
                ' Each file is deleted before its item is removed. If Delete throws, the exception
                ' leaves the method, that item stays listed, and items handled earlier are already
                ' gone from both disk and collection. Every marked item must have a file name
                ' here.
                aItemBorrar.NombreCompletoFichero.NombreFicheroFileInfo.Delete()
                MyBase.Remove(aItemBorrar)
                ContaBorrado += 1
            Next
            ConsultaAEliminar = Nothing
            ListaAEliminar.Clear()
            ListaAEliminar = Nothing
            Return ContaBorrado
        End Function

#End Region
    End Class
End Namespace
