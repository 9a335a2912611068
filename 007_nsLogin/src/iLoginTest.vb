''' <summary>
''' Contract for checking a login: it takes the user, the password hash and the parameters, and
''' returns whether access is granted along with the user's info.
''' </summary>
Public Interface iLoginTest
   Function fnLoginTest(ByVal par As clsLoginTestPar) As clsLoginTestRis
End Interface
