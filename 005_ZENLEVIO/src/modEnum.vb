''' <summary>
''' Transport enumerations: vendita is implicitly 0, and named values step by ten.
''' </summary>
Public Module modEnum

  Public Enum enTrasportoACuraDi
    mittente = 0
    destinatario = 10
    vettore = 20
  End Enum

  Public Enum enCausaleTrasporto
    vendita
    passaggioInterno = 10
  End Enum

End Module
