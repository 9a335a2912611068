' Filesystem helpers: recursive folder listing with caller filters, byte-level read/write, SHA1 of
' a file, comparison of two listings, and gzip decompression. ndReadFolder walks a tree and yields
' clsFileInfo entries holding paths relative to the root plus last-write times. ndCheckDiff
' consumes two such lists, matching entries by relative name, so both lists must come from
' listings built the same way.
Imports ns.A._clsAppoggio
Imports System.IO
Imports System.IO.Compression

Public Module ndIO

    Public Function ndReadFolder(cartella As String, delLeggiFile As delReadFile, delLeggiCartella As delReadFolder) As List(Of clsFileInfo)
        ' Convenience overload that wraps the path in a DirectoryInfo.
        Return ndReadFolder(New DirectoryInfo(cartella), delLeggiFile, delLeggiCartella)
    End Function

    Public Function ndReadFolder(cartella As DirectoryInfo, delLeggiFile As delReadFile, delLeggiCartella As delReadFolder) As List(Of clsFileInfo)
        Dim lstRis As New List(Of clsFileInfo)
        readFileRic(cartella, cartella, delLeggiFile, delLeggiCartella, lstRis)
        Return lstRis
    End Function

    ''' <summary>
    ''' Files of the current folder are handled before its subfolders, so results list each folder's
    ''' files ahead of deeper levels.
    ''' </summary>
    Private Sub readFileRic(cartellaIniziale As DirectoryInfo, cartellaCorrente As DirectoryInfo, delLeggiFile As delReadFile, delLeggiCartella As delReadFolder, lstRis As List(Of clsFileInfo))

        For Each fi As FileInfo In cartellaCorrente.GetFiles()
            ' The relative name is the full name minus the root's full path, e.g. root C:\a and
            ' file C:\a\b\c.txt gives \b\c.txt, then b\c.txt once the leading separator is
            ' removed.
            Dim nomeRip As String = fi.FullName.Substring(cartellaIniziale.FullName.Length)
            If nomeRip.StartsWith(Path.DirectorySeparatorChar) Then nomeRip = nomeRip.Substring(1)

            ' A missing file filter accepts every file; otherwise the delegate decides using the
            ' FileInfo and the relative name.
            If IsNothing(delLeggiFile) OrElse delLeggiFile(fi, nomeRip) Then
                lstRis.Add(New clsFileInfo(nomeRip, fi.LastWriteTime))
            End If
        Next

        For Each di As DirectoryInfo In cartellaCorrente.GetDirectories()
            Dim nomeRip As String = di.FullName.Substring(cartellaIniziale.FullName.Length)
            If nomeRip.StartsWith(Path.DirectorySeparatorChar) Then nomeRip = nomeRip.Substring(1)

            ' A folder the filter rejects is not descended into, so none of its files or
            ' subfolders appear.
            If IsNothing(delLeggiCartella) OrElse delLeggiCartella(di, nomeRip) Then
                readFileRic(cartellaIniziale, di, delLeggiFile, delLeggiCartella, lstRis)
            End If
        Next
    End Sub

    Public Function ndReadFile(fileName As String) As Byte()
        Return File.ReadAllBytes(fileName)
    End Function

    ''' <summary>
    ''' With createFolder the missing parent folders are created first; without it, writing into a
    ''' folder that does not exist fails.
    ''' </summary>
    Public Sub ndWriteFile(fileName As String, dati As Byte(), Optional createFolder As Boolean = False)
        If createFolder Then
            Dim fi As New FileInfo(fileName)
            fi.Directory.Create()
        End If

        File.WriteAllBytes(fileName, dati)
    End Sub

    Public Function ndHashSHA1(fileName As String) As Byte()
        ' Reads the whole file into memory before hashing.
        Return _byteArray.ndHashSHA1(ndReadFile(fileName))
    End Function

    ''' <summary>
    ''' Returns added (only in source), modified (present in both with differing last-write times)
    ''' and deleted (only in destination). Names are matched case-insensitively; a duplicate name
    ''' within one list makes Dictionary.Add throw.
    ''' </summary>
    Public Function ndCheckDiff(lstSrc As List(Of clsFileInfo), lstDes As List(Of clsFileInfo)) As List(Of clsCheckDiffRis)
        Dim lstRis As New List(Of clsCheckDiffRis)
        Dim dicDes As New Dictionary(Of String, clsFileInfo)(New ndGen.clsCaseInsensitiveEqualityComparer())
        Dim dicSrc As New Dictionary(Of String, clsFileInfo)(New ndGen.clsCaseInsensitiveEqualityComparer())

        For Each fi As clsFileInfo In lstDes
            dicDes.Add(fi.nome, fi)
        Next

        For Each fi As clsFileInfo In lstSrc
            dicSrc.Add(fi.nome, fi)
            If dicDes.ContainsKey(fi.nome) Then
                ' Any difference counts, whether the source is newer or older; files with equal
                ' times are not reported.
                If dicDes(fi.nome).dataUltimaModifica <> fi.dataUltimaModifica Then
                    lstRis.Add(New clsCheckDiffRis(fi, ndEnum.enCheckDiff.modified))
                End If
            Else
                lstRis.Add(New clsCheckDiffRis(fi, ndEnum.enCheckDiff.added))
            End If
        Next

        ' Runs after the source pass has filled dicSrc, so every source name is known before
        ' deletions are decided.
        For Each fi As clsFileInfo In lstDes
            If Not dicSrc.ContainsKey(fi.nome) Then
                lstRis.Add(New clsCheckDiffRis(fi, ndEnum.enCheckDiff.deleted))
            End If
        Next

        Return lstRis
    End Function

    Public Sub ndDecompressFile(ByVal sourcePathName As String, ByVal destPathName As String, Optional blockDimension As Integer = 4096)
        Using fileIn As New FileStream(sourcePathName, FileMode.Open, FileAccess.Read)
            Using gzipStream As New GZipStream(fileIn, CompressionMode.Decompress)
                Using fileOut As New FileStream(destPathName, FileMode.Create, FileAccess.Write)
                    Dim lenBuff As Integer
                    Dim buffer As Byte()

                    ' ReDim gives blockDimension + 1 elements; each read asks for at most
                    ' blockDimension bytes.
                    ReDim buffer(blockDimension)

                    Do
                        lenBuff = gzipStream.Read(buffer, 0, blockDimension)
                        ' The final read returns 0, so one zero-length write happens just before
                        ' the loop ends.
                        fileOut.Write(buffer, 0, lenBuff)
                    Loop While (lenBuff <> 0)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Filter delegates for ndReadFolder: returning True includes the file or descends into the
    ''' folder.
    ''' </summary>
    Public Delegate Function delReadFile(fi As FileInfo, relativeFileName As String) As Boolean
    Public Delegate Function delReadFolder(di As DirectoryInfo, relativePath As String) As Boolean


End Module
