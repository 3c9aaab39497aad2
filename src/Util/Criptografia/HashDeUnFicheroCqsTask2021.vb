' Computes the hash of a file as a task object. The constructors fix the file, the algorithm, the
' block size and optional progress reporting and cancellation, ExecuteTrabajo runs the
' computation, and the result is read back from ValorHashCalculado and TaskStatus. A run checks
' CanExecute, gets a HashAlgorithm from HashUtil2021, streams the file through it block by block
' while reporting progress, and formats the digest as hexadecimal with the same helper class. A
' failure or cancellation leaves the sentinel HashUtil2021.VALOR_HASH_VACIO in ValorHashCalculado,
' so callers must check TaskStatus rather than the string alone. ToInforme turns the current state
' into a text report.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports Dll_Wpf_UC_Libreria_2020.Util
Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces
Imports Dll_Wpf_UC_Libreria_2020.Util.NomFic
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros
Imports Dll_Wpf_UC_Libreria_2020.Util.Task

Namespace Util.Criptografia

    Public Class HashDeUnFicheroCqsTask2021
        Inherits VariablesTaskBase
        Implements ICommandSencilla
#Region "Constantes"

        ''' <summary>
        ''' Valor del bloque por defecto, que se utilizará
        ''' cuando se lean los datos
        ''' </summary>
        Private Const VALOR_BLOK_SIZE = 4096

#End Region '"Constantes"

#Region "Propiedades"

        ''' <summary>
        ''' Size in bytes of each read; the constructors default it to VALOR_BLOK_SIZE, and
        ''' ExecuteCalculoHash replaces any value below 1000 with that default before reading.
        ''' </summary>
        Public Property BlockSize As Integer

        ''' <summary>
        ''' Se utiliza para devolver el valor Hash calculado
        ''' </summary>
        ''' <returns></returns>
        Public Property ValorHashCalculado As String

        ''' <summary>
        ''' Algoritmo utilizado para calcular el Hash
        ''' </summary>
        ''' <returns></returns>
        Public Property AlgortimoCalculoHash As HashUtil2021.HashMetodosE

        ''' <summary>
        ''' CanExecute and the run itself both start from this object; Nothing disables the command
        ''' and makes ExecuteCalculoHash throw.
        ''' </summary>
        Public Property NombreFichero As NombreDeFichero2020

#End Region '"Propiedades"

#Region "Constructores"

        ''' <summary>
        ''' Solo se puede crear a partir del método New
        ''' </summary>
        Protected Sub New()
            MyBase.New()
            NombreFichero = Nothing
            BlockSize = VALOR_BLOK_SIZE

        End Sub

        ''' <summary>
        ''' The returned instance has no file and its algorithm is the enum default None, so
        ''' CanExecute returns False until both are set.
        ''' </summary>
        Public Shared Function CreateNew() As HashDeUnFicheroCqsTask2021
            ' https://docs.microsoft.com/es-es/dotnet/visual-basic/developing-apps/programming/class-structure/how-to-return-one-variable-type-from-multiple-classes
            Return New HashDeUnFicheroCqsTask2021
        End Function

        Public Sub New(paramNombreFicheroFileInfo As FileInfo,
                       paramAlgortimoCalculoHash As HashUtil2021.HashMetodosE)

            ' Passing Nothing for the token yields the default CancellationToken, which the
            ' cancellation check in ExecuteCalculoHash treats as no token at all.
            Me.New(paramNombreFicheroFileInfo, paramAlgortimoCalculoHash, VALOR_BLOK_SIZE, Nothing, Nothing)

        End Sub

        Public Sub New(paramNombreFicheroFileInfo As FileInfo,
                       paramAlgortimoCalculoHash As HashUtil2021.HashMetodosE,
                       paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                       paramTokenCancelacion As Threading.CancellationToken)

            Me.New(paramNombreFicheroFileInfo, paramAlgortimoCalculoHash, paramBlockSize:=VALOR_BLOK_SIZE, paramProgress:=paramProgress, paramTokenCancelacion:=paramTokenCancelacion)

        End Sub

        Public Sub New(paramNombreFicheroFileInfo As FileInfo,
                       paramAlgortimoCalculoHash As HashUtil2021.HashMetodosE,
                       paramBlockSize As Integer,
                       paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                       paramTokenCancelacion As Threading.CancellationToken)

            Me.New()
            NombreFichero = New NombreDeFichero2020(paramNombreFicheroFileInfo)
            AlgortimoCalculoHash = paramAlgortimoCalculoHash
            Me.BlockSize = paramBlockSize
            Progress = paramProgress
            TokenCancelacion = paramTokenCancelacion

        End Sub

        Public Sub New(paramNombreCompletoFicheroString As String,
                       paramAlgortimoCalculoHash As HashUtil2021.HashMetodosE)

            Me.New(paramNombreCompletoFicheroString, paramAlgortimoCalculoHash, VALOR_BLOK_SIZE, Nothing, Nothing)

        End Sub

        Public Sub New(paramNombreCompletoFicheroString As String,
                       paramAlgortimoCalculoHash As HashUtil2021.HashMetodosE,
                       paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                       paramTokenCancelacion As Threading.CancellationToken)

            Me.New(paramNombreCompletoFicheroString, paramAlgortimoCalculoHash, VALOR_BLOK_SIZE, paramProgress, paramTokenCancelacion)

        End Sub

        Public Sub New(paramNombreCompletoFicheroString As String,
                       paramAlgortimoCalculoHash As HashUtil2021.HashMetodosE,
                       paramBlockSize As Integer,
                       paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                       paramTokenCancelacion As Threading.CancellationToken)

            Me.New()
            ' Unlike the FileInfo overloads, the full path string is also stored on NombreFichero
            ' after wrapping it.
            NombreFichero = New NombreDeFichero2020(New FileInfo(paramNombreCompletoFicheroString))
            NombreFichero.NombreCompletoFicheroString = paramNombreCompletoFicheroString
            AlgortimoCalculoHash = paramAlgortimoCalculoHash
            BlockSize = paramBlockSize
            Me.Progress = paramProgress
            TokenCancelacion = paramTokenCancelacion

        End Sub

#End Region '"Constructores"

#Region "Metodos"

        ''' <summary>
        ''' Genera un informe para volcar a donde sea necesario
        ''' </summary>
        ''' <returns>String</returns>
        Protected Friend Function ToInforme() As String

            Dim FechaUtc As String

            Using swInforme As New StringWriter(CultureInfo.CurrentCulture)
                FechaUtc = String.Format("{0,2:00}/{1,2:00}/{2,2:00} {3,2:00}:{4,2:00}:{5,2:00} Z", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second)

                swInforme.WriteLine()
                swInforme.WriteLine("------------------------------------------")
                swInforme.WriteLine("Calculo del valor Hash de un fichero")
                swInforme.WriteLine(" {0,-18} [{1}]", "Fecha UTC.......:", FechaUtc)
                swInforme.WriteLine(" {0,-18} [{1}]", "Fecha local.....:", DateTime.Now.ToString("F"))
                swInforme.WriteLine("------------------------------------------")
                swInforme.WriteLine()

                ' Without a file only the algorithm and the sentinel are printed; the None branch
                ' below does the same for a missing algorithm.
                If NombreFichero Is Nothing Then
                    swInforme.WriteLine("Fichero con valor NULL")
                    swInforme.WriteLine("No se puede calcular su valor Hash")
                    swInforme.WriteLine(" {0,-18} [{1}]", "Hash algoritmo..:", AlgortimoCalculoHash.ToString)
                    swInforme.WriteLine(" {0,-18} [{1}]", "Hash valor......:", HashUtil2021.VALOR_HASH_VACIO)
                Else
                    swInforme.WriteLine(" {0,-18} [{1}]", "Fichero - Ruta .:", NombreFichero.Ruta)
                    swInforme.WriteLine(" {0,-18} [{1}]", "Fichero - Nombre:", NombreFichero.Name)
                    swInforme.WriteLine(" {0,-18} [{1}]", "Fichero - Bytes.:", NombreFichero.Length)

                    Select Case AlgortimoCalculoHash
                        Case HashUtil2021.HashMetodosE.None
                            swInforme.WriteLine("El algoritmo criptográfico no esta definido")
                            swInforme.WriteLine("No se puede calcular su valor Hash")
                            swInforme.WriteLine(" {0,-18} [{1}]", "Hash algoritmo..:", AlgortimoCalculoHash.ToString)
                            swInforme.WriteLine(" {0,-18} [{1}]", "Hash valor......:", HashUtil2021.VALOR_HASH_VACIO)
                        Case Else
                            swInforme.WriteLine(" {0,-18} [{1}]", "Hash Algoritmo..:", AlgortimoCalculoHash.ToString)
                            ' Prints whatever the last ExecuteTrabajo run left: the hex digest, or
                            ' the sentinel after a failure or cancellation; before any run the
                            ' property is Nothing and the brackets print empty.
                            swInforme.WriteLine(" {0,-18} [{1}]", "Hash Valor......:", ValorHashCalculado)
                    End Select
                End If
                swInforme.WriteLine(" {0,-18} ", " ' / Eof informe  ")

                swInforme.WriteLine("------------------------------------------")
                swInforme.Flush()
                Return swInforme.ToString
            End Using

        End Function
        Private Sub ExecuteCalculoHash()

            ' The sentinel is set first, so any exit that does not reach the final formatting
            ' leaves it as the result.
            Me.ValorHashCalculado = HashUtil2021.VALOR_HASH_VACIO
            Me.TaskStatus = TaskStatus.WaitingForActivation
            Me.IsBusy = True

            ' ---------------------------------------
            ' --- Comprobamos que no tengamos ningún campo vacio
            ' ---------------------------------------
            ' Both early exits come before the Try, so they end the run as Faulted and not busy
            ' themselves.
            If NombreFichero Is Nothing Then
                Me.TaskStatus = TaskStatus.Faulted
                Me.IsBusy = False
                Throw New ArgumentNullException("Pues no, nombre fichero no puede ser null")
            End If

            ' CanExecute may also raise CanExecuteChanged here if its result differs from the
            ' previous call.
            If Not CanExecute() Then
                ' --- Comprobamos que no tengamos ningún campo vacio
                ValorHashCalculado = HashUtil2021.VALOR_HASH_VACIO
                Me.TaskStatus = TaskStatus.Faulted
                Me.IsBusy = False
                Exit Sub
            End If

            ' --- Comprobamos que haya un tamaño valido del bloque
            If Me.BlockSize = 0 Then Me.BlockSize = VALOR_BLOK_SIZE
            ' For example 0 or 512 becomes 4096, while 1000 and above are kept as given; this runs
            ' before the buffer is sized from BlockSize.
            If Me.BlockSize < 1000 Then Me.BlockSize = VALOR_BLOK_SIZE

            ' ---
            ' --- ok, leemos el fichero y lo analizamos
            ' ---
            Dim datosLeidos As Byte() = New Byte(BlockSize - 1) {}

            ' The Finally clears IsBusy on every path inside the Try, including the cancellation
            ' Exit Sub and any exception from the factory or the file.
            Try

                ' Both the algorithm and the stream are owned by this method and disposed by these
                ' Using blocks.
                Using algoritmoHash = HashUtil2021.FabricaAlgortimoCriptografico(AlgortimoCalculoHash)
                    TaskStatus = TaskStatus.Running
                    Using fichero As New FileStream(NombreFichero.NombreFicheroFileInfo.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)

                        ' --- Porcentaje
                        Me.campoPorcentajeValor100x100Trabajo = fichero.Length
                        Me.campoPorcentajeTareaRealizada = 0L
                        Me.campoPorcentajeTextoInformacion = "Creando el porcentaje"
                        ' Progress is measured in bytes: the 100 percent value is the file length
                        ' and the done value starts at zero.
                        Me.ProcentajeEvent = New PorcentajeRealizadoEventArgs(
                                campoPorcentajeTareaRealizada, campoPorcentajeValor100x100Trabajo, campoPorcentajeTextoInformacion)
                        '' --- Fin Porcentaje

                        Dim longitud As Long = fichero.Length

                        ' --------------------------------------------
                        ' Stamos en condiciones de leer el fichero por
                        ' trozos y calcular su valor hash
                        '---------------------------------------------
                        Dim index = 0
                        ' Only full blocks are hashed here, and only while more than one block
                        ' remains, so the last piece of up to BlockSize bytes goes to
                        ' TransformFinalBlock. For a 10000-byte file with 4096-byte blocks the
                        ' loop runs twice, reaching position 8192, and the final read takes 1808
                        ' bytes; a file of exactly 4096 bytes skips the loop and is hashed
                        ' entirely in the final block.
                        Do While (longitud - fichero.Position) > datosLeidos.Length
                            ' --- Leemos el bloque
                            fichero.Read(datosLeidos, 0, BlockSize)
                            ' --- Generamos el valor hash
                            algoritmoHash.TransformBlock(datosLeidos, 0, BlockSize, datosLeidos, 0)
                            index += 1

                            ' --------------------------------------------
                            ' Vemos si se cancela la tarea
                            ' --------------------------------------------
                            If Me.TokenCancelacion <> Nothing Then
                                ' A token equal to the default CancellationToken, as the shorter
                                ' constructors pass, skips the check; otherwise cancellation is
                                ' seen only between blocks, after the current block has been
                                ' hashed.
                                If Me.TokenCancelacion.IsCancellationRequested Then
                                    '  --- Actualizamos el estado del proceso
                                    Me.TaskStatus = TaskStatus.Canceled
                                    If Not Me.Progress Is Nothing Then
                                        ProcentajeEvent.Identificador = "Proceso cancelado por el usuario"
                                        Me.Progress.Report(ProcentajeEvent)
                                    End If
                                    ValorHashCalculado = HashUtil2021.VALOR_HASH_VACIO
                                    ' Status stays Canceled because this exit skips the
                                    ' RanToCompletion assignment; the Finally still clears IsBusy
                                    ' and the Using blocks still dispose the stream and algorithm.
                                    Exit Sub
                                End If
                            End If

                            If Not Me.Progress Is Nothing Then
                                ' --- actualizamos el mensaje y el porcentaje
                                campoPorcentajeTextoInformacion = String.Format(" Tratando bloque [{0,3:##0}] - Fichero [{1}]", index, NombreFichero.Name)
                                ' Approximate bytes processed, e.g. block 3 with 4096-byte blocks
                                ' gives 12288. Multiplied as Long, so files past 2 GB don't overflow.
                                campoPorcentajeTareaRealizada = CLng(index) * BlockSize
                                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                                ProcentajeEvent.Identificador = campoPorcentajeTextoInformacion
                                Me.Progress.Report(ProcentajeEvent)
                            End If
                        Loop

                        ' --- Leemos el ultimo trozo y finalizamos el tratamiento
                        Dim datosLeidosFinales As Integer = fichero.Read(datosLeidos, 0, CInt(longitud - fichero.Position))
                        ' The remaining count is at most one block, so the cast to Integer cannot
                        ' overflow whatever the file size. TransformFinalBlock must follow all
                        ' TransformBlock calls; only then does Hash hold the digest, e.g. 32 bytes
                        ' for SHA-256, which becomes 64 hex characters.
                        algoritmoHash.TransformFinalBlock(datosLeidos, 0, datosLeidosFinales)

                        ''/ Buscamos el valor hash calculado
                        Dim datosHash() As Byte = algoritmoHash.Hash

                        ' --- Formateamos el resultado
                        ValorHashCalculado = HashUtil2021.ConvertMatrizBytesToCadenaExadecimal(datosHash)
                        If Not Me.Progress Is Nothing Then
                            ' --- actualizamos el porcentaje de forma correcta
                            campoPorcentajeTextoInformacion = "Terminado"
                            ' Setting the done value to the total forces the last report to 100
                            ' percent, since the per-block estimate leaves out the final piece.
                            ProcentajeEvent.ValorParcial = ProcentajeEvent.Valor100Por100
                            ProcentajeEvent.Identificador = campoPorcentajeTextoInformacion
                            Me.Progress.Report(ProcentajeEvent)
                        End If

                    End Using
                End Using
                ' Reached only when the whole file was hashed; cancellation leaves before this
                ' line.
                Me.TaskStatus = TaskStatus.RanToCompletion
            Catch ex As Exception
                ' Errors are not rethrown: a failure to open or read the file, or an undefined
                ' algorithm value, ends as Faulted with the sentinel as result.
                Me.TaskStatus = TaskStatus.Faulted
                ValorHashCalculado = HashUtil2021.VALOR_HASH_VACIO
            Finally
                Me.IsBusy = False
            End Try

        End Sub
        Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged

#End Region '"Metodos"

#Region "Comandos"
        ''' <summary>
        ''' Last value returned by CanExecute, starting at True, so CanExecuteChanged is raised only
        ''' when the answer changes.
        ''' </summary>
        Protected campoCanExecuteAnterior As Boolean = True
        Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute

            ' The file checks stop at the first failure and the algorithm check runs on its own,
            ' so any single failure gives False.
            Dim canExecuteValor = True

            If Me.NombreFichero Is Nothing Then
                canExecuteValor = False
            ElseIf NombreFichero.IsEmpty Then
                canExecuteValor = False
            ElseIf Not NombreFichero.Exists Then
                canExecuteValor = False
            ElseIf NombreFichero.Length = 0 Then
                canExecuteValor = False
            End If
            If AlgortimoCalculoHash = HashUtil2021.HashMetodosE.None Then
                canExecuteValor = False
            End If

            ' For example the first call with a missing file returns False, which differs from the
            ' initial True, so the event fires; an identical second call fires nothing.
            If Not Object.Equals(campoCanExecuteAnterior, canExecuteValor) Then
                campoCanExecuteAnterior = canExecuteValor
                RaiseEvent CanExecuteChanged(Me, New EventArgs)
            End If

            Return canExecuteValor

        End Function
        Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
            ' Runs synchronously on the calling thread; the outcome is read from
            ' ValorHashCalculado and TaskStatus afterwards.
            Me.ExecuteCalculoHash()
        End Sub

#End Region '"Comandos"

#Region "Dispose"
        Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)

            If Me.IsDisposed Then Exit Sub

            If paramQuienMeLLama Then
                ' borrar otros objetos gestionados
                ' objetos, establecer campos grandes en Nothing.
                If Not NombreFichero Is Nothing Then
                    ' After this NombreFichero is Nothing, so a later ExecuteTrabajo throws
                    ' ArgumentNullException and CanExecute returns False.
                    NombreFichero.Dispose()
                    NombreFichero = Nothing
                End If
            End If
            ' borrar objetos no gestionados
            BlockSize = 0
            MyBase.Dispose(True)
        End Sub

#End Region '"Dispose"

    End Class

End Namespace
