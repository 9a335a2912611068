Imports System.Security.Cryptography
Imports System.Collections.Generic
Imports System.IO

Namespace nsGen
Public Module _string

#Region "ndToByteArray"
    ''' <summary>
    ''' Restituisce un array di byte contenente i codici ascii dei caratteri della stringa
    ''' </summary>
    ''' <param name="str">Stringa da convertire in un array di byte</param>
    <Obsolete("ndToByteArray", False)>
    Public Function fnStrToByte(ByVal str As String) As Byte()
        ' Encoding.Default is the machine's ANSI code page, so the bytes depend on system settings
        ' and characters it cannot represent are replaced.
        Return System.Text.Encoding.Default.GetBytes(str) 'Converte i caratteri nei valori ASCII corrispondenti
    End Function
#End Region

#Region "ndCrypt"
    ''' <summary>
    ''' Restituisce un array di byte contenente la stringa crittografata
    ''' </summary>
    ''' <param name="str">Stringa da crittografare</param>
    <Obsolete("ndCrypt", False)>
    Public Function fnCrypt(ByVal str As String) As Byte()
        Dim strByte() As Byte
        Dim aes As Rijndael
        Dim ct As ICryptoTransform
        Dim encStr() As Byte

        strByte = ndToByteArray(str, ndEnum.enTextEncoding.Default)

        'Cripta i byte usando l'AES e codifica il risultato con un array di byte
        aes = Rijndael.Create()
        ' A 256-bit block is Rijndael outside the AES standard. Decryption needs Rijndael with the
        ' same block size, and the IV must be 32 bytes.
        aes.BlockSize = 256

        ' The key and IV are the same on every call, so equal strings produce equal bytes.
        ct = aes.CreateEncryptor(nsAppoggio._Appoggio.k2, nsAppoggio._Appoggio.i2)

        ' Padding rounds the output up to whole 32-byte blocks. For example, 40 input bytes give
        ' 64, and an empty string gives 32.
        encStr = ct.TransformFinalBlock(strByte, 0, strByte.Length)

        Return encStr
    End Function

    ''' <summary>
    ''' Restituisce un array di byte contenente la stringa crittografata
    ''' </summary>
    ''' <param name="str">Stringa da crittografare</param>
    ''' <param name="i">Vettore di inizializzazione</param>
    ''' <param name="k">Chiave</param>
    <Obsolete("ndCrypt", True)>
    Public Function fnCrypt(ByVal str As String, ByVal k As Byte(), ByVal i As Byte()) As Byte()
        Dim strByte() As Byte
        Dim aes As Rijndael
        Dim ct As ICryptoTransform
        Dim encStr() As Byte

        strByte = ndToByteArray(str, ndEnum.enTextEncoding.Default)

        'Cripta i byte usando l'AES e codifica il risultato con un array di byte
        aes = Rijndael.Create()
        aes.BlockSize = 256

        ' k must be 16, 24 or 32 bytes long, and i must be 32 bytes because of the block size.
        ct = aes.CreateEncryptor(k, i)

        encStr = ct.TransformFinalBlock(strByte, 0, strByte.Length)

        Return encStr
    End Function
#End Region

#Region "ndIsInList"
    ''' <summary>
    ''' Restituisce true se nell'elenco strArray è presente la stringa str. Nel confronto ignora le differenze tra maiuscole e minuscole
    ''' </summary>
    ''' <param name="str">Stringa da cercare nell'elenco strArray</param>
    ''' <param name="strArray">Array di stringhe in cui cercare str</param>
    <Obsolete("ndIsInList", False)>
    Public Function ndIsInList(ByVal str As String, ByVal ParamArray strArray() As String) As Boolean
        ' A Nothing list or a Nothing str gives False. Nothing entries in the list never match.
        If IsNothing(strArray) = True Then
            Return False
        End If

        If IsNothing(str) = True Then
            Return False
        End If

        For j As Integer = 0 To strArray.Length - 1
            If str.Equals(strArray(j), StringComparison.OrdinalIgnoreCase) = True Then
                Return True
            End If
        Next

        Return False
    End Function
#End Region

#Region "ndLeft"
    ''' <summary>
    ''' Restituisce la stringa str a partire dal primo carattere fino a strFine (escluso)
    ''' </summary>
    ''' <param name="str">Stringa da restituire in parte</param>
    ''' <param name="strFine">Stringa che indica il punto in cui troncare str</param>
    ''' <param name="blnCaseSensitive">Parametro che indica se tenere conto della differenza tra maiuscole/minuscole</param>
    <Obsolete("ndLeft", True)>
    Public Function fnEndTo(ByVal str As String, ByVal strFine As String, ByVal blnCaseSensitive As Boolean) As Boolean
        Dim inizio As Integer

        'Cerca la posizione in cui la stringa viene troncata. La tronca quando trova la parola strFine
        If blnCaseSensitive = True Then
            ' This IndexOf overload compares using the current culture, while the other branch
            ' compares ordinally. An empty strFine is found at 0.
            inizio = str.IndexOf(strFine)
        Else
            inizio = str.IndexOf(strFine, StringComparison.OrdinalIgnoreCase)
        End If

        'Se la stringa non è contenuta in str, allora restituisce la stringa così com'è
        If inizio = -1 Then
            Return str
        End If

        'Altrimenti la tronca
        Return str.Substring(0, inizio)
    End Function
#End Region

    ''' <summary>
    ''' These three throw NullReferenceException when str is Nothing. They compare ordinally and
    ''' ignore case.
    ''' </summary>
    Public Function fnEquals(ByVal str As String, ByVal strDaConfrontare As String) As Boolean
        Return str.Equals(strDaConfrontare, System.StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function fnStartsWith(ByVal str As String, ByVal strDaConfrontare As String) As Boolean
        Return str.StartsWith(strDaConfrontare, System.StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function fnEndsWith(ByVal str As String, ByVal strDaConfrontare As String) As Boolean
        Return str.EndsWith(strDaConfrontare, System.StringComparison.OrdinalIgnoreCase)
    End Function

#Region "ndReadFile"
    ''' <summary>
    ''' Legge dal file nomeFile e carica qunto letto in un array di byte
    ''' </summary>
    ''' <param name="nomeFile">Nome file da leggere</param>
    <Obsolete("ndReadFile", False)>
    Public Function fnReadFile(ByVal nomeFile As String) As Byte()
        Dim vals() As Byte

        ' FileShare.ReadWrite lets other processes keep the file open for writing while it is
        ' read.
        Using fsInput As New FileStream(nomeFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' The buffer is sized from the length at open time. An empty file gives an empty
            ' array.
            ReDim vals(fsInput.Length - 1)
            fsInput.Read(vals, 0, fsInput.Length)

            Return vals
        End Using
    End Function
#End Region

#Region "ndToDictionary"
    ''' <summary>
    ''' Restituisce un dictionary (case insensitive) con un elemento
    ''' </summary>
    ''' <param name="str">Chiave dell'elemento</param>
    ''' <param name="value">Valore dell'elemento</param>
    <Obsolete("ndToDictionary", False)>
    Public Function toLstPar(ByVal str As String, ByVal value As Object) As Dictionary(Of String, Object)
        Dim lstPar As Dictionary(Of String, Object)

        lstPar = New Dictionary(Of String, Object)(New ndGen.clsCaseInsensitiveEqualityComparer)
        ' A Nothing str makes Add throw ArgumentNullException.
        lstPar.Add(str, value)

        Return lstPar
    End Function
#End Region
End Module
End Namespace
