Imports ns._byteArray

Module _Modulo

   ''' <summary>
   ''' Empty attribute class that can be used only within this assembly, since it is declared
   ''' Friend.
   ''' </summary>
   Friend Class Extension
      Inherits System.Attribute
   End Class

End Module
