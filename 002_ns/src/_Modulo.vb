''' <summary>
''' Program-wide shared state, chiefly the Unity container ui that clsDati resolves its iDatiGest
''' from.
''' </summary>
Public Module _Modulo
    Public ui As New Unity.UnityContainer
    Public ndDesignMode As Boolean = True
    Public Enum enLingua
        italiano = 1
        inglese = 2
    End Enum
    Public ndTypeGest As New clsTypeGest


End Module
