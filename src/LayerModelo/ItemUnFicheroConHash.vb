Imports Dll_Wpf_UC_Libreria_2020
Imports Dll_Wpf_UC_Libreria_2020.Util.NomFic
Imports HerramientaBuscaRepetidos2021.Util.Criptografia
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Globalization

Namespace LayerModelo
''' <summary>
''' Elemento estructura de datos para mantener una pareja de ficheros nombre y su hash
''' Su estructrua de datos, es simple pero en contraposicion a una cadena , si que tiene
''' implementado el notifyPropertyChanged, lo hemos heredao del Modelo Base
''' </summary>
    Public Class ItemUnFicheroConHash
        Inherits ModeloBase
#Region "Construtores basicos"
        ''' <summary>
        ''' Evitamos que se pueda crear el elemento por defecto con New
        ''' </summary>
        Protected Sub New()
            Me.Reset()
        End Sub
        ''' <summary>
        ''' The parameterless constructor is Protected, so outside derived classes this is the only
        ''' way to get an item without a file name.
        ''' </summary>
        Public Shared Function CreateNew() As ItemUnFicheroConHash
            Return New ItemUnFicheroConHash
        End Function
        ''' <summary>
        ''' Constructor que recibe el nombre completo de fichero como cadena de texto 
        ''' </summary>
        ''' <param name="paramNombreCompletoFicheroString"></param>
        Public Sub New(paramNombreCompletoFicheroString As String)
            ' Me.New runs Reset first, so the name assigned next replaces its Nothing while the
            ' hash stays "0x0000" until it is set.
            Me.New
            Dim ficDatos As New NombreDeFichero2020(paramNombreCompletoFicheroString)
            Me.NombreCompletoFichero = ficDatos
        End Sub
        ''' <summary>
        ''' Contructor que recibe el nombre completo de fichero como fileInfo
        ''' </summary>
        ''' <param name="paramNombreCompletoFicheroFI"></param>
        Public Sub New(paramNombreCompletoFicheroFI As FileInfo)
            Me.New
            Dim ficDatos As New NombreDeFichero2020(paramNombreCompletoFicheroFI)
            Me.NombreCompletoFichero = ficDatos
        End Sub
#End Region
#Region "Propiedades publicas del elemento"
        ''' <summary>
        ''' Despues de mirar un poco en la documentación y ver la "indescifrable" estructura  
        ''' que hay detras y tal, al final he decidido ser sencillo y practico.
        ''' - Mantolo muy controlado unicamente por el notifyPropertyChanged. Primera decision 
        '''   y mas imnportante.
        ''' - No he visto la necesidad de poner en esta clase un evento. Segundo paso
        ''' </summary>
        ''' 
        Public Event NombreFicheroChanged As EventHandler(Of EventArgs)
        ''' <summary>
        ''' Lanza un evento de montanosa, para quien quiera saberlo.
        ''' </summary>
        ''' <param name="sender">quien lanza el evento</param>
        ''' <param name="e">argumento del evento, vacio</param>
        Protected Sub OnNombreFicheroChanged(sender As Object, e As EventArgs)
            ' The NombreCompletoFichero setter raises only PropertyChanged. This event fires only
            ' where these helpers are called.
            RaiseEvent NombreFicheroChanged(sender, e)
        End Sub
        Protected Sub OnNombreFicheroChanged()
            RaiseEvent NombreFicheroChanged(Me, New EventArgs)
        End Sub

        Private campoNombreCompletoFichero As NombreDeFichero2020
        Public Property NombreCompletoFichero As NombreDeFichero2020
            Get
                Return campoNombreCompletoFichero
            End Get
            Set(value As NombreDeFichero2020)
                If Not NombreDeFichero2020.Equals(value, campoNombreCompletoFichero) Then
                    campoNombreCompletoFichero = value
                    OnPropertyChanged("NombreCompletoFichero")
                End If
            End Set
        End Property

        Private campoSeleccionadoParaBorrar As Boolean
        Public Property SeleccionadoParaBorrar As Boolean
            Get
                Return campoSeleccionadoParaBorrar
            End Get
            Set(value As Boolean)
                If Not Object.Equals(value, campoSeleccionadoParaBorrar) Then
                    campoSeleccionadoParaBorrar = value
                    OnPropertyChanged("SeleccionadoParaBorrar")
                End If
            End Set
        End Property

        Private campoValorMd5Hash As String
        ''' <summary>
        ''' Guarda el valor MD5 Hash del fichero.
        ''' </summary>
        Public Property ValorMd5Hash As String
            Get
                Return campoValorMd5Hash
            End Get
            Set(value As String)
                ' String.Equals here is ordinal and case-sensitive, so changing only the letter
                ' case of the hash still notifies.
                If Not String.Equals(value, campoValorMd5Hash) Then
                    campoValorMd5Hash = value
                    OnPropertyChanged("ValorMd5Hash")
                End If
            End Set
        End Property
        Public ReadOnly Property Tamaño As Long
            Get
                If Me.NombreCompletoFichero Is Nothing Then
                    Return 0
                Else
                    ' Zero is returned only when there is no name. When the file does not exist,
                    ' FileInfo.Length throws FileNotFoundException instead of returning 0.
                    Return Me.NombreCompletoFichero.NombreFicheroFileInfo.Length
                End If
            End Get
        End Property
#End Region
#Region "Resto funciones publicas del elemento"
        ''' <summary>
        ''' Limpia de valores todas las propiedades de la clase que se puedan dejar Nothing, Empty, Vacio...
        ''' y sino a su valor por defecto que es el que se le da en la declaración de valores de arriba.
        ''' </summary>
        Public Sub Reset()
            Me.SeleccionadoParaBorrar = False
            Me.NombreCompletoFichero = Nothing
            ' "0x0000" is used as the "not hashed" value. It is not blank, so CountFicherosNodo
            ' treats it as a real hash.
            Me.ValorMd5Hash = HashUtil2021.VALOR_HASH_VACIO
        End Sub
        ''' <summary>
        ''' Patron de devolver un ItemUnFicheroConHash VACIO.
        ''' Lo implemento asi, puesto que el Create, hace un nuevo elemento con valores inicializados convenientemente
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function Empty() As ItemUnFicheroConHash
            ' Each call builds a new instance, so two Empty results are different objects.
            Return CreateNew()
        End Function
        ''' <summary>
        ''' Efectua la prueba de que el elemento esta vacio: tiene lo que le dan Reset y Empty, sin
        ''' nombre de fichero, con el hash "0x0000" y sin seleccionar.
        ''' </summary>
        ''' <returns></returns>
        Public Function IsEmpty() As Boolean
            Return Me.NombreCompletoFichero Is Nothing AndAlso String.Equals(Me.ValorMd5Hash, HashUtil2021.VALOR_HASH_VACIO) AndAlso Not Me.SeleccionadoParaBorrar
        End Function
        ''' <summary>
        ''' Sobre carga del interface de cadena para el elemento.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToString() As String
            ' This requires a file name and throws NullReferenceException when it is Nothing,
            ' unlike ToInforme, which reports that case.
            Return Me.NombreCompletoFichero.FullName
        End Function
        ''' <summary>
        ''' Emite un informe en el que se "esparrama" todas las propiedades del elemento.
        ''' </summary>
        ''' <returns>Cadena de salida con texto para imprimir o para picar a fichero</returns>
        Friend Function ToInforme() As String
            Dim Texto As String
            ' The "F" date uses the current culture, so the report text differs between machines.
            Using aWriter As New StringWriter(CultureInfo.CurrentCulture)
                aWriter.WriteLine("----")
                aWriter.WriteLine("{0,-33}: [{1}]", " * Clase", MethodInfo.GetCurrentMethod.DeclaringType.Name)
                aWriter.WriteLine("{0,-33}: [{1}]", " - Fecha local                   ", DateTime.Now.ToString("F"))
                aWriter.WriteLine("{0,-33}: [{1}]", " - Seleccionado para borrar      ", Me.SeleccionadoParaBorrar)
                aWriter.WriteLine("{0,-33}: [{1}]", " - ValorHash                     ", Me.ValorMd5Hash)
                If Me.NombreCompletoFichero Is Nothing Then
                    aWriter.WriteLine("{0,-33}: [{1}]", " - Nombre completo de fichero    ", "Tiene un valor Null")
                Else
                    aWriter.WriteLine("{0,-50}: [{1}]", " - Nombre completo de fichero    ", Me.NombreCompletoFichero.FullName)
                End If

                aWriter.WriteLine(" /Eof")
                aWriter.Flush()
                Texto = aWriter.ToString
            End Using
            Return Texto
        End Function
#End Region
#Region "Dispose"
        ''' <summary>
        ''' Minimo todo lo que se puede poner en un componente. Libera los recursos que retienen
        ''' desde luego la clase NomFicConHash que implementa disposable.
        ''' </summary>
        ''' <param name="paramQuienMeLLama"></param>
        Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)
            ' Only the explicit Dispose path disposes the file name. Clearing the name and the
            ' hash raises PropertyChanged, and base cleanup runs last.
            If (Not Me.IsDisposed) Then
                If (paramQuienMeLLama) Then
                    If Me.NombreCompletoFichero Is Nothing Then
                        ' No pasa nada 
                    Else
                        Me.NombreCompletoFichero.Dispose()
                        Me.NombreCompletoFichero = Nothing
                    End If
                End If

                Me.SeleccionadoParaBorrar = False
                Me.ValorMd5Hash = Nothing

                MyBase.Dispose(True)
            End If
        End Sub
#End Region

    End Class

End Namespace
