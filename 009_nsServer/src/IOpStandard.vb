Imports ns.insDB
Imports ns.nsDB




''' ----------------------------------------------------------------------------
''' <summary>
''' Classe che rappresenta un oggetto InterfacciaOperazioniStandard, quella che serve per attivare o meno il codice custom lato server
   ''' e per fare l'override del codice custom delle tabelle etc
''' </summary>
''' ----------------------------------------------------------------------------
Public Interface IOpStandard
       ''' <summary>
       ''' Startup hooks, one to register types and one to initialize the application; every
       ''' implementer must provide both.
       ''' </summary>
       Sub fnRegisterType()
       Sub fnInitializeApplication()
End Interface
