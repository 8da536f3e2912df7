Option Explicit On

Imports ComShare.CS
Imports ComShare.GL
Imports ComDB
Imports ComShare

Imports ComLib.XML
Imports ComLib.DB
Imports ComBase

''' <summary>
''' Declares a class with no members, so it holds no state and does nothing.
''' </summary>
Public Class TC_SYUUAN_SAVE

End Class
