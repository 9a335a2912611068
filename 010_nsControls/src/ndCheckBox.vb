Imports System.ComponentModel

''' <summary>Campo sì/no (colonna bit): etichetta a sinistra, casella a destra.</summary>
Public Class ndCheckBox
    Inherits ndControlloSingolo

    Private WithEvents chk As New CheckBox

    Public Sub New()
        MyBase.New()
        chk.Text = ""
        Controls.Add(chk)
        fnLayout()
    End Sub

    Protected Overrides ReadOnly Property editor As Control
        Get
            Return chk
        End Get
    End Property

    ''' <summary>Stato della casella.</summary>
    <DefaultValue(GetType(CheckState), "Unchecked")>
    Public Property value As CheckState
        Get
            Return chk.CheckState
        End Get
        Set(ByVal v As CheckState)
            chk.CheckState = v
        End Set
    End Property

    Protected Overrides Sub fnMostra()
        ' The flag makes chk_CheckedChanged ignore this change, so showing a value never writes it
        ' back to the record.
        inMostra = True
        Try
            Dim b As Object = Nothing
            ' Converts _value to Boolean, so DBNull, an empty value or text that cannot be
            ' converted leaves the box unchecked; for example "sì" checks it and "0" clears it.
            chk.Checked = fnConverti(_value, GetType(Boolean), b) AndAlso Not IsDBNull(b) AndAlso CBool(b)
        Finally
            inMostra = False
        End Try
    End Sub

    Protected Overrides Sub fnImpostaEditabile(ByVal editabile As Boolean)
        ' With AutoCheck off, clicks no longer toggle the box, but it stays enabled.
        chk.AutoCheck = editabile
    End Sub

    Protected Overrides Function coloreSfondo(ByVal editabile As Boolean) As Color
        ' When there is no error, the background stays transparent instead of using the base
        ' window or control colour.
        Return Color.Transparent
    End Function

    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk.CheckedChanged
        If inMostra Then Exit Sub
        fnNuovoValore(chk.Checked)
    End Sub
End Class
