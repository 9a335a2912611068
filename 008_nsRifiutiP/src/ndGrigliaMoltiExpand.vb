''' <summary>The sedi grid of frmMAziende: nsControls.ndGrigliaMolti already has what it uses.</summary>
Public Class ndGrigliaMoltiExpand
    Inherits nsControls.ndGrigliaMolti
End Class
