''' <summary>
''' The metadata item the main window keeps in mdtoolItem.
''' </summary>
Public Class MetaDataBO
End Class
