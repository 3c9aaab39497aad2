' Finds duplicate files in the input list in two passes: it groups the files by byte length and
' keeps only lengths shared by two or more files, then computes an MD5 hash for each of those
' files and regroups them by hash, again keeping groups of two or more. The surviving files go
' into ColeccionObservable, and the two counters end up holding the final number of groups and
' files. Progress is reported through the optional IProgress, and the cancellation token is
' checked between phases and after each hashed file, while TaskStatus and IsBusy track the run.
' ExecuteTrabajo starts the search, CanExecute gates it on a non-empty list, and ToInforme turns
' the results into a text report.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Threading
Imports Dll_Wpf_UC_Libreria_2020.Util.Log
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros
Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces
Imports Dll_Wpf_UC_Libreria_2020.Util.Task

Namespace LayerModelo

    ''' <summary>
    ''' Examen de los ficheros para ver si estan repetidos
    ''' </summary>
    Public Class BusquedaFicherosIguales
        Inherits VariablesTaskBase
        Implements ICommandSencilla

#Region "Campos"

        ''' <summary>
        ''' Input of the search; when Nothing or empty, CanExecute returns False and the search only
        ''' logs an error and ends as RanToCompletion.
        ''' </summary>
        Public Property ListaInicialFicheros As ObservableCollection(Of FileInfo)

        ''' <summary>
        ''' Output of the search: only files whose hash group has two or more members, appended
        ''' group by group so files with the same hash sit next to each other. It is cleared only
        ''' when a run reaches the output step, so a cancelled or failed run leaves the previous
        ''' results in place.
        ''' </summary>
        Public Property ColeccionObservable As New ColeccionObservableFicheros

        ''' <summary>
        ''' Contador del numero de grupos de ficheros repetidos
        ''' </summary>
        Public Property ContadorDeGrupos As Integer

        ''' <summary>
        ''' Contador del numero de ficheros repetidos en grupos
        ''' </summary>
        Public Property ContadorDeFicherosRepetidos As Integer

        ''' <summary>
        ''' When False a null log object is used, so every log call in the search still runs but
        ''' writes nothing.
        ''' </summary>
        Public Property SeEscribeLog As Boolean


#End Region

#Region "Constructores"

        ''' <summary>
        ''' Chains to the full constructor with an empty list, no progress and a default token, so
        ''' an instance built this way (also through CreateNew) cannot execute until
        ''' ListaInicialFicheros is replaced.
        ''' </summary>
        Protected Sub New()
            Me.New(New ObservableCollection(Of FileInfo), Nothing, Nothing)
        End Sub

        Public Shared Function CreateNew() As BusquedaFicherosIguales
            Return New BusquedaFicherosIguales

        End Function

        Public Sub New(ParamListaInicialFicheros As ObservableCollection(Of FileInfo))
            Me.New(ParamListaInicialFicheros, Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' Progress and token are handed to the base class and read back as Me.Progress and
        ''' Me.TokenCancelacion. Either may be left unset, and every use of them is guarded.
        ''' </summary>
        Public Sub New(ByVal paramListaInicialFicheros As ObservableCollection(Of FileInfo), paramProgress As IProgress(Of PorcentajeRealizadoEventArgs), paramTokenCancelacion As CancellationToken)
            MyBase.New(paramProgress, paramTokenCancelacion)
            ListaInicialFicheros = paramListaInicialFicheros
        End Sub

#End Region

#Region "Procesos"
        ''' <summary>
        ''' Comprobaciones por cada fichero que componente iniciatimente el Grupo
        '''  - [linq] para agrupar por el mismo  tamaño
        ''' </summary>
        Public Sub AgruparFicherosPorMismoTamaño()

            ' Busy and waiting are set before the CanExecute check, so even the early exit for an
            ' empty list briefly shows the object as busy and then resets both values.
            Me.TaskStatus = TaskStatus.WaitingForActivation
            Me.IsBusy = True

            Dim log As ILogSencillo2020
            If Me.SeEscribeLog Then
                log = New LogSencillo2020(NameOf(BusquedaFicherosIguales))
            Else
                log = New LogSencillo2020Null
            End If

            ' CanExecute may also raise CanExecuteChanged here as a side effect.
            If Me.CanExecute = False Then
                log.WriteEntryError("No se puede ejecutar porque no hay ficheros sobre los que trabajar")
                Me.TaskStatus = TaskStatus.RanToCompletion
                Me.IsBusy = False
                Exit Sub
            End If

            Dim PrimeraVez As Boolean = True
            Dim ContadorHash As Integer
            ' Holds every input file wrapped for hashing at first, and is later replaced by a list
            ' that gathers only the files that were actually hashed.
            Dim ListaDeTodosLosFicherosSintratados As New List(Of ItemUnFicheroConHash)

            Try
                Me.TaskStatus = TaskStatus.Running

                '----------------------------------------
                '-- Preparar la muestra 
                '----------------------------------------
                log.WriteEntry("Preparar la lista inicial de ficheros  - Iniciado ")
                For Each aFile In Me.ListaInicialFicheros
                    Dim aAñadir As New ItemUnFicheroConHash(aFile)
                    ListaDeTodosLosFicherosSintratados.Add(aAñadir)
                Next
                log.WriteEntry("Preparar la lista inicial de ficheros  - Ok ")

                ' A default token compares equal to Nothing and can never be cancelled, so the
                ' check is skipped for it. Exit Sub inside the Try still runs the Finally block,
                ' which clears IsBusy and closes the log.
                If Not (Me.TokenCancelacion = Nothing) Then
                    If Me.TokenCancelacion.IsCancellationRequested Then
                        Me.TaskStatus = TaskStatus.Canceled
                        If Not (Me.Progress Is Nothing) Then
                            ProcentajeEvent.Identificador = "Proceso cancelado por el usuario"
                            log.WriteEntryWarning("Proceso cancelado por el usuario")
                            Me.Progress.Report(ProcentajeEvent)
                        End If
                        Exit Sub
                    End If

                End If

                '----------------------------------------
                '-- Progress 
                '----------------------------------------
                campoPorcentajeTextoInformacion = "Iniciado - Tratando la lista recibida"
                ' Fixed 1 of 100 marks the start before the real amount of work is known.
                campoPorcentajeTareaRealizada = 1
                campoPorcentajeValor100x100Trabajo = 100

                If (Not (Me.Progress Is Nothing)) Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = campoPorcentajeTextoInformacion
                    Me.Progress.Report(ProcentajeEvent)
                End If

                log.WriteEntryInfo(campoPorcentajeTextoInformacion)

                '----------------------------------------
                '-- Buscar un listado del tamaño de los ficheros
                '----------------------------------------
                'Agrupar/separar por el tamaño de los ficheros
                'Solamente tienen que continuar los que como minimo tienen dos elementos
                log.WriteEntry("[Linq] Listar los ficheros repetidos  - Iniciado ")

                ' Consecutive Order By clauses each re-sort the sequence, and the second sort is
                ' stable, so files end up ordered by length descending with ties kept in full-path
                ' order. Group By keeps that order for both the groups and their members. Example:
                ' a.txt 10 bytes, b.txt 10 bytes, c.txt 5 bytes gives one group [a.txt, b.txt],
                ' and c.txt is dropped by the count filter.
                Dim QueryLista_AgrupadosPorTamaños = From aFile In ListaDeTodosLosFicherosSintratados
                                                     Order By aFile.NombreCompletoFichero.FullName
                                                     Order By aFile.NombreCompletoFichero.NombreFicheroFileInfo.Length Descending
                                                     Group By Length = aFile.NombreCompletoFichero.NombreFicheroFileInfo.Length
                                                     Into grupoMismoTamaño = Group
                                                     Where grupoMismoTamaño.Count >= 2
                                                     Select grupoMismoTamaño

                ' Materialised once, so the counting, logging and hashing loops below all walk the
                ' same groups without re-running the query.
                Dim listaAgrupadosPorTamaños As IEnumerable(Of IEnumerable(Of ItemUnFicheroConHash)) = QueryLista_AgrupadosPorTamaños.ToList

                log.WriteEntry("[Linq] Listar los ficheros repetidos  - 0k ")

                '----------------------------------------
                '-- Contando repetidos
                '----------------------------------------
                ListaDeTodosLosFicherosSintratados = New List(Of ItemUnFicheroConHash)
                ' At this point the counters describe candidates by size only. They are
                ' overwritten later with the counts by hash, so a caller reading them during the
                ' run sees the size-stage values.
                Me.ContadorDeGrupos = 0
                Me.ContadorDeFicherosRepetidos = 0
                For Each grupoMasDeUnFichero In listaAgrupadosPorTamaños
                    Me.ContadorDeGrupos += 1
                    For Each FicheroDuplicado In grupoMasDeUnFichero
                        Me.ContadorDeFicherosRepetidos += 1
                    Next
                Next
                log.WriteEntry("[Linq] Listar los ficheros repetidos  - Grupos [{0}] - Ficheros [{1}] " _
                               , Me.ContadorDeGrupos, Me.ContadorDeFicherosRepetidos)

                If Not (Me.TokenCancelacion = Nothing) Then
                    If Me.TokenCancelacion.IsCancellationRequested Then
                        Me.TaskStatus = TaskStatus.Canceled
                        If Not (Me.Progress Is Nothing) Then
                            ProcentajeEvent.Identificador = "Proceso cancelado por el usuario"
                            Me.Progress.Report(ProcentajeEvent)
                        End If
                        Exit Sub
                    End If

                End If

                '----------------------------------------
                '-- Progress 
                '----------------------------------------
                campoPorcentajeTextoInformacion = $"FicherosAgrupadosPorTamaños - Grupos [{Me.ContadorDeGrupos}] - Ficheros [{Me.ContadorDeFicherosRepetidos}]"
                campoPorcentajeTareaRealizada = 1
                ' Total work for the hashing phase is the number of candidate files, and
                ' ContadorHash is reported against it as each file is done.
                campoPorcentajeValor100x100Trabajo = Me.ContadorDeFicherosRepetidos

                If (Not (Me.Progress Is Nothing)) Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = campoPorcentajeTextoInformacion
                    Me.Progress.Report(ProcentajeEvent)
                End If

                log.WriteEntryInfo("Comprobación de ficheros agrupados por tamaños")
                log.WriteEntry("----")
                Dim GrupoContador As Integer = 0
                For Each grupoMasDeUnFichero In listaAgrupadosPorTamaños
                    log.WriteEntry("----")
                    log.WriteEntry("----")
                    GrupoContador += 1
                    ' Logs each size group with its member count, followed by one line per file
                    ' with its length and path.
                    log.WriteEntry("Grupo [{0}] con [{1}] ficheros ", GrupoContador, grupoMasDeUnFichero.Count())

                    For Each FicheroDuplicado In grupoMasDeUnFichero
                        log.WriteEntry(" -  [{0} bytes] - [{1}]", FicheroDuplicado.NombreCompletoFichero.NombreFicheroFileInfo.Length, FicheroDuplicado.NombreCompletoFichero.FullName)
                    Next
                Next
                log.WriteEntryInfo("/Eof Comprobación de ficheros agrupados por tamaños")
                log.WriteEntry("----")

                '----------------------------------------
                '-- Calcular los MD5Hash
                '----------------------------------------
                log.WriteEntry("----")

                log.WriteEntry("Cálculos del Hash del ficheros  - Iniciando ")
                ContadorHash = 0
                For Each grupoMasDeUnFichero In listaAgrupadosPorTamaños
                    For Each aFileMasDeUnTamaño In grupoMasDeUnFichero
                        ' One hashing task per candidate file, given the same progress object and
                        ' token, and disposed as soon as its hash value has been read.
                        Using hashDelFichero As New HerramientaBuscaRepetidos2021.Util.Criptografia.HashDeUnFicheroCqsTask2021(aFileMasDeUnTamaño.NombreCompletoFichero.NombreFicheroFileInfo,
                                                                                                                               HerramientaBuscaRepetidos2021.Util.Criptografia.HashUtil2021.HashMetodosE.Md5Hash,
                                                                                                                               Me.Progress,
                                                                                                                               Me.TokenCancelacion)
                            hashDelFichero.ExecuteTrabajo()
                            ' The hash is written onto the same item object that sits in the size
                            ' group, so the regrouping below can read it from the rebuilt list.
                            aFileMasDeUnTamaño.ValorMd5Hash = hashDelFichero.ValorHashCalculado
                        End Using

                        ' Only hashed files enter the list, so files with a unique length never
                        ' reach the hash grouping.
                        ListaDeTodosLosFicherosSintratados.Add(aFileMasDeUnTamaño)
                        ContadorHash += 1

                        ' Checked after each file, so cancelling stops between files. Items
                        ' already hashed keep their value, but ColeccionObservable is not updated.
                        If Not (Me.TokenCancelacion = Nothing) Then
                            If Me.TokenCancelacion.IsCancellationRequested Then
                                Me.TaskStatus = TaskStatus.Canceled
                                If Not (Me.Progress Is Nothing) Then
                                    ProcentajeEvent.Identificador = "Proceso cancelado por el usuario"
                                    Me.Progress.Report(ProcentajeEvent)
                                End If
                                Exit Sub
                            End If

                        End If

                        '----------------------------------------
                        '-- Progress 
                        '----------------------------------------

                        If (Not (Me.Progress Is Nothing)) Then
                            ' The progress text is only built when a progress object exists. The
                            ' log line below runs either way.
                            campoPorcentajeTextoInformacion = $"Calculado del Hash del fichero [{aFileMasDeUnTamaño.NombreCompletoFichero.Name}] "
                            campoPorcentajeTareaRealizada = ContadorHash
                            campoPorcentajeValor100x100Trabajo = Me.ContadorDeFicherosRepetidos

                            ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                            ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                            ProcentajeEvent.Identificador = campoPorcentajeTextoInformacion
                            Me.Progress.Report(ProcentajeEvent)
                        End If
                        log.WriteEntry("Calculado del Hash del fichero [{0}] ", aFileMasDeUnTamaño.NombreCompletoFichero.Name)

                    Next
                Next
                log.WriteEntry("Cálculos del Hash del ficheros  - Finalizado ")


                '----------------------------------------
                '-- Agrupar los iguales
                '----------------------------------------
                'Solamente tienen que continuar la que como minimo tienen dos elementos
                log.WriteEntry("[linq] para agrupar por el mismo valor Hash - Iniciado ")

                ' Regroups by hash alone, with the same ordering as the size query. Example: if
                ' a.txt, b.txt and c.txt all have 10 bytes but only a.txt and b.txt share a hash,
                ' the result is the group [a.txt, b.txt], and c.txt is dropped.
                Dim QueryLista_AgrupadosPorTamañosHash = From aFile In ListaDeTodosLosFicherosSintratados
                                                         Order By aFile.NombreCompletoFichero.FullName
                                                         Order By aFile.NombreCompletoFichero.NombreFicheroFileInfo.Length Descending
                                                         Group By ValorMd5Hash = aFile.ValorMd5Hash
                                                         Into grupoMismoHash = Group
                                                         Where grupoMismoHash.Count >= 2
                                                         Select grupoMismoHash

                ' Materialised so the logging, counting and filling loops share one result.
                Dim listaAgrupadosPorTamañosHash As IEnumerable(Of IEnumerable(Of ItemUnFicheroConHash)) = QueryLista_AgrupadosPorTamañosHash.ToList
                log.WriteEntry("[linq] para agrupar por el mismo valor Hash - Ok ")

                If Not (Me.TokenCancelacion = Nothing) Then
                    If Me.TokenCancelacion.IsCancellationRequested Then
                        Me.TaskStatus = TaskStatus.Canceled
                        If Not (Me.Progress Is Nothing) Then
                            ProcentajeEvent.Identificador = "Proceso cancelado por el usuario"
                            Me.Progress.Report(ProcentajeEvent)
                        End If
                        Exit Sub
                    End If

                End If

                '----------------------------------------
                '-- Progress 
                '----------------------------------------
                campoPorcentajeTextoInformacion = "Comprobación lista agrupada ficheros con mismo hash"
                ' ContadorDeFicherosRepetidos still holds the size-stage count here, which equals
                ' ContadorHash after a full pass, so this report shows the work as complete.
                campoPorcentajeTareaRealizada = ContadorHash
                campoPorcentajeValor100x100Trabajo = Me.ContadorDeFicherosRepetidos

                If (Not (Me.Progress Is Nothing)) Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = campoPorcentajeTextoInformacion
                    Me.Progress.Report(ProcentajeEvent)
                End If

                log.WriteEntry("----")
                log.WriteEntry(campoPorcentajeTextoInformacion)
                GrupoContador = 0
                For Each grupoMasDeUnFichero In listaAgrupadosPorTamañosHash
                    log.WriteEntry("----")
                    log.WriteEntry("----")
                    GrupoContador += 1

                    log.WriteEntry("Grupo [{0}] con [{1}] ficheros ", GrupoContador, grupoMasDeUnFichero.Count())

                    For Each FicheroDuplicado In grupoMasDeUnFichero
                        ' The hash is left-padded to 32 characters so the paths line up in the
                        ' log.
                        log.WriteEntry(" - [{0,-32}] - [{1}]", FicheroDuplicado.ValorMd5Hash, FicheroDuplicado.NombreCompletoFichero.FullName)
                    Next
                Next
                log.WriteEntry("/Eof Comprobación lista agrupada ficheros con mismo hash")
                log.WriteEntry("Contando el numero de grupos y ficheros finales")
                ' Counters now take their final values: the number of hash groups and the number
                ' of files inside them.
                Me.ContadorDeFicherosRepetidos = 0
                Me.ContadorDeGrupos = 0
                For Each grupoMasDeUnFichero In listaAgrupadosPorTamañosHash
                    Me.ContadorDeGrupos += 1
                    For Each FicheroDuplicado In grupoMasDeUnFichero
                        Me.ContadorDeFicherosRepetidos += 1
                    Next
                Next

                '--------------
                'Llenar la colleccion que se utiliza en la salida
                '--------------
                Me.ColeccionObservable.Clear()
                ContadorHash = 0
                For Each Grupo In listaAgrupadosPorTamañosHash
                    For Each Item In Grupo
                        ' Files are appended group by group in query order, so members of one hash
                        ' group stay adjacent in the output.
                        Me.ColeccionObservable.Add(Item)
                        ContadorHash = ContadorHash + 1

                    Next
                Next
                log.WriteEntry("Contando el numero de grupos [{0}] y ficheros`[{1}] finales", Me.ContadorDeGrupos, Me.ContadorDeFicherosRepetidos)

                '----------------------------------------
                '-- Final de la tarea debera terminar en canceled si proceda 
                '----------------------------------------
                Me.TaskStatus = TaskStatus.RanToCompletion

            Catch ex As Exception
                ' Any exception ends the run as Faulted with only its message logged, and it is
                ' not rethrown, so callers must check TaskStatus to detect failure.
                Me.TaskStatus = TaskStatus.Faulted
                log.WriteEntryError(ex.Message)

            Finally

                ' Runs on every exit path, including the Exit Sub on cancellation, so IsBusy never
                ' stays True after the method returns.
                Me.IsBusy = False

                '----------------------------------------
                '-- Liberar recursos
                '----------------------------------------
                log.Close()

            End Try

        End Sub


        ''' <summary>
        ''' Rebuilds the groups from ColeccionObservable with the same query the search uses.
        ''' Because the collection only holds members of hash groups of two or more, this yields the
        ''' same groups. An empty collection gives just the header lines.
        ''' </summary>
        Friend Function ToInforme() As String
            Dim Conta As Integer

            Dim QueryLista_AgrupadosPorTamañosHash = From aFile In Me.ColeccionObservable
                                                     Order By aFile.NombreCompletoFichero.FullName
                                                     Order By aFile.NombreCompletoFichero.NombreFicheroFileInfo.Length Descending
                                                     Group By ValorMd5Hash = aFile.ValorMd5Hash
                                                     Into grupoMismoHash = Group
                                                     Where grupoMismoHash.Count >= 2
                                                     Select grupoMismoHash

            Dim listaAgrupadosPorTamañosHash As IEnumerable(Of IEnumerable(Of ItemUnFicheroConHash)) = QueryLista_AgrupadosPorTamañosHash.ToList

            Dim ValorDevolver As String
            ' Formats with the current culture, so the group and file counts follow the user's
            ' number format.
            Using sw As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
                'Cabeceras
                sw.WriteLine("----")
                sw.WriteLine("Listado de ficheros repetidos, agrupados  por el mimo Hash")
                sw.WriteLine("----")

                Conta = 0
                For Each grupoMasDeUnFichero In listaAgrupadosPorTamañosHash
                    sw.WriteLine("----")
                    sw.WriteLine("----")
                    Conta += 1
                    sw.WriteLine("Grupo [{0}] con [{1}] ficheros ", Conta, grupoMasDeUnFichero.Count())

                    For Each FicheroDuplicado In grupoMasDeUnFichero
                        sw.WriteLine(" -- [{0,-32}] - [{1}]", FicheroDuplicado.ValorMd5Hash, FicheroDuplicado.NombreCompletoFichero.FullName)
                    Next
                Next

                ' Flushed before reading the text so nothing written is left out of the returned
                ' string.
                sw.Flush()
                ValorDevolver = sw.ToString
            End Using

            ' The report is passed to MostarTextoToNotePad before it is returned, so each call
            ' both shows the text and hands it back to the caller.
            Dll_Wpf_UC_Libreria_2020.Util.Lanzar.WpfLanzarNotepad.MostarTextoToNotePad(ValorDevolver)
            Return ValorDevolver
        End Function

#End Region

#Region "Interfaces ICommand"
        ''' <summary>
        ''' Raised only when CanExecute computes a result different from the previous one.
        ''' </summary>
        Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged
        ''' <summary>
        ''' Starts as True, so the first call made with an empty list already raises
        ''' CanExecuteChanged.
        ''' </summary>
        Protected campoCanExecuteAnterior As Boolean = True

        ''' <summary>
        ''' Besides answering the question, this updates the stored previous value and may raise
        ''' CanExecuteChanged, so every call, including the one made inside the search, can notify
        ''' listeners.
        ''' </summary>
        Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
            Dim valorDevolver As Boolean = True

            If (Me.ListaInicialFicheros Is Nothing) OrElse (Me.ListaInicialFicheros.Count = 0) Then
                valorDevolver = False
            End If

            ' Object.Equals compares the boxed Boolean values, so the event fires only on a real
            ' change from True to False or back.
            If Not (Object.Equals(Me.campoCanExecuteAnterior, valorDevolver)) Then
                Me.campoCanExecuteAnterior = valorDevolver
                RaiseEvent CanExecuteChanged(Me, New EventArgs)
            End If

            Return valorDevolver

        End Function

        ''' <summary>
        ''' Command entry point, which runs the whole search synchronously on the calling thread.
        ''' </summary>
        Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
            Me.AgruparFicherosPorMismoTamaño()
        End Sub


#End Region
    End Class

End Namespace
