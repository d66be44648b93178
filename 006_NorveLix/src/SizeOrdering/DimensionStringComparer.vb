Option Explicit On
Imports System

Namespace SizeOrdering
	Friend Class DimensionStringComparer
	Implements IComparer(Of String)

		Public Function Compare(ByVal e As String, ByVal m As String) As Integer Implements IComparer(Of String).Compare

			Dim y(2) As String
			Dim z(2) As String
			Dim resp As Integer

			y = e.Split("x"c)
			z = m.Split("x"c)
			' Parts compare as numbers, not text, so "10 x 5" sorts after "9 x 7" because 10 > 9;
			' each label needs numbers on both sides of a lowercase "x".
			resp = CDbl(y(0).Trim()).CompareTo(CDbl(z(0).Trim()))
			If (resp = 0) Then
				' Only on equal widths does the second number decide the order.
				resp = CDbl(y(1).Trim()).CompareTo(CDbl(z(1).Trim()))
			End If
			Return resp
		End Function
	End Class
End Namespace
