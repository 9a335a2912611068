Imports Xunit

''' <summary>
''' xUnit creates one ClientFixture, shared by every test class in this collection.
''' </summary>
<CollectionDefinition("client")>
Public Class ClientCollection
    Implements ICollectionFixture(Of ClientFixture)
End Class
