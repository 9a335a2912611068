Imports Welvevik.VB.Comments
Namespace nsGen
Public Module _date
   <Obsolete("ndOverlap", True)>
   <VBXmlComment("")>
   <VBXC_Param("dataInizio1", "")>
   <VBXC_Param("dataFine1", "")>
   <VBXC_Param("dataInizio2", "")>
   <VBXC_Param("dataFine2", "")>
   <VBXC_Param("interval", "")>
   Public Function fnDateOverlap(ByVal dataInizio1 As Date,
                   ByVal dataFine1 As Date,
                   ByVal dataInizio2 As Date,
                   ByVal dataFine2 As Date,
                   ByVal interval As DateInterval) As Long
      ' A reversed range is rejected before any overlap case is tried.
      If dataInizio1 > dataFine1 OrElse dataInizio2 > dataFine2 Then
         Throw New Exception("La data di inizio deve essere minore/uguale alla data di fine")
      End If
      '{()}  ()
      If dataFine1 < dataInizio2 OrElse dataInizio1 > dataFine2 Then
         ' (){}  oppure {}()-> Non è successo niente
         Return 0
      ElseIf dataInizio1 >= dataInizio2 AndAlso dataFine1 <= dataFine2 Then
         ' dobbiamo verificare che siano aprire anche nella stessa data
         Return DateDiff(interval, dataInizio1, dataFine1) + 1
      ElseIf dataInizio1 <= dataInizio2 AndAlso dataFine1 >= dataFine2 Then
         ' The first range contains the second, so the overlap is the whole second range.
         Return DateDiff(interval, dataInizio2, dataFine2) + 1
      ElseIf dataInizio1 < dataInizio2 Then
         ' The first range starts earlier and ends inside the second, so the overlap runs from the
         ' second's start to the first's end.
         Return DateDiff(interval, dataInizio2, dataFine1) + 1
      Else

         ' The second range starts earlier and ends inside the first, so the overlap runs from the
         ' first's start to the second's end.
         Return DateDiff(interval, dataInizio1, dataFine2) + 1
      End If
   End Function
End Module
End Namespace
