' Hosts the results view of a duplicate-file search. When the embedded file-finding control
' reports that its task is complete, a BusquedaFicherosIguales run starts on a worker thread with
' a progress reporter and a fresh cancellation token. If that run succeeds, its observable
' collection is bound to the list and grouped by MD5 hash. Users mark files for deletion by
' selecting rows or ticking checkboxes, and each new mark is checked so that at least one file of
' every hash group stays unmarked. Commands delete the marked files or clear the marks, a summary
' label is rebuilt after each change, and the cancel button stops a run still in progress and
' empties the results.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports Dll_Wpf_UC_Libreria_2020.Util
Imports HerramientaBuscaRepetidos2021.LayerModelo

Partial Public Class UCBusquedaRepes

   'asyncrona
   Private Progress As New Progress(Of Numeros.PorcentajeRealizadoEventArgs) _
      (Sub(percentaje)
          ' Progress captures the UI synchronization context when the control is constructed, so
          ' this callback runs on the UI thread even though the reports come from the worker
          ' started in AccionButtonEjecutar.
          Me.ControlBuscaFicherosTask.ZAccesoTextBoxInformacionText =
             percentaje.Identificador & Environment.NewLine _
             & percentaje.TiempoRestanteParaAcabarToString
          Me.ControlBuscaFicherosTask.ZAccesoProgressBarValue = percentaje.ProcentajeRealizado
       End Sub)

   ''' <summary>
   ''' A new source replaces this one at the start of every search, and the token below is then
   ''' taken again from whichever source is current.
   ''' </summary>
   Private SourceCancellationToken As New System.Threading.CancellationTokenSource
   Private TokenCancellation As System.Threading.CancellationToken = SourceCancellationToken.Token

#Region "Comandos"
   Private Sub RCBarraBotonesInferiorBorrarSeleccionadosCmd_Executed(sender As Object, e As Windows.Input.ExecutedRoutedEventArgs)
      Me.AccionBorrarSeleccionados()
      e.Handled = True
   End Sub
   Private Sub RCBarraBotonesInferiorDeseleccionarFicherosCmd_Executed(sender As Object, e As Windows.Input.ExecutedRoutedEventArgs)

      Me.AccionDeseleccionarFicheros()
      e.Handled = True
   End Sub

   ''' <summary>
   ''' Enabled only when a search result exists and at least one of its files is marked; the
   ''' deselect command below follows the same rule.
   ''' </summary>
   Private Sub RCBarraBotonesInferiorBorrarSeleccionadosCmd_CanExecute(sender As Object, e As Windows.Input.CanExecuteRoutedEventArgs)
      If Me.ObjContenidoBuscadorFicherosIguales Is Nothing Then
         e.CanExecute = False
      Else
         If Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable.CountTodosLosFicherosSeleccionados > 0 Then
            e.CanExecute = True
         Else
            e.CanExecute = False
         End If
      End If
      e.Handled = True
   End Sub

   Private Sub RCBarraBotonesInferiorDeseleccionarFicherosCmd_CanExecute(sender As Object, e As Windows.Input.CanExecuteRoutedEventArgs)
      If Me.ObjContenidoBuscadorFicherosIguales Is Nothing Then
         e.CanExecute = False
      Else
         If Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable.CountTodosLosFicherosSeleccionados > 0 Then
            e.CanExecute = True
         Else
            e.CanExecute = False
         End If
      End If
      e.Handled = True
   End Sub

   ''' <summary>
   ''' The marked items are removed first, and then the list selection is cleared, which makes
   ''' SelectionChanged run SeleccionFalse on the rows that were selected and refresh the summary
   ''' label.
   ''' </summary>
   Private Sub AccionBorrarSeleccionados()
      If Me.ObjContenidoBuscadorFicherosIguales Is Nothing Then Return
      Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable.BorrarElementosSeleccionadosParaBorrar()
      Me.AccionDeseleccionarFicheros()
   End Sub


   Private Sub AccionDeseleccionarFicheros()
      Me.ListViewUnselectAll()
   End Sub


#End Region

#Region "buscar"

   ''' <summary>
   ''' Completion of the file-finding task is what starts the duplicate search, so every finished
   ''' scan triggers a new hashing run over its results.
   ''' </summary>
   Private Sub ControlBuscaFicherosTask_ZTaskCompletado(sender As Object, e As RoutedEventArgs) Handles ControlBuscaFicherosTask.ZTaskCompletado
      Me.AccionButtonEjecutar()
      e.Handled = True
   End Sub


#End Region

#Region "Buscar Repetidos"
   Public Property ObjContenidoBuscadorFicherosIguales As BusquedaFicherosIguales
#End Region

   Private Sub ControlBuscaFicherosTask_ZTaskBotonCancelarPulsado(sender As Object, e As RoutedEventArgs) Handles ControlBuscaFicherosTask.ZTaskBotonCancelarPulsado
      Me.ControlListView.UnselectAll()
      If Me.ObjContenidoBuscadorFicherosIguales Is Nothing Then Return
      ' The source is disposed once its run ends, so only a run not yet ended is cancelled.
      If Me.ObjContenidoBuscadorFicherosIguales.TaskStatus < TaskStatus.RanToCompletion Then Me.SourceCancellationToken.Cancel()
      ' The results are emptied whether or not a run was cancelled, so a finished result set is
      ' discarded as well.
      Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable.Clear()
   End Sub

   ''' <summary>
   ''' Acts on the list's currently selected item rather than on the checkbox's own row; when
   ''' nothing is selected, SeleccionTrue ignores the null.
   ''' </summary>
   Private Sub CheckBoxFicheroSeleccionado_Checked(sender As Object, e As RoutedEventArgs)
      Dim objSender As ItemUnFicheroConHash = CType(Me.ControlListView.SelectedItem, ItemUnFicheroConHash)

      SeleccionTrue(objSender)
      e.Handled = True
   End Sub

   Private Sub CheckBoxFicheroSeleccionado_UnChecked(sender As Object, e As RoutedEventArgs)
      Dim objSender As ItemUnFicheroConHash = CType(Me.ControlListView.SelectedItem, ItemUnFicheroConHash)
      SeleccionFalse(objSender)
      e.Handled = True
   End Sub

   ''' <summary>
   ''' Removed items are unmarked before added items are marked, so the per-group counts read by
   ''' AuxControlPermitirBorrados already exclude rows that have just left the selection.
   ''' </summary>
   Private Sub ControlListView_SelectionChanged(sender As Object, args As SelectionChangedEventArgs) Handles ControlListView.SelectionChanged
      For Each objSender As ItemUnFicheroConHash In args.RemovedItems
         SeleccionFalse(objSender)
      Next
      For Each objSender As ItemUnFicheroConHash In args.AddedItems
         SeleccionTrue(objSender)
      Next
      args.Handled = True


   End Sub

   ''' <summary>
   ''' Refuses a new mark when it would leave its group with no unmarked file, and the counts are
   ''' read before the flag is set. Example: a group of 3 with 2 already marked gives 3 - 1 = 2
   ''' &lt;= 2, so the mark is refused; with 1 marked, 2 &lt;= 1 is false, so it is allowed. Expects
   ''' a search result to exist.
   ''' </summary>
   Private Function AuxControlPermitirBorrados(ByRef paramObjSeleccionado As ItemUnFicheroConHash) As Boolean
      Dim loretorno As Boolean = True
      Dim ContenidoNodo As Int32
      Dim contenidoSeleccionadosEnNodo As Int32
      ContenidoNodo = Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable.CountFicherosNodo(paramObjSeleccionado)
      contenidoSeleccionadosEnNodo = Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable.CountFicherosSeleccionados(paramObjSeleccionado)
      If ContenidoNodo - 1 <= contenidoSeleccionadosEnNodo Then
         loretorno = False
         MessageBox.Show("NO se puede borrar, todos los ficheros del nodo seleccionado", "PROBLEMA", MessageBoxButton.OK)
      End If
      Return loretorno
   End Function

   Private Sub SeleccionFalse(ByRef ObjSeleccionado As ItemUnFicheroConHash)
      If ObjSeleccionado Is Nothing Then Return
      If ObjSeleccionado.SeleccionadoParaBorrar = True Then
         ObjSeleccionado.SeleccionadoParaBorrar = False
      End If
      Me.SetInfoSeleccionados()
   End Sub

   Private Sub SeleccionTrue(ByRef ObjSeleccionado As ItemUnFicheroConHash)
      If ObjSeleccionado Is Nothing Then Return
      If ObjSeleccionado.SeleccionadoParaBorrar = False Then
         If Me.AuxControlPermitirBorrados(ObjSeleccionado) Then
            ObjSeleccionado.SeleccionadoParaBorrar = True
         Else
            ' On refusal the whole list selection is cleared, which through SelectionChanged also
            ' unmarks every row that was selected.
            Me.AccionDeseleccionarFicheros()
         End If
      End If
      Me.SetInfoSeleccionados()
   End Sub

   ''' <summary>
   ''' Opens the first selected file with the program the shell associates with it, and any
   ''' exception is reported in the info box instead of propagating.
   ''' </summary>
   Private Sub ControlListView_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
      If Me.ControlListView.SelectedItems.Count > 0 Then
         Try
            Me.EscribeUnaLineaEnTxtBoxInformacion("Abriendo el fichero, con el visor por defecto")
            Dim ObjSenderItem As ItemUnFicheroConHash = CType(Me.ControlListView.SelectedItems.Item(0), ItemUnFicheroConHash)
            Me.EscribeUnaLineaEnTxtBoxInformacion($"Doble Clic en [{ObjSenderItem.NombreCompletoFichero.FullName}]")
            System.Diagnostics.Process.Start(ObjSenderItem.NombreCompletoFichero.FullName, Nothing)
         Catch ex As Exception
            Me.EscribeUnaLineaEnTxtBoxInformacion("Problemas al abrir el fichero")
            Me.EscribeUnaLineaEnTxtBoxInformacion(ex.Message)
         End Try
      End If
      e.Handled = True
   End Sub

   ''' <summary>
   ''' Rebinds the list to the result collection and groups rows by their ValorMd5Hash property, so
   ''' identical files appear under one group header.
   ''' </summary>
   Private Sub ActualizarListViewDataBindig()
      Dim scrollvener As New ScrollViewer With {
         .VerticalScrollBarVisibility = ScrollBarVisibility.Visible}

      Me.ControlListView.View = Nothing
      Me.ControlListView.DataContext = Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable
      Me.ControlListView.ItemsSource = Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable
      Dim _itemsViewControlListView As CollectionView = CType(CollectionViewSource.GetDefaultView(Me.ControlListView.ItemsSource), CollectionView)

      ' Clearing first keeps repeated rebinds from stacking a second grouping level on the same
      ' default view.
      _itemsViewControlListView.GroupDescriptions.Clear()
      Dim ObjGroupBydynamic = New PropertyGroupDescription("ValorMd5Hash")

      _itemsViewControlListView.GroupDescriptions.Add(ObjGroupBydynamic)

      scrollvener.Content = _itemsViewControlListView

      Me.SetInfoSeleccionados()
   End Sub

   Private Sub EscribeUnaLineaEnTxtBoxInformacion(paramUnaLinea As String)
      Me.ControlBuscaFicherosTask.ZAccesoTextBoxInformacionText = paramUnaLinea
   End Sub

   Private Sub ListViewUnselectAll()
      Me.ControlListView.UnselectAll()
   End Sub

   ''' <summary>
   ''' Counts come from the file-finding control's counters and from the current search result, so
   ''' this expects a search result to exist.
   ''' </summary>
   Private Sub SetInfoSeleccionados()
      Dim infoDirTratados As String
      Using str As New StringWriter
         str.Write("{0,-11} [{1,4}] ", " Explorados ", CType(Me.ControlBuscaFicherosTask.ZAccesoAlBuscadorDeFicheros.ContadoresFicheros, Numeros.DiccionarioContadores).ZGetTotalTratados)
         str.Write("{0,-11} [{1,4}] ", " Aceptados  ", CType(Me.ControlBuscaFicherosTask.ZAccesoAlBuscadorDeFicheros.ContadoresFicheros, Numeros.DiccionarioContadores).ZGetTotalAceptados)
         str.Write("{0,-11} [{1,4}] ", " Rechazados ", CType(Me.ControlBuscaFicherosTask.ZAccesoAlBuscadorDeFicheros.ContadoresFicheros, Numeros.DiccionarioContadores).ZGetTotalRechazados)
         str.Flush()
         infoDirTratados = str.ToString
      End Using

      Dim infoFicherosTratados As String
      Using str As New StringWriter
         str.Write("       ")
         ' The format {0,-11} [{1,4}] pads the label on the right to 11 characters and the number
         ' on the left to 4, so a count of 42 shows as [  42].
         str.Write("{0,-11} [{1,4}]       ", " Grupos ", Me.ObjContenidoBuscadorFicherosIguales.ContadorDeGrupos)
         str.Write("{0,-11} [{1,4}]       ", " Repetidos ", Me.ObjContenidoBuscadorFicherosIguales.ContadorDeFicherosRepetidos)
         str.Write("{0,-11} [{1,4}]       ", " Seleccionados ", Me.ObjContenidoBuscadorFicherosIguales.ColeccionObservable.CountTodosLosFicherosSeleccionados)
         str.Flush()
         infoFicherosTratados = str.ToString
      End Using
      Me.LabelInformacion.Content = $" |  {infoFicherosTratados}  | "

   End Sub

   ''' <summary>
   ''' Declared Async Sub so the completion event can call it; the hashing work runs on a
   ''' thread-pool thread, and everything after the Await resumes on the UI thread.
   ''' </summary>
   Private Async Sub AccionButtonEjecutar()
      Me.SourceCancellationToken = New System.Threading.CancellationTokenSource
      Me.TokenCancellation = SourceCancellationToken.Token
      ' A search started while this one hashes replaces the field, so this run disposes its own.
      Dim SourceDeEstaEjecucion = Me.SourceCancellationToken

      'Visualizar estado Tras Ejecutarse
      Me.ControlBuscaFicherosTask.ZAccesoTextBoxInformacionText = $"Iniciando el proceso....  Espera"

      ' The result object is replaced before the run begins, so the command checks and the cancel
      ' button see the new run's TaskStatus while it hashes.
      Me.ObjContenidoBuscadorFicherosIguales = New BusquedaFicherosIguales(
         Me.ControlBuscaFicherosTask.ZColeccionObservableFicherosEncontradosFI,
         Me.Progress, Me.TokenCancellation)

      ' Running ExecuteTrabajo through Task.Run keeps the UI responsive while progress reports
      ' arrive through Progress.
      Await System.Threading.Tasks.Task.Run(Sub() Me.ObjContenidoBuscadorFicherosIguales.ExecuteTrabajo())

      ' Only a completed run is bound to the list; faulted and cancelled runs just report their
      ' state, and the list keeps the collection it was bound to before.
      Select Case Me.ObjContenidoBuscadorFicherosIguales.TaskStatus
         Case TaskStatus.RanToCompletion
            Me.ControlBuscaFicherosTask.ZAccesoTextBoxInformacionText = "¡¡ Hecho!!"
            Me.ActualizarListViewDataBindig()
         Case TaskStatus.Faulted
            Me.ControlBuscaFicherosTask.ZAccesoTextBoxInformacionText = "error no controlado"
         Case TaskStatus.Canceled
            Me.ControlBuscaFicherosTask.ZAccesoTextBoxInformacionText = "Cancelado por el usuario"
      End Select
      SourceDeEstaEjecucion.Dispose()
   End Sub

End Class
