' Writes into a caller-supplied StringBuilder and reports Encoding.Unicode, which is UTF-16, as
' its encoding.
Option Explicit On 
Imports System.Text
Imports System.IO


Public Class StringWriterUnicode
    Inherits StringWriter
    Public Sub New(ByVal sb As StringBuilder)
        MyBase.New(sb)
    End Sub
    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return Text.Encoding.Unicode
        End Get
    End Property
End Class
