''' <summary>
''' Message kinds and button sets for the message box; each English member is an alias with an
''' Italian member's value.
''' </summary>
Public Enum enMsgType
    attenzione = 1
    errore = 2
    informazione = 3
    domanda = 4
    warning = attenzione
    Attention = attenzione
    [Error] = errore
    Informational = informazione
    Question = domanda
End Enum
<Flags()> _
Public Enum enMsgButton
    Ok = 1
    Yes = 2
    No = 4
    Cancel = 8
    ''' <summary>
    ''' Flag bits combine: Yes (2) or No (4) gives 6.
    ''' </summary>
    YesNo = 6 'Yes or no
End Enum
