' Wraps a Word application with alerts turned off, either a private instance or one instance
' shared by all wrappers built with sharedWordApplication set to True. The shared instance is
' cleared when Word raises Quit and rebuilt when isValid can no longer reach it. fnCopy and
' fnPaste keep named RTF snapshots taken through the clipboard, so a range copied once can be
' pasted later under the same key.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

Namespace nsOffice
Public Class clsWordApp
    ''' <summary>
    ''' Shared by every instance built with sharedWordApplication set to True. The Quit handler
    ''' clears it.
    ''' </summary>
    Private Shared WithEvents _firstWord As Microsoft.Office.Interop.Word.Application
    Private _base As Microsoft.Office.Interop.Word.Application
    ''' <summary>
    ''' Holds RTF clipboard data per key, filled by fnCopy and read by fnPaste; each wrapper keeps
    ''' its own set.
    ''' </summary>
    Private _lstCopyObject As New Dictionary(Of String, Object)(New ndGen.clsCaseInsensitiveEqualityComparer)

    Sub New(Optional sharedWordApplication As Boolean = False)
        If Not sharedWordApplication Then
            _base = New Word.ApplicationClass
        Else
            ' The shared Word is reused only while it is set and still answers; otherwise a new
            ' Word is created and its Quit event wired.
            If IsNothing(_firstWord) OrElse Not isValid(_firstWord) Then
                _firstWord = New Word.ApplicationClass
                ' Word's Quit method hides its Quit event from Handles, so the handler is added here.
                AddHandler CType(_firstWord, Word.ApplicationEvents4_Event).Quit, AddressOf _firstWord_Quit
            End If
            _base = _firstWord
        End If
        ' Runs for both shared and private instances, so every constructor call resets alerts on
        ' the shared Word.
        _base.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone
    End Sub

#Region "Proprietà"
    Public ReadOnly Property ndBase As Word.Application
        Get
            Return _base
        End Get
    End Property

    Public Property ndVisible As Boolean
        Get
            Return _base.Visible
        End Get
        Set(value As Boolean)
            _base.Visible = value
        End Set
    End Property
#End Region

#Region "Metodi"
    Public Sub fnActivate()
        _base.Visible = True
        _base.Activate()
    End Sub

    ''' <summary>
    ''' Unsaved changes in open documents are discarded; on the shared instance the Quit event then
    ''' clears it for all wrappers.
    ''' </summary>
    Public Sub fnQuit()
        _base.Quit(SaveChanges:=Word.WdSaveOptions.wdDoNotSaveChanges)
    End Sub

    ''' <summary>
    ''' Overwrites the system clipboard, then stores its RTF form; copying again under the same key
    ''' replaces the earlier snapshot.
    ''' </summary>
    Public Sub fnCopy(range As Word.Range, key As String)
        range.Copy()
        If Not _lstCopyObject.ContainsKey(key) Then _lstCopyObject.Add(key, Nothing)
        _lstCopyObject(key) = Clipboard.GetData(DataFormats.Rtf)
    End Sub
    ''' <summary>
    ''' The key must already have been stored by fnCopy, else the dictionary lookup throws; the
    ''' stored RTF is put back on the clipboard before Word pastes it.
    ''' </summary>
    Public Sub fnPaste(range As Word.Range, key As String)
        Clipboard.SetData(DataFormats.Rtf, _lstCopyObject(key))
        range.Paste()
    End Sub

    Private Shared Sub _firstWord_Quit()
        _firstWord = Nothing
    End Sub

    Public Function isValid() As Boolean
        Return isValid(_base)
    End Function

    ''' <summary>
    ''' Returns True whenever reading Visible succeeds, whatever its value; a Nothing reference or a
    ''' read that throws gives False.
    ''' </summary>
    Public Function isValid(word As Word.Application) As Boolean
        Dim bln As Boolean
        If IsNothing(word) Then
            bln = False
        Else
            Try
                bln = word.Visible
            Catch ex As Exception
                Return False
            End Try
            bln = True
        End If
        Return bln
    End Function

    ''' <summary>
    ''' The document opens hidden even when the application window is visible.
    ''' </summary>
    Public Function fnOpenDoc(nomeFile As String, Optional [readOnly] As Boolean = False) As clsWordDoc
        Dim doc As Word.Document = ndBase.Documents.Open(nomeFile, [ReadOnly]:=[readOnly], Visible:=False)
        Return New clsWordDoc(Me, doc)
    End Function
#End Region

End Class
End Namespace
