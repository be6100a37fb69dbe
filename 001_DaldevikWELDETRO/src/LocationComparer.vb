' Orders locations by descending score, returning 1 when x scores lower, so a sort puts the
' highest score at index 0, which FulfillingLocator takes as the best pick.
Option Explicit On 
Public Class LocationComparer
    Implements IComparer
   
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim score1 As Double = CType(x, Location).Score
        Dim score2 As Double = CType(y, Location).Score
        If score1 < score2 Then
            Return 1
        ElseIf score1 > score2 Then
            Return -1
        ElseIf score1 = score2 Then
            Return 0
        End If
    End Function
End Class
