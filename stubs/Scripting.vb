' Stand-in for the COM library "Microsoft Scripting Runtime" (Scripting), which is not to be had
' here. Only what App calls: FileSystemObject.OpenTextFile for reading, TextStream.ReadAll and
' Close; TristateFalse reads the file as text in the system code page.
Imports System.IO
Imports System.Text

Namespace Scripting

    Public Enum IOMode
        ForReading = 1
    End Enum

    Public Enum Tristate
        TristateFalse = 0
    End Enum

    Public Class FileSystemObject
        Public Function OpenTextFile(ByVal FileName As String, ByVal IOMode As IOMode, ByVal Create As Boolean, ByVal Format As Tristate) As TextStream
            Return New TextStream(New StreamReader(FileName, Encoding.Default))
        End Function
    End Class

    Public Class TextStream
        Private _Reader As StreamReader

        Public Sub New(ByVal _Rdr As StreamReader)
            _Reader = _Rdr
        End Sub

        Public Function ReadAll() As String
            Return _Reader.ReadToEnd()
        End Function

        Public Sub Close()
            _Reader.Close()
        End Sub
    End Class

End Namespace
