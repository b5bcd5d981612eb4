''' <summary>
''' Declares the frmBodies class, which adds no members or behavior here.
''' </summary>
Friend Class frmBodies


End Class
