Namespace DSRecorder
''' <summary>
''' ImagePosition, UseAlignment and OverlayEdited take no part in Equals, GetHashCode or the
''' operators. Two values that differ only in those members therefore compare equal.
''' </summary>
<Serializable()>
Public Structure ImageInfo
    Property Path As String
    Property Position As Rect
    Property TransparencyLevel As Double
    Property Duration As Integer
    Property Width As Integer
    Property Height As Integer
    Property LockAspectRatio As Boolean
    Property IsImageSelected As Boolean
    Property OverlayEdited As Boolean
    ''' <summary>
    ''' Image alignment
    ''' </summary>
    Property ImagePosition As ContentAlignment
    ''' <summary>
    ''' Use alignment when placing image
    ''' </summary>
    Property UseAlignment As Boolean
    ''' <summary>
    ''' Shows only the file-name part: "images\logo.png" becomes "logo.png". An empty or Nothing
    ''' Path gives an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return IIf(String.IsNullOrEmpty(Path), String.Empty, System.IO.Path.GetFileName(Path))
    End Function
    ''' <summary>
    ''' XOR-combines the hashes of the same eight members that Equals compares, so equal values
    ''' produce equal hashes.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return If(Path, String.Empty).GetHashCode Xor
                Position.GetHashCode Xor
                TransparencyLevel.GetHashCode Xor
                Duration.GetHashCode Xor
                Width.GetHashCode Xor
                Height.GetHashCode Xor
                LockAspectRatio.GetHashCode Xor
                IsImageSelected.GetHashCode
    End Function

    ''' <summary>
    ''' In Visual Basic, Path = String.Empty is also True when Path is Nothing. A non-null argument
    ''' is compared member by member only when this Path is non-empty, and the first mismatch
    ''' returns False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        'Check for null and compare run-time types.

        If (Not obj Is Nothing) AndAlso (Not Path = String.Empty) Then
            ' The type check runs before DirectCast, so a different boxed type returns False
            ' instead of failing to unbox.
            If (Me.GetType IsNot obj.GetType) Then
                Return False
            End If

            Dim other As ImageInfo = DirectCast(obj, ImageInfo)

            If Path.Equals(other.Path) Then
                If Position.Equals(other.Position) Then
                    If TransparencyLevel.Equals(other.TransparencyLevel) Then
                        If Duration.Equals(other.Duration) Then
                            If Width.Equals(other.Width) Then
                                If Height.Equals(other.Height) Then
                                    If LockAspectRatio.Equals(other.LockAspectRatio) Then
                                        If IsImageSelected.Equals(other.IsImageSelected) Then
                                            Return True
                                        Else
                                            Return False
                                        End If
                                    Else
                                        Return False
                                    End If
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If

        ElseIf (obj Is Nothing) AndAlso (Path = String.Empty) Then
            ' A value with no Path counts as equal to Nothing, so a default ImageInfo returns True
            ' from Equals(Nothing).
            Return True
        End If
        ' This is also reached when the argument is non-null but this Path is empty. For example,
        ' two default values return False here, because the first branch needs a Path and the
        ' second needs obj to be Nothing.
        Return False
    End Function

    Public Shared Operator =(ByVal objImageInfo1 As ImageInfo, ByVal objImageInfo2 As ImageInfo) As Boolean
        ' Equals(Nothing) is True for an operand with an empty Path, so = returns False whenever
        ' either side has no Path.
        If objImageInfo1.Equals(Nothing) Then Return False
        If objImageInfo2.Equals(Nothing) Then Return False

        If objImageInfo1.Path.Equals(objImageInfo2.Path) Then
            If objImageInfo1.Position.Equals(objImageInfo2.Position) Then
                If objImageInfo1.TransparencyLevel.Equals(objImageInfo2.TransparencyLevel) Then
                    If objImageInfo1.Duration.Equals(objImageInfo2.Duration) Then
                        If objImageInfo1.Width.Equals(objImageInfo2.Width) Then
                            If objImageInfo1.Height.Equals(objImageInfo2.Height) Then
                                If objImageInfo1.LockAspectRatio.Equals(objImageInfo2.LockAspectRatio) Then
                                    If objImageInfo1.IsImageSelected.Equals(objImageInfo2.IsImageSelected) Then
                                    Else
                                        Return False
                                    End If
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
        ' Reached only when all eight members match.
        Return True
    End Operator

    Public Shared Operator <>(ByVal objImageInfo1 As ImageInfo, ByVal objImageInfo2 As ImageInfo) As Boolean
        ' The same empty-Path guards return False here, so for two values without a Path both =
        ' and <> return False.
        If objImageInfo1.Equals(Nothing) Then Return False
        If objImageInfo2.Equals(Nothing) Then Return False

        Return Not (objImageInfo1 = objImageInfo2)
    End Operator
End Structure
End Namespace
