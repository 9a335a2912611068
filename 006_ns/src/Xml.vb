''' <summary>
''' Declares an empty public class that has no members and no behaviour.
''' </summary>
Public Class Xml
End Class
