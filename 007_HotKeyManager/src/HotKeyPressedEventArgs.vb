''' <summary>
''' Event data of a pressed hot key, carried to HotKeyPressedEventHandler.
''' </summary>
Public Class HotKeyPressedEventArgs
    Inherits EventArgs
End Class
