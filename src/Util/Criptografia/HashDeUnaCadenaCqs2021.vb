Imports Dll_Wpf_UC_Libreria_2020.Util
Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Globalization
Namespace Util.Criptografia
    ''' <summary>
    ''' Calcula el valor HashCode de una cadena de texto con un algoritmo determinado
    ''' </summary>
    Public Class HashDeUnaCadenaCqs2021
        Implements ICommandSencilla
        Implements IDisposable

        ''' <summary>
        ''' Valor hasCode devuelto por este objeto
        ''' </summary>
        ''' <returns></returns>
        Public Property ValorHashCalculado As String

        ''' <summary>
        ''' Algoritmo de calculo del valor Hash
        ''' </summary>
        ''' <returns></returns>
        Public Property AlgortimoCalculoHash As HashUtil2021.HashMetodosE

        ''' <summary>
        ''' Cadena original en cuya base se calcula el valor Hash requerido
        ''' </summary>
        ''' <returns></returns>
        Public Property CadenaOriginalDeLaQueCalculaSuValorHash As String

        ''' <summary>
        ''' These defaults match the blank case: no text, algorithm None and the "0x0000" sentinel.
        ''' </summary>
        Protected Sub New()
            Me.ValorHashCalculado = HashUtil2021.VALOR_HASH_VACIO
            Me.CadenaOriginalDeLaQueCalculaSuValorHash = String.Empty
            Me.AlgortimoCalculoHash = HashUtil2021.HashMetodosE.None

        End Sub
        Public Shared Function CreateNew() As HashDeUnaCadenaCqs2021
            Return New HashDeUnaCadenaCqs2021
        End Function
        ''' <summary>
        ''' Constructor parametrizado que recibe la cadena original y el algoritmo criptográfico a utilizar
        ''' En el caso de que el algoritmo no este bien definido no funciona, no se le ejecuta.
        ''' </summary>
        ''' <param name="paramCadenaDeLaQueCalculaSuValorHash">Cadena original</param>
        ''' <param name="paramAlgortimoCalculoHash">Enumerado del algoritmo</param>
        Public Sub New(paramCadenaDeLaQueCalculaSuValorHash As String, paramAlgortimoCalculoHash As HashUtil2021.HashMetodosE)
            Me.New()
            Me.CadenaOriginalDeLaQueCalculaSuValorHash = paramCadenaDeLaQueCalculaSuValorHash
            Me.AlgortimoCalculoHash = paramAlgortimoCalculoHash
        End Sub
        ''' <summary>
        ''' funcion propiamente dicha de calculo del valor Hash en base a cadena de texto m/s algortimo criptografico.
        ''' </summary>
        Private Sub ExecuteCalculoHash()
            If String.IsNullOrWhiteSpace(Me.CadenaOriginalDeLaQueCalculaSuValorHash) Then
                _ValorHashCalculado = HashUtil2021.VALOR_HASH_VACIO
            Else
                ' The sentinel is set before hashing, so if the factory or ComputeHash throws, the
                ' previous result is not left behind.
                _ValorHashCalculado = HashUtil2021.VALOR_HASH_VACIO
                Using AlgoritmoCripto As System.Security.Cryptography.HashAlgorithm =
                    HashUtil2021.FabricaAlgortimoCriptografico(Me.AlgortimoCalculoHash)

                    ' The text is hashed as UTF-8 bytes: "año" is 3 characters but 4 bytes, so the
                    ' result matches only hashes computed over the same UTF-8 encoding.
                    Dim miMatrizCarateres = Me.CadenaOriginalDeLaQueCalculaSuValorHash.ToCharArray()
                    Dim MiBinario As Byte() = System.Text.Encoding.UTF8.GetBytes(miMatrizCarateres)
                    Dim Resultado As Byte() = AlgoritmoCripto.ComputeHash(MiBinario)

                    _ValorHashCalculado = HashUtil2021.ConvertMatrizBytesToCadenaExadecimal(Resultado)

                End Using
            End If
        End Sub
        Protected Friend Function ToInforme() As String
            Dim textoRsultado As String
            Using miOutString As New StringWriter(CultureInfo.CurrentCulture)
                Dim ahoraUtc As DateTime = DateTime.UtcNow
                ' The width and 00 format only pad, so a month of 3 prints "03", and the year is
                ' never cut to two digits.
                Dim fechaActualUtc As String = String.Format("{0,2:00}/{1,2:00}/{2,2:00} {3,2:00}:{4,2:00}:{5,2:00} Z",
                                                       ahoraUtc.Year, ahoraUtc.Month, ahoraUtc.Day,
                                                       ahoraUtc.Hour, ahoraUtc.Minute, ahoraUtc.Second)
                miOutString.WriteLine()
                miOutString.WriteLine("------------------------------------------")
                miOutString.WriteLine("Calculo del valor Hash de una Cadena ")
                miOutString.WriteLine(" {0,-18} [{1}]", "Fecha UTC.......:", fechaActualUtc)
                miOutString.WriteLine(" {0,-18} [{1}]", "Fecha local.....:", DateTime.Now.ToString("F"))

                miOutString.WriteLine("------------------------------------------")
                miOutString.WriteLine()

                ' Any algorithm other than None falls through with no action. Only None jumps to
                ' the end label, skipping the string checks.
                Select Case Me.AlgortimoCalculoHash
                    Case Is <> HashUtil2021.HashMetodosE.None
                    Case Else
                        miOutString.WriteLine("El algoritmo criptográfico no esta definido")
                        miOutString.WriteLine("No se puede calcular su valor Hash")
                        miOutString.WriteLine(" {0,-18} [{1}]", "Hash algoritmo..:", Me.AlgortimoCalculoHash.ToString())
                        miOutString.WriteLine(" {0,-18} [{1}]", "Hash valor......:", HashUtil2021.VALOR_HASH_VACIO)
                        GoTo fin_de_funcion
                End Select

                If String.IsNullOrWhiteSpace(Me.CadenaOriginalDeLaQueCalculaSuValorHash) Then
                    miOutString.WriteLine("Cadena con valor NULL, Empty, O WhiteSpace")
                    miOutString.WriteLine("No se puede calcular su valor Hash")
                    miOutString.WriteLine(" {0,-18} [{1}]", "Hash algoritmo..:", Me.AlgortimoCalculoHash.ToString())
                    miOutString.WriteLine(" {0,-18} [{1}]", "Hash valor......:", HashUtil2021.VALOR_HASH_VACIO)
                Else
                    ' The report does not compute anything. It shows the last stored value, which
                    ' is "0x0000" or a stale one until ExecuteTrabajo runs. The length is given in
                    ' UTF-16 characters, not bytes.
                    miOutString.WriteLine(" {0,-18} [{1}] caracteres.", "Cadena tamaño ..:", Me.CadenaOriginalDeLaQueCalculaSuValorHash.Length)
                    miOutString.WriteLine(" {0,-18} [{1}]", "Hash algoritmo..:", Me.AlgortimoCalculoHash.ToString())
                    miOutString.WriteLine(" {0,-18} [{1}]", "Hash valor......:", Me.ValorHashCalculado)
                End If
fin_de_funcion:
                miOutString.WriteLine(" {0,-18} ", " ' / Eof informe  ")
                miOutString.WriteLine("------------------------------------------")
                miOutString.Flush()
                textoRsultado = miOutString.ToString
            End Using

            Return textoRsultado
        End Function
        ''' <summary>
        ''' Notificación de que se ha modificado el estado * ejecutabilidad* del elemento
        ''' </summary>
        Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged

        ''' <summary>
        ''' This starts True, so the first CanExecute on a blank string raises CanExecuteChanged,
        ''' while a first call on non-blank text raises nothing.
        ''' </summary>
        Protected campoCanExecuteAnterior As Boolean = True

        ''' <summary>
        ''' Decide si un comando o el caso que nos ocupa un calculo de un valor hash de una cadena
        ''' se puede o no ejecutar. Limita la ejecución en formas un tanto "burdas" pero practicmas
        ''' , no se puede calcular el valor de un hash de una cadena que este vacia. Addemas cuand ose 
        ''' cambia de estado de ejecutabilidad se actualiza la interface grafica con un RaiseEvent
        ''' </summary>
        ''' <returns></returns>
        Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
            Dim miCanExecute As Boolean = True
            ' Only the string is checked here, so an algorithm of None still reports True.
            If String.IsNullOrWhiteSpace(Me.CadenaOriginalDeLaQueCalculaSuValorHash) Then
                miCanExecute = False
            End If

            ' The event is raised only on a transition, so repeated polling with an unchanged
            ' string stays silent.
            If Object.Equals(campoCanExecuteAnterior, miCanExecute) Then
                ' No hago nada
            Else
                campoCanExecuteAnterior = miCanExecute
                '
                ' notifica a la var notificadora del comando que se está 
                ' Testar el ExecuptableModificado, para actualizar las txtbox
                ' y los indicadores de color de entorno
                RaiseEvent CanExecuteChanged(Me, New EventArgs)
            End If

            Return miCanExecute
        End Function
        ''' <summary>
        ''' Trabaja el calculo del hash si es que puede.
        ''' </summary>
        Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
            ' CanExecute is not consulted here, and a blank string just yields "0x0000".
            Me.ExecuteCalculoHash()
        End Sub
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return campoDisposedValue
            End Get
        End Property
        Private campoDisposedValue As Boolean
        Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
            ' The flag is set first so that repeat calls do nothing. The fields are cleared on
            ' both paths.
            If Not campoDisposedValue Then
                campoDisposedValue = True
                If paramQuienMeLLama Then
                End If
                Me.ValorHashCalculado = Nothing
                Me.AlgortimoCalculoHash = HashUtil2021.HashMetodosE.None
                Me.CadenaOriginalDeLaQueCalculaSuValorHash = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código. Coloque el código de limpieza en el método "Dispose(disposing As Boolean)".
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
