''' <summary>
''' A custom message box dialog. The constructors set the message, pick the caption from the message
''' type and show the buttons whose flags are in msgButton. A details string adds a button that
''' opens frmDettagli. Clicking Ok, Yes or No writes that choice into the shared _ris object and
''' closes the form, so callers read ndRis after the dialog returns.
''' </summary>
Public Class frmMessageBox

    Private _tipoMessaggio As enMsgType
    Private _details As String
    ''' <summary>
    ''' Defaults to Cancel, so closing the window any other way than Ok, Yes or No reports Cancel.
    ''' </summary>
    Private _ris As clsMsgBoxRis = New clsMsgBoxRis(enMsgButton.Cancel)

    Public ReadOnly Property ndRis() As clsMsgBoxRis
        Get
            Return _ris
        End Get
    End Property


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal messaggio As String, ByVal tipo As enMsgType, Optional ByVal msgButton As enMsgButton = enMsgButton.Ok)

        ' This call is required by the Windows Form Designer.
        Me.New()

        ' Add any initialization after the InitializeComponent() call.
        Me.ndMessage = messaggio
        Me.ndTipoMessaggio = tipo

        ' msgButton is tested bit by bit, so a combined value such as Yes Or No shows both
        ' buttons.
        If (msgButton And enMsgButton.Ok) = enMsgButton.Ok Then Me.btnOk.Visible = True
        If (msgButton And enMsgButton.Yes) = enMsgButton.Yes Then Me.btnYes.Visible = True
        If (msgButton And enMsgButton.No) = enMsgButton.No Then Me.btnNo.Visible = True

    End Sub

    ''' <summary>
    ''' Chains to the message constructor first, then stores the details and reveals the details
    ''' button.
    ''' </summary>
    Public Sub New(ByVal messaggio As String, ByVal dettagli As String, ByVal tipo As enMsgType, Optional ByVal msgButton As enMsgButton = enMsgButton.Ok)

        ' This call is required by the Windows Form Designer.
        Me.New(messaggio, tipo, msgButton)

        ' Add any initialization after the InitializeComponent() call.
        Me.ndDetails = dettagli
        Me.btnDettagli.Visible = True
    End Sub


    Public Property ndMessage() As String
        Get
            Return Me.lblMessage.Text
        End Get
        Set(ByVal value As String)
            Dim [dim] As Size
            Dim w As Integer

            'utilizzo il secondo parametro per limitare le dimensioni della label (non posso impostare il makeminimumwidth perché altrimenti non riesco a fare il resize)
            Dim len As Integer = value.Length

            ' len keeps the original length, so a 12000-character message is cut to 10000 plus "
            ' ...." and still gets the 800 px width below.
            If (len > 10000) Then
                value = value.Substring(0, 10000) & " ...."
            End If

            ' Short text gets 15 px per character: 20 characters give 300 px; 1000 characters give
            ' 400 px; 6000 give 800 px.
            If (len < 25) Then
                w = value.Length * 15
            ElseIf (len < 5000) Then
                w = 400
            Else
                w = 800
            End If

            ' The width w caps the wrapping width. The huge height lets the measured height grow
            ' with the wrapped lines.
            [dim] = TextRenderer.MeasureText(value, Me.lblMessage.Font, New Size(w, 100000), TextFormatFlags.WordBreak)
            ' Adds 10 px padding and never shrinks the label below 200 by 61.
            Me.lblMessage.Size = New Size(Math.Max([dim].Width + 10, 200), Math.Max([dim].Height + 10, 61))
            Me.lblMessage.Text = value
        End Set
    End Property

    Public Property ndDetails() As String
        Get
            Return _details
        End Get
        Set(ByVal value As String)
            _details = value
        End Set
    End Property

    Public Property ndTipoMessaggio() As enMsgType
        Get
            Return _tipoMessaggio
        End Get
        Set(ByVal value As enMsgType)
            _tipoMessaggio = value

            ' Any other value keeps the existing caption.
            Select Case _tipoMessaggio
                Case enMsgType.Attention
                    Me.Text = "Attenzione"
                Case enMsgType.Question
                    Me.Text = "Domanda"
                Case enMsgType.Error
                    Me.Text = "Errore"
                Case enMsgType.Informational
                    Me.Text = "Informazione"
            End Select

        End Set
    End Property

    Private Sub btnDettagli_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDettagli.Click
        Dim dett As frmDettagli = New frmDettagli()

        dett.ndDetails = Me.ndDetails

        'aspetto per dare il permesso di chiudere
        dett.ShowDialog()
        ' ShowDialog does not dispose the form, so it is disposed here once the modal dialog
        ' closes.
        dett.Dispose()


    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        _ris.button = enMsgButton.Ok
        Me.Close()
    End Sub

    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
        _ris.button = enMsgButton.Yes
        Me.Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        _ris.button = enMsgButton.No
        Me.Close()
    End Sub
End Class

''' <summary>
''' ndRis hands out this same instance, so the button set by a click is visible to the caller.
''' </summary>
Public Class clsMsgBoxRis
    Public button As enMsgButton
    Public Sub New(ByVal button As enMsgButton)
        Me.button = button
    End Sub
End Class
