' Holds the helpers that HashDeUnFicheroCqsTask2021 uses around a hash computation: an enumeration
' of the supported algorithms, a factory that turns an enumeration value into a HashAlgorithm, and
' a converter from digest bytes to hexadecimal text. The class cannot be instantiated and exposes
' only shared members, plus the sentinel string used when no hash was computed.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography

Namespace Util.Criptografia

    Public NotInheritable Class HashUtil2021

#Region "Constantes"
        ''' <summary>
        ''' Computed results contain only the characters 0-9 and A-F, so this value, with its x, can
        ''' never equal a real digest.
        ''' </summary>
        Public Const VALOR_HASH_VACIO As String = "0x0000"
#End Region 'Constantes

#Region "Enumeraciones"

        <Description("Enumeración que describe los algoritmos de cálculo hash disponibles")>
        Public Enum HashMetodosE
            ''' <summary>
            ''' As value 0 this is also the enum's default, so an unset algorithm reads as None and
            ''' is rejected by the factory.
            ''' </summary>
            <Description("Ninguno")>
            None = 0

            <Description("Md5 Hash")>
            Md5Hash = 1

            <Description("Sha1 Hash")>
            Sha1Hash = 2

            <Description("Sha256 Hash")>
            Sha256Hash = 3

            <Description("Sha384 Hash")>
            Sha384Hash = 4

            <Description("Sha512 Hash")>
            Sha512Hash = 5
        End Enum

#End Region 'Enumeraciones

#Region "Constructores"

        Private Sub New()
            ' --- Este constructor desactivar la carga del mismo 
        End Sub

#End Region 'Constructores

#Region "Metodos"

        ''' <summary>
        ''' Creamos el objeto criptografico para el calculo del valor Hash
        ''' </summary>
        ''' <param name="paramAlgortimoDelCalculoHash">La enumeración que describe el algoritmo a utilizar</param>
        ''' <returns>Un objeto basado en la clase HyshAlgortim</returns>
        Protected Friend Shared Function FabricaAlgortimoCriptografico(paramAlgortimoDelCalculoHash As HashMetodosE) As HashAlgorithm
            ' The caller owns and must dispose the returned object; HashDeUnFicheroCqsTask2021
            ' does so with a Using block.
            Dim HashCryp As HashAlgorithm

            Select Case paramAlgortimoDelCalculoHash
                ' None throws ArgumentException, with the parameter name given as
                ' algortimoCalculoHash.
                Case HashUtil2021.HashMetodosE.None
                    Throw New ArgumentException("PROBLEMA" & Environment.NewLine &
                                                "No se ha elegido ningún método para el calculo del valor Hash" & Environment.NewLine &
                                                "No se realiza ningún calculo" & Environment.NewLine,
                                                "algortimoCalculoHash")
                Case HashUtil2021.HashMetodosE.Md5Hash
                    ' Each case creates a new instance, so separate calls never share algorithm
                    ' state.
                    HashCryp = New MD5CryptoServiceProvider
                Case HashUtil2021.HashMetodosE.Sha1Hash
                    HashCryp = New SHA1Managed()
                Case HashUtil2021.HashMetodosE.Sha256Hash
                    HashCryp = New SHA256Managed()
                Case HashUtil2021.HashMetodosE.Sha384Hash
                    HashCryp = New SHA384Managed()
                Case HashUtil2021.HashMetodosE.Sha512Hash
                    HashCryp = New SHA512Managed()
                ' Reached only by an integer cast to HashMetodosE that matches no member, e.g.
                ' CType(9, HashMetodosE). The report records the method, the enum type and the raw
                ' value before throwing InvalidEnumArgumentException.
                Case Else
                    Dim msgError As String

                    Using swMsgError As New StringWriter(CultureInfo.CurrentCulture)
                        swMsgError.WriteLine(" ### ERROR ### ")
                        swMsgError.WriteLine("Hora (UTC) = " & DateTime.UtcNow.ToString("u", CultureInfo.CurrentCulture))
                        ' GetCurrentMethod here yields FabricaAlgortimoCriptografico and its
                        ' declaring class HashUtil2021.
                        swMsgError.WriteLine("Nombre de la clase    = " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name)
                        swMsgError.WriteLine("Nombre de la función  = " & System.Reflection.MethodBase.GetCurrentMethod.Name)

                        ' ---
                        ' --- Grabamos las cabeceras
                        ' ---
                        swMsgError.WriteLine("Enumeración = " & GetType(HashUtil2021.HashMetodosE).ToString())
                        swMsgError.WriteLine("Valor de la enumeración = " & CInt(paramAlgortimoDelCalculoHash))
                        swMsgError.WriteLine("Mensaje de error: ")
                        swMsgError.WriteLine("  ¡¡¡ OJITO !!!Este error (normalmente) se produce  ")
                        swMsgError.WriteLine("  porque se a modificado la enumeración y no se ha   ")
                        swMsgError.WriteLine("  modificado los valores en la función que la utiliza ")

                        swMsgError.Flush()
                        msgError = swMsgError.ToString()
                    End Using
                    ' --- Enviamos el texto del error a la excepción
                    Throw New System.ComponentModel.InvalidEnumArgumentException(msgError)
            End Select

            Return HashCryp

        End Function

        ''' <summary>
        ''' Convierte las matriz de bytes a una cadena exadecimal
        ''' </summary>
        ''' <param name="paramMatrizBytesConElValorHash">Matriz con el valor calculado</param>
        ''' <returns>La cadena en formato "0123456789ABCDEF"</returns>
        Protected Friend Shared Function ConvertMatrizBytesToCadenaExadecimal(paramMatrizBytesConElValorHash As Byte()) As String
            ' Each byte becomes exactly two uppercase hex digits, so bytes {10, 255} give 0AFF and
            ' a 64-byte SHA-512 digest gives 128 characters; an empty array gives an empty string.
            Using swValorHexa = New StringWriter(CultureInfo.CurrentCulture)

                For Each b As Byte In paramMatrizBytesConElValorHash
                    swValorHexa.Write(b.ToString("X2", CultureInfo.CurrentCulture))
                Next

                ' --- Grabamos los datos
                swValorHexa.Flush()
                Return swValorHexa.ToString
            End Using

        End Function

#End Region 'Metodos

    End Class

End Namespace
