''' <summary>Base dei gestori documentali del client (nsClient.clsDocGest); registrata in Unity.</summary>
Public Class clsDocGest
End Class

''' <summary>Modulo importato dai form (frmAnnullaStampaRegCS); non ha membri.</summary>
Public Module modUtility
End Module

''' <summary>Form base dei modelli di form del client (frmModello, frmModelloMod).</summary>
Public Class frmBase
    Inherits Form
End Class

''' <summary>ToolStrip dei form (menu in basso nei form di modifica, barra dei form lista).</summary>
Public Class toolStripExt
    Inherits ToolStrip
    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>MenuStrip del form principale.</summary>
Public Class menuStripExt
    Inherits MenuStrip
End Class
