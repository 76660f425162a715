''' <summary>
''' A folder in the check tree. Its Text is the folder's full path, which the reload handlers read
''' back to check the folder again.
''' </summary>
Public Class DirTreeNode
    Inherits TreeNode

    Public Sub New(ByVal path As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
        MyBase.New(path, imageIndex, selectedImageIndex)
    End Sub
End Class
