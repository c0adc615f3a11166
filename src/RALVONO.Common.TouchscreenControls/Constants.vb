' Holds a shared constant: the touchscreen list item height in pixels.
Option Strict On
Public Class Constants


Public Const cvTouchScreenItemHeight As Integer = 40

End Class
