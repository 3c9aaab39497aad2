' Builds, once at construction, the display strings for an application's window title, version and
' compile or install date, and exposes them read-only. Both constructors funnel into CalculosNew,
' which reads the entry assembly's file and attributes. The two Get properties only join the
' stored strings, and Dispose sets every string to Nothing.
Imports System.IO
Imports System.Reflection

Namespace Util.Menus

    <Serializable()>
    Public Class GetVersionInfo
        Implements IDisposable

#Region "Constructores"
        ''' <summary>
        ''' Constructor nulo que se utiliza para poder hacer la conversión
        ''' a XML
        ''' </summary>
        Sub New()
            MyBase.New()
            CalculosNew(String.Empty)
        End Sub
        Public Sub New(tituloVentana As String)
            MyBase.New()
            CalculosNew(tituloVentana)
        End Sub
#End Region 'Constructores

#Region "Propiedades"
        Private Sub CalculosNew(tituloVentana As String)
            ' Assumes the process has a managed entry assembly, since its Location is read on the
            ' next line.
            Dim miEnsamblado As Assembly = Assembly.GetEntryAssembly()

            Dim fileInfoEnsamblado = New FileInfo(miEnsamblado.Location)

            Me._NombreEnsamblado = System.IO.Path.GetFileNameWithoutExtension(fileInfoEnsamblado.Name)

            ' --- Sacamos la versión subversión o revisión
            Dim miversion As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

            ' A title that is empty, Nothing or only spaces falls back to the entry assembly's
            ' file name without extension.
            If String.IsNullOrWhiteSpace(tituloVentana) Then
                Me._TituloVentana = Me.NombreEnsamblado
            Else
                Me._TituloVentana = tituloVentana
            End If


            ' Local now is the fallback only when the assembly file cannot be found on disk.
            Dim dateCompile As DateTime = DateTime.Now
            ' No se devuelve la fecha local, sino la fecha tal y como se guarda en el sistema de ficheros
            ' ha sido modificada por última vez (UTC)
            If File.Exists(fileInfoEnsamblado.FullName) Then dateCompile = File.GetCreationTimeUtc(fileInfoEnsamblado.FullName)

            ' The text has a four-digit year and two-digit month, day, hour and minute, with no
            ' seconds.
            Me._FechaCompilacion = String.Format("Instalada: {0:0000}/{1:00}/{2:00} T {3:00}:{4:00} ",
                                                dateCompile.Year,
                                                dateCompile.Month,
                                                dateCompile.Day,
                                                dateCompile.Hour,
                                                dateCompile.Minute)

            ' A FechaCompilacionAttribute on the entry assembly takes priority: its date replaces
            ' the file date and the prefix changes from Instalada to Compilada.
            If Attribute.IsDefined(miEnsamblado, GetType(FechaCompilacionAttribute)) Then
                Dim miAttr As Attribute
                Dim fechaDeCompilacionAttribute As FechaCompilacionAttribute


                miAttr = Attribute.GetCustomAttribute(miEnsamblado, GetType(FechaCompilacionAttribute))
                If miAttr IsNot Nothing And TypeOf (miAttr) Is FechaCompilacionAttribute Then
                    fechaDeCompilacionAttribute = CType(miAttr, FechaCompilacionAttribute)
                    dateCompile = fechaDeCompilacionAttribute.FechaDeCompilacion

                    Me._FechaCompilacion = String.Format("Compilada: {0:0000}/{1:00}/{2:00} T {3:00}:{4:00} ",
                                                         dateCompile.Year,
                                                         dateCompile.Month,
                                                         dateCompile.Day,
                                                         dateCompile.Hour,
                                                         dateCompile.Minute)
                End If
            End If

            ' The version comes from the assembly containing this code, while the name and dates
            ' come from the entry assembly; only Major and Minor are kept.
            _VersionDosCifras = String.Format("Versión: {0}.{1}", miversion.Major, miversion.Minor)
        End Sub
        ''' <summary>
        ''' These read-only auto-properties are written only in CalculosNew and Dispose, through
        ''' their backing fields.
        ''' </summary>
        Public ReadOnly Property TituloVentana As String = String.Empty

        Public ReadOnly Property NombreEnsamblado As String = String.Empty

        Public ReadOnly Property VersionDosCifras As String = String.Empty

        Public ReadOnly Property FechaCompilacion As String = String.Empty
#End Region 'Propiedades

#Region "Metodos y Funciones"
        Public ReadOnly Property GetNombreVersionFechaCompilacion As String
            Get
                ' After Dispose all three parts are Nothing and format as empty, giving " -  - ".
                Return String.Format("{0} - {1} - {2}", Me.TituloVentana, Me.VersionDosCifras, Me.FechaCompilacion)
            End Get
        End Property
        Public ReadOnly Property GetVersionFechaCompilacion As String
            Get
                Return String.Format("{0} - {1}", Me.VersionDosCifras, Me.FechaCompilacion)
            End Get
        End Property
#End Region 'Metodos y Funciones

#Region "IDisposable Support"
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        Private disposedValue As Boolean
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                Me.disposedValue = True
                If disposing Then
                End If

                ' Runs only on the first call; the strings are cleared whatever the value of
                ' disposing.
                Me._FechaCompilacion = Nothing
                Me._NombreEnsamblado = Nothing
                Me._TituloVentana = Nothing

                Me._VersionDosCifras = Nothing
            End If
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)

            GC.SuppressFinalize(Me)
        End Sub
#End Region 'IDisposable Support

    End Class

End Namespace
