''' <summary>
''' Holds one failed check: document number, file, checked item and error text.
''' </summary>
Public Class FailDoc
    Public DocNo As String = ""
    Public File As String = ""
    Public CheckItem As String = ""
    Public ErrorDesc As String = ""
End Class
