' Reads a text file of key = value lines into a dictionary, lets callers read and change values by
' key, and writes the dictionary back to the same file. ndLoad must run before the other members,
' because it creates the dictionary and remembers the file name that ndSave reuses. ndShowForm
' opens an editing form on this same instance, and that form changes the shared dictionary and
' calls ndSave.
Imports System.IO

Public Class clsParTxt

    Protected _lstItem As Dictionary(Of String, String)
    Protected _NomeFile As String
    Protected _frm As frmParTxt
    Public Sub ndLoad(nomeFile As String)
        _NomeFile = nomeFile
        ' Keys are matched with ndGen.clsCaseInsensitiveEqualityComparer, and frmParTxt reuses
        ' that comparer when it rebuilds the dictionary.
        _lstItem = New Dictionary(Of String, String)(New ndGen.clsCaseInsensitiveEqualityComparer)

        Using sr As StreamReader = New StreamReader(nomeFile)

            While Not sr.EndOfStream
                Dim s As String = sr.ReadLine()
                ' Tabs are removed everywhere in the line, including inside values, so that
                ' ndSave's tab padding is dropped on reload.
                s = s.Replace(vbTab, "")
                ' The line is split at the first "=" only, so a value may itself contain "=".
                Dim p As Integer = s.IndexOf("=")
                If p > -1 Then 'evita documenti vuoti o dove non c'è =
                    Dim key As String
                    Dim value As String
                    key = s.Substring(0, p)
                    value = s.Substring(p + 1)
                    ' Keys and values are trimmed. A key that repeats after trimming makes Add
                    ' throw and stops the load.
                    _lstItem.Add(key.Trim, value.Trim)
                End If
            End While
        End Using
    End Sub

    Public Sub ndSave()
        Using sw As StreamWriter = New StreamWriter(_NomeFile)

            For Each kvp As KeyValuePair(Of String, String) In _lstItem
                ' Writes "key", three tabs, then "= value". ndLoad strips the tabs and trims the
                ' rest, so the pair reads back unchanged.
                sw.WriteLine(kvp.Key & vbTab & vbTab & vbTab & "= " & kvp.Value)
            Next
        End Using
    End Sub

    Default Public Property item(ByVal nomePar As String) As String
        Get
            ' A missing key throws KeyNotFoundException. The setter instead adds the key or
            ' overwrites it.
            Return _lstItem.Item(nomePar)
        End Get
        Set(ByVal value As String)
            _lstItem(nomePar) = value
        End Set
    End Property

    Public ReadOnly Property ndLstItem As Dictionary(Of String, String)
        Get
            Return _lstItem
        End Get
    End Property

    Public Function ndContainsKey(nomePar As String) As Boolean
        Return _lstItem.ContainsKey(nomePar)
    End Function

    Public ReadOnly Property ndFileName() As String
        Get
            Return _NomeFile
        End Get
    End Property


    Public Sub ndShowForm(ByVal blnDialog As Boolean, Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing)
        ' One form is kept and reused, and a new one is made only after the old one is disposed.
        If IsNothing(_frm) OrElse _frm.IsDisposed Then _frm = New frmParTxt(Me)

        If IsNothing(owner) Then
            If blnDialog Then
                _frm.ShowDialog()
            Else
                _frm.Show()
            End If
        Else
            If blnDialog Then
                _frm.ShowDialog(owner)
            Else
                _frm.Show(owner)
            End If
        End If

    End Sub
End Class
