Imports System.IO

'樹狀節點：與 DataModels.vb 的 DataNode 類別同形，供 TreeView 顯示

Public Class XMLFileTreeNode
    Inherits TreeNode
    ''' <summary>
    ''' Node text is the file name without its folder. The XMLFile is kept so handlers can reach it
    ''' from the selected node.
    ''' </summary>
    Private _xmlFile As XMLFile
    Public Sub New(xf As XMLFile)
        MyBase.New(Path.GetFileName(xf.fileName))
        _xmlFile = xf
    End Sub
    Public ReadOnly Property xmlFile As XMLFile
        Get
            Return _xmlFile
        End Get
    End Property
End Class

Public Class FlowNodeTreeNode
    Inherits TreeNode
    ''' <summary>
    ''' Each property reads the data node on every access, so nothing is copied at construction.
    ''' </summary>
    Private _dataNode As FlowNodeDataNode
    Public Sub New(dataNode As FlowNodeDataNode)
        ' Text is taken once here, so a later change to dataNode.Text does not update the tree.
        MyBase.New(dataNode.Text)
        _dataNode = dataNode
    End Sub
    Public ReadOnly Property signNode As SignNode
        Get
            Return _dataNode.signNode
        End Get
    End Property
    Public ReadOnly Property xmlFile As XMLFile
        Get
            Return _dataNode.xmlFile
        End Get
    End Property
End Class

Public Class ScanPageGroupTreeNode
    Inherits TreeNode
    ''' <summary>
    ''' Like FlowNodeTreeNode, every property forwards to this data node on each read.
    ''' </summary>
    Private _dataNode As ScanPageGroupDataNode
    Public Sub New(dataNode As ScanPageGroupDataNode)
        MyBase.New(dataNode.Text)
        _dataNode = dataNode
    End Sub
    Public ReadOnly Property scanPageGroupNode As ScanPageGroupNode
        Get
            Return _dataNode.scanPageGroupNode
        End Get
    End Property
    Public ReadOnly Property xmlFile As XMLFile
        Get
            Return _dataNode.xmlFile
        End Get
    End Property
End Class

''' <summary>
''' The constructor is Protected, so subclasses supply both the text and the BaseImageDataNode that
''' every property below forwards to.
''' </summary>
Public MustInherit Class BaseImageTreeNode
    Inherits TreeNode
    Private _dataNode As BaseImageDataNode
    Protected Sub New(text As String, dataNode As BaseImageDataNode)
        MyBase.New(text)
        _dataNode = dataNode
    End Sub
    Public ReadOnly Property ErrFileCollection As stringCollection
        Get
            Return _dataNode.ErrFileCollection
        End Get
    End Property
    Public ReadOnly Property isOneFileOnePage As Boolean
        Get
            Return _dataNode.isOneFileOnePage
        End Get
    End Property
    Public ReadOnly Property oneFileMutiPageCount As Integer
        Get
            Return _dataNode.oneFileMutiPageCount
        End Get
    End Property
    Public ReadOnly Property pageCount As Integer
        Get
            Return _dataNode.pageCount
        End Get
    End Property
    Public ReadOnly Property xmlFile As XMLFile
        Get
            Return _dataNode.xmlFile
        End Get
    End Property
End Class

Public Class ImageTreeNode
    Inherits BaseImageTreeNode
    Private _imageDataNode As ImageDataNode
    Public Sub New(text As String, xf As XMLFile, fid As String, signNode As SignNode, isAtt As Boolean)
        ' Builds the ImageDataNode from the arguments and chains to the private constructor, so
        ' one object is stored both here and in the base class.
        Me.New(New ImageDataNode(text, xf, fid, signNode, isAtt))
    End Sub
    Private Sub New(dataNode As ImageDataNode)
        MyBase.New(dataNode.Text, dataNode)
        ' Keeping the ImageDataNode type lets fid, signNode and the other image properties be read
        ' without a cast.
        _imageDataNode = dataNode
    End Sub
    Public ReadOnly Property fid As String
        Get
            Return _imageDataNode.fid
        End Get
    End Property
    Public ReadOnly Property signNode As SignNode
        Get
            Return _imageDataNode.signNode
        End Get
    End Property
    Public ReadOnly Property getFileExtension As String
        Get
            Return _imageDataNode.getFileExtension
        End Get
    End Property
    Public ReadOnly Property 貼式物件集合 As 貼式物件集合
        Get
            Return _imageDataNode.貼式物件集合
        End Get
    End Property
End Class

Public Class ScanImageTreeNode
    Inherits BaseImageTreeNode
    Public Sub New(text As String, xf As XMLFile)
        ' The ScanImageDataNode is created here and held only by the base class, so this node adds
        ' no properties of its own.
        MyBase.New(text, New ScanImageDataNode(text, xf))
    End Sub
End Class

Public Class DiTreeNode
    Inherits TreeNode
    ''' <summary>
    ''' Only the path string is stored; the file is neither checked nor opened.
    ''' </summary>
    Private _diPath As String
    Public Sub New(text As String, diPath As String)
        MyBase.New(text)
        _diPath = diPath
    End Sub
    Public ReadOnly Property diPath As String
        Get
            Return _diPath
        End Get
    End Property
End Class

Public Class FileTreeNode
    Inherits TreeNode
    ''' <summary>
    ''' Only the path string is stored; the file is neither checked nor opened.
    ''' </summary>
    Private _filePath As String
    Public Sub New(text As String, filePath As String)
        MyBase.New(text)
        _filePath = filePath
    End Sub
    Public ReadOnly Property filePath As String
        Get
            Return _filePath
        End Get
    End Property
End Class

Public Class PageTreeNode
    Inherits TreeNode
    ''' <summary>
    ''' Only the path string is stored; the image is not loaded.
    ''' </summary>
    Private _imagePath As String
    Public Sub New(text As String, imagePath As String)
        MyBase.New(text)
        _imagePath = imagePath
    End Sub
    Public ReadOnly Property imagePath As String
        Get
            Return _imagePath
        End Get
    End Property
End Class

Public Class CommentTreeNode
    Inherits TreeNode
    ''' <summary>
    ''' A reference to the table is kept, so later changes to the table show through the table
    ''' property.
    ''' </summary>
    Private _table As DataTable
    Public Sub New(text As String, table As DataTable)
        MyBase.New(text)
        _table = table
    End Sub
    Public ReadOnly Property table As DataTable
        Get
            Return _table
        End Get
    End Property
End Class
