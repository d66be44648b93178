Option Explicit On
Imports System

Namespace SizeOrdering
	Friend Class DimensionStringComparer
	Implements IComparer(Of String)

		Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare

			Dim xParts() As String
			Dim yParts() As String
			Dim result As Integer

			xParts = x.Split("x"c)
			yParts = y.Split("x"c)
			' Parts compare as numbers, not text, so "10 x 5" sorts after "9 x 7" because 10 > 9;
			' each label needs numbers on both sides of a lowercase "x".
			result = CDbl(xParts(0).Trim()).CompareTo(CDbl(yParts(0).Trim()))
			If (result = 0) Then
				' Only on equal widths does the second number decide the order.
				result = CDbl(xParts(1).Trim()).CompareTo(CDbl(yParts(1).Trim()))
			End If
			Return result
		End Function
	End Class
End Namespace
