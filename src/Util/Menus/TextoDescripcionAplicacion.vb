Imports System.Globalization
Imports System.IO

Namespace Util.Menus
    ''' <summary>
    ''' Keeps the application's description as one shared, lazily built string. No instance state is
    ''' used, so every caller gets the same text.
    ''' </summary>
    Public Class TextoDescripcionAplicacion

#Region "Propiedades"
        ''' <summary>
        ''' Built on the first call to GetDescripcion. Later calls return the cached string.
        ''' </summary>
        Private Shared campoTextoDescripcion As String

        ''' <summary>
        ''' Devueleve el texto de descripción de la aplicación
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetDescripcion() As String
            ' Only an empty or whitespace cache triggers the text build.
            If String.IsNullOrWhiteSpace(campoTextoDescripcion) Then
                ' The culture affects only formatting of non-string values, and every write here
                ' is a literal. Using disposes the writer once the text has been captured.
                Using swTextDescripcionAplicacion = New StringWriter(CultureInfo.CurrentCulture)

                    ' WriteLine appends Environment.NewLine, so the text opens with an empty line
                    ' and every line ends with the platform newline.
                    swTextDescripcionAplicacion.WriteLine("")
                    swTextDescripcionAplicacion.WriteLine("============================================")
                    swTextDescripcionAplicacion.WriteLine(" Herramienta búsqueda de ficheros repetidos ")
                    swTextDescripcionAplicacion.WriteLine("============================================")
                    swTextDescripcionAplicacion.WriteLine("")
                    swTextDescripcionAplicacion.WriteLine("Esta herramienta esta diseñada para buscar y eliminar los ficheros repetidos de nuestro ordenador")
                    swTextDescripcionAplicacion.WriteLine("")

                    swTextDescripcionAplicacion.WriteLine("Busca los ficheros en el directorio seleccionado, ")
                    swTextDescripcionAplicacion.WriteLine("a continuación los ordena por el tamaño,")
                    swTextDescripcionAplicacion.WriteLine("y de aquellos grupos que haya dos o mas ficheros con el mismo tamaño, calcula su valor Hash")
                    swTextDescripcionAplicacion.WriteLine("")

                    swTextDescripcionAplicacion.WriteLine("Después ordena los ficheros por su valor Hash, y aquellos ficheros que")
                    swTextDescripcionAplicacion.WriteLine("tengan el mismo valor Hash son iguales, aunque estén en otro directorio")
                    swTextDescripcionAplicacion.WriteLine("y se muestran en la ventana agrupados")
                    swTextDescripcionAplicacion.WriteLine("")

                    swTextDescripcionAplicacion.WriteLine("La herramienta permite ver el contenido de cada fichero, y también su borrado definitivo")

                    swTextDescripcionAplicacion.WriteLine("-----------------------------------")
                    swTextDescripcionAplicacion.WriteLine("Zaragoza a 4 de marzo del 2021")

                    ' --- Barcamos al cadena
                    swTextDescripcionAplicacion.Flush()
                    ' The text is captured before the Using block disposes the writer, so the
                    ' cached string stays valid afterwards.
                    campoTextoDescripcion = swTextDescripcionAplicacion.ToString
                End Using
            End If
            ' The built text always contains visible characters, so once it is cached the
            ' whitespace check fails and later calls skip the build.
            Return campoTextoDescripcion
        End Function
#End Region '"Propiedades"

    End Class
End Namespace
