''' <summary>
''' A remotable object whose InitializeLifetimeService returns Nothing, so its remoting lease never
''' expires.
''' </summary>
Public Class clsFP
    Inherits MarshalByRefObject
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

End Class
