''' <summary>
''' The element bounding box under the name the add-in's classes use; GARSAVIKElementBoundingBox computes it.
''' </summary>
Public Class IPROElementBoundingBox
    Inherits GARSAVIKElementBoundingBox

    Public Sub New(ByVal cIZElm As interop.ICApiIronCAD.IZElement)
        MyBase.New(cIZElm)
    End Sub
End Class
