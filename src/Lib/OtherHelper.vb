' Declares an empty helper class in the Lib namespace.
Imports System.Drawing.Drawing2D

Namespace [Lib]

    Public Class OtherHelper

    End Class

End Namespace
