' Stand-in for Office (Word and Excel), shared part: where a document or workbook goes when it is printed or shown.
' There is no screen or printer behind the stand-in, so "shown" and "printed" both mean written as text to a file
' in the output folder: the folder named by the environment variable OFFICE_STAMPE, or else "stampe" beside the
' program (created when missing). Each document or workbook keeps one file there, chosen when it is first written
' (its name, then _2, _3 ... if that file already exists) and written again with its latest content each time.
Imports System.IO
Imports System.Text

Friend Module Output
    Friend ReadOnly Utf8 As New UTF8Encoding(False)
    Private ReadOnly _claimed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Friend Function Folder() As String
        Dim f As String = Environment.GetEnvironmentVariable("OFFICE_STAMPE")
        If String.IsNullOrEmpty(f) Then f = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "stampe")
        Directory.CreateDirectory(f)
        Return f
    End Function

    ''' <summary>Writes text to the output file of an object, choosing that file on the first call.</summary>
    Friend Sub Write(ByRef outputPath As String, name As String, text As String)
        If outputPath Is Nothing Then
            SyncLock _claimed
                Dim baseName As String = Path.Combine(Folder(), Path.GetFileNameWithoutExtension(name))
                outputPath = baseName & ".txt"
                Dim n As Integer = 1
                While File.Exists(outputPath) OrElse _claimed.Contains(outputPath)
                    n += 1
                    outputPath = baseName & "_" & n & ".txt"
                End While
                _claimed.Add(outputPath)
            End SyncLock
        End If
        File.WriteAllText(outputPath, text, Utf8)
    End Sub
End Module
