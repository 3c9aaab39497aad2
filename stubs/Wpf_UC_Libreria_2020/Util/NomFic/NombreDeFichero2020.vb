' Stand-in for the maker's library Wpf_UC_Libreria_2020: written from the program's calls.
Namespace Util.NomFic

    ''' <summary>
    ''' A file name. Two instances for the same full path are equal, letter case aside.
    ''' </summary>
    Public Class NombreDeFichero2020
        Implements IDisposable

        Public Property NombreFicheroFileInfo As FileInfo
        Public Property NombreCompletoFicheroString As String

        Public Sub New(paramNombreCompletoFicheroString As String)
            Me.New(New FileInfo(paramNombreCompletoFicheroString))
            NombreCompletoFicheroString = paramNombreCompletoFicheroString
        End Sub

        Public Sub New(paramNombreFicheroFileInfo As FileInfo)
            NombreFicheroFileInfo = paramNombreFicheroFileInfo
            NombreCompletoFicheroString = paramNombreFicheroFileInfo?.FullName
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return NombreFicheroFileInfo?.FullName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return NombreFicheroFileInfo?.Name
            End Get
        End Property

        Public ReadOnly Property Ruta As String
            Get
                Return NombreFicheroFileInfo?.DirectoryName
            End Get
        End Property

        Public ReadOnly Property Length As Long
            Get
                Return NombreFicheroFileInfo.Length
            End Get
        End Property

        ''' <summary>
        ''' Asks the disk each time, not the FileInfo's cached state.
        ''' </summary>
        Public ReadOnly Property Exists As Boolean
            Get
                Return Not IsEmpty AndAlso File.Exists(FullName)
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return String.IsNullOrWhiteSpace(FullName)
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim otro = TryCast(obj, NombreDeFichero2020)
            Return otro IsNot Nothing AndAlso String.Equals(FullName, otro.FullName, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(FullName Is Nothing, 0, StringComparer.OrdinalIgnoreCase.GetHashCode(FullName))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            NombreFicheroFileInfo = Nothing
            NombreCompletoFicheroString = Nothing
        End Sub

    End Class

End Namespace
