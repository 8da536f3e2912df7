' Plain data holder pairing Month and Gaki with a decimal Jisuu value.
Option Strict On
Option Explicit On

Public Class TC_JISUU
    Public Property Month As Integer
    Public Property Gaki As Integer
    Public Property Jisuu As Decimal
End Class
