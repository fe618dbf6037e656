Namespace Math
   Public Module MathExt
      ''' <summary>
      ''' Check if a value is in a range (intervall)
      ''' </summary>
      ''' <param name="Number">Number to compare</param>
      ''' <param name="Min">Minimum value of the range</param>
      ''' <param name="Max">Maximum value of the range</param>
      ''' <param name="CompareTolerance">Tolerance value for comparison</param>
      ''' <returns>IsTrue if in the range</returns>
      ''' <remarks></remarks>
      Public Function IsInIntervall(ByVal Number As Double, ByVal Min As Double, ByVal Max As Double, ByVal CompareTolerance As Double) As Boolean
         ' A value passes if it lies strictly inside, or less than CompareTolerance below Min or
         ' above Max. Example: with Min 0, Max 10 and tolerance 0.01, the values 10.005 and -0.005
         ' pass but 10.02 does not. With tolerance 0, the end points themselves fail.
         Dim dTest As Double = Max - Number

         If dTest > 0 Then
            dTest = Number - Min
            If dTest > 0 Then
               Return True
            Else
               Return System.Math.Abs(dTest) < CompareTolerance
            End If
         Else
            ' When Number is at or above Max, only the distance to Max is checked and Min is not
            ' looked at.
            Return System.Math.Abs(dTest) < CompareTolerance
         End If
      End Function


      ''' <summary>
      ''' Equality check of two values including tolerance value
      ''' </summary>
      ''' <param name="Val1">First value</param>
      ''' <param name="Val2">Second value</param>
      ''' <param name="CompareTolerance">Tolerance value</param>
      ''' <returns>Status if values are in the range tolerated in range: Val1-CompareTolerance =< Val2 <= Val2+CompareTolerance</returns>
      ''' <remarks></remarks>
      Public Function EqualWithTolerance(ByVal Val1 As Double, ByVal Val2 As Double, ByVal CompareTolerance As Double) As Boolean
         ' The comparison is inclusive. With CompareTolerance 0 identical values are equal,
         ' and a NaN operand always gives False.
         Return System.Math.Abs(Val1 - Val2) <= CompareTolerance
      End Function

   End Module
End Namespace
