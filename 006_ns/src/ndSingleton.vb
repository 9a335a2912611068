' Exposes one shared Unity container for resolving registered types.
Imports Microsoft.Practices.Unity

Public Module ndSingleton

    Public ndUC As New UnityContainer

End Module
