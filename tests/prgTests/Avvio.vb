Imports System.Reflection
Imports Xunit

''' <summary>
''' The client program started behind its expiry check (as in clientTests), with what the start timer does after the
''' login (the Prg menu shown to prg); and the helpers that a user's clicks need: menu items, open forms, dialogs
''' handled from a timer.
''' </summary>
Public Module avvio
    ''' <summary>A member of a form that the form keeps to itself (its controls, menu items, timers).</summary>
    Public Function fnMembro(f As Object, nome As String) As Object
        Dim t As Type = f.GetType
        Do Until IsNothing(t)
            Dim p = t.GetProperty(nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If Not IsNothing(p) Then Return p.GetValue(f)
            t = t.BaseType
        Loop
        Return Nothing
    End Function

    Public Function fnAvvia(c As ClientFixture, user As String, pwd As String) As nsRifiutiP.frmAvvio
        Return c.fnAvvia(user, pwd, True)
    End Function

    Public Sub fnClick(f As Object, voce As String)
        DirectCast(fnMembro(f, voce), ToolStripItem).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>A control of a form by name.</summary>
    Public Function fnCtl(f As Control, nome As String) As Control
        Return f.Controls.Find(nome, True)(0)
    End Function

    ''' <summary>The open form of that type (the last opened).</summary>
    Public Function fnForm(Of T As Form)() As T
        Dim ris As T = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is T Then ris = f
        Next
        Return ris
    End Function

    ''' <summary>
    ''' Runs an action that opens modal dialogs; on each tick of a timer, azione gets the last open form, and says
    ''' whether it is done with the dialogs. Mono's message boxes (MessageBoxForm) go to azione too.
    ''' </summary>
    Public Sub fnModale(apri As Action, azione As Func(Of Form, Boolean))
        Dim fatto As Boolean = False
        Dim t As New Timer With {.Interval = 150}
        AddHandler t.Tick, Sub()
                               If fatto OrElse Application.OpenForms.Count = 0 Then Return
                               fatto = azione(Application.OpenForms(Application.OpenForms.Count - 1))
                           End Sub
        t.Start()
        Try
            apri()
            Application.DoEvents()
        Finally
            t.Stop()
        End Try
        Assert.True(fatto)
    End Sub

    ''' <summary>The text of Mono's message box (MessageBoxForm keeps it in a field).</summary>
    Public Function fnTestoMsgBox(f As Form) As String
        For Each fi In f.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
            If fi.FieldType Is GetType(String) AndAlso fi.Name.ToLower.Contains("text") Then Return CStr(fi.GetValue(f))
        Next
        Return f.Text
    End Function
End Module
