Imports System.Windows.Forms

Public Module _control

    ''' <summary>
    ''' Walks up the Parent chain and returns the first Form found, or Nothing if the chain ends
    ''' first; a Form passed in is returned as is.
    ''' </summary>
    Public Function ndParentForm(ByVal ctl As Control) As Form

        Do Until TypeOf (ctl) Is Form
            ctl = ctl.Parent
            If IsNothing(ctl) Then
                Return Nothing
            End If
        Loop

        Return ctl

    End Function

End Module
