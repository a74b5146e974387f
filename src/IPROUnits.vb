''' <summary>
''' The unit converter under the name the add-in's classes use; GARSAVIKUnits holds the conversions.
''' </summary>
Public Class IPROUnits
    Inherits GARSAVIKUnits

    Public Sub New(ByVal cIZElm As interop.ICApiIronCAD.IZElement)
        MyBase.New(cIZElm)
    End Sub
    Public Sub New(ByVal cIZDoc As interop.ICApiIronCAD.IZSceneDoc)
        MyBase.New(cIZDoc)
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
End Class
