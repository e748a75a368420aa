' Stands in for WinPopup.WinPopup (outside control): a notice panel; only the settings the main
' window's designer gives it.
Public Class WinPopup
    Inherits Control

    Public WinPopupAutoHide As Boolean
    Public WinPopupAutoShow As Boolean
    Public WinPopupGosth As Boolean
    Public WinPopupGosthSpeed As Integer
End Class
