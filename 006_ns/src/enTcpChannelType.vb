''' <summary>
''' Stabilisce la direzione di utilizzo del canale
''' </summary>
Public Enum enTcpChannelType As Byte
    ''' <summary>
    ''' il server invia informazioni al client ad es. chiusura
    ''' </summary>
    serverToClient = 0

    ''' <summary>
    ''' il client invia informazioni al server: nidifncazioni "interne" come carica impegni e sincronizazzioni
    ''' </summary>
    clientToServer = 1
End Enum
