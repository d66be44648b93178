Namespace NorveLix
    ''' <summary>
    ''' Event data for a shape-settings change; the constructor fills all five properties from its
    ''' arguments, and each property stays publicly settable afterwards.
    ''' </summary>
    Public Class AspectRatioChangedEventArgs
        Inherits EventArgs
        Public Property IsAspectRatioLocked As Boolean
        Public Property MinimumWidth As Integer
        Public Property MinimumHeight As Integer
        Public Property MaximumWidth As Integer
        Public Property MaximumHeight As Integer

        ''' <summary>
        ''' Arguments are stored exactly as passed, so nothing here ensures that a minimum stays at
        ''' or below its matching maximum.
        ''' </summary>
        Public Sub New(isAspectRatioLocked As Boolean, minimumWidth As Integer, minimumHeight As Integer, maximumWidth As Integer, maximumHeight As Integer)
            Me.IsAspectRatioLocked = isAspectRatioLocked
            Me.MinimumWidth = minimumWidth
            Me.MinimumHeight = minimumHeight
            Me.MaximumWidth = maximumWidth
            Me.MaximumHeight = maximumHeight
        End Sub
    End Class
End Namespace
