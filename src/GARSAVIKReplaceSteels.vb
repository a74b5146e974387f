' Applies the settings of one reference steel beam to other steel beams in an IronCAD scene. Both
' MainSteel and ICPage must be set before calling either public method, because every path reads
' both fields. ChangeSteelsInAssembly walks the parent of the reference beam's element, while
' ChangeSteelsInScene walks each top-level child of the active scene document. ElaborateSteels
' descends into assemblies and, for each matching steel part, copies the reference properties,
' measures the part's own length, and then rebuilds its geometry or rewrites only its BOM data.
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Public Class GARSAVIKReplaceSteels
#Region "Global Variables"

    ''' <summary>
    ''' Reference steel whose properties are copied onto every matching beam; its IZElementPart also
    ''' gives the starting element.
    ''' </summary>
    Private m_cIZMainSteel As IPROSteels
    ''' <summary>
    ''' Page object used to convert elements into shapes, and refreshed after each element is
    ''' processed.
    ''' </summary>
    Private m_objPage As Object

    Public WriteOnly Property MainSteel() As IPROSteels
        Set(ByVal value As IPROSteels)
            m_cIZMainSteel = value
        End Set
    End Property

    Public WriteOnly Property ICPage() As Object
        Set(ByVal value As Object)
            m_objPage = value
        End Set
    End Property

#End Region
    ''' <summary>Cambia tutte le travi del tipo dell'elemento dato, nello stesso assemblaggio</summary>
    ''' <param name="iSteelCompType">Id del componente acciaio che viene cambiato</param>
    ''' <param name="bUpdateGeometry">indica se rifare la 3d oppure no</param>
    Public Sub ChangeSteelsInAssembly(ByVal iSteelCompType As Integer, ByVal bUpdateGeometry As Boolean)

        Dim cIZElement As IZElement = CType(m_cIZMainSteel.IZElementPart, IZElement)

        ' The parent is walked, not the beam itself, so the reference beam's siblings are
        ' processed, and so is the reference beam when its type matches.
        Dim cParentIZElement As IZElement = cIZElement.GetParent

        'Se trave dentro assemblaggio
        If cParentIZElement.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
            ElaborateSteels(cParentIZElement, iSteelCompType, bUpdateGeometry, True)
            'Se trave nella scena (no in assemblaggio)
        Else
            ElaborateSteels(cParentIZElement, iSteelCompType, bUpdateGeometry, False)
        End If

    End Sub
    Public Sub ChangeSteelsInScene(ByVal iSteelCompType As Integer, ByVal bUpdateGeometry As Boolean)
        Dim cIZElement As IZElement = CType(m_cIZMainSteel.IZElementPart, IZElement)

        ' The active document is cast to a scene document so its top-level children can be
        ' enumerated.
        Dim cParentIZElement As IZSceneDoc = CType(cIZElement.Application.ActiveDoc, IZSceneDoc)


        'Tutti gli elementi della scena

        Dim element As IZElement = cParentIZElement.GetFirstChild
        Do While Not element Is Nothing
            ElaborateSteels(element, iSteelCompType, bUpdateGeometry, True)
            element = cParentIZElement.GetNextChild()
        Loop

    End Sub

    Private Sub ElaborateSteels(cIZElement As IZElement, ByVal iSteelCompType As Integer, ByVal bUpdateGeometry As Boolean, ByVal bElaborateAssemblies As Boolean)

        If cIZElement.Type = eZElementType.Z_ELEMENT_PART Then
            ' The element is converted to a shape so the instance shape's steel data and history
            ' can be read.
            Dim objTShape As Object = Utils.XformIZElementToTShape(m_objPage, cIZElement)
            Dim objInstanceShape As Object = objTShape.instanceshape
            Debug.Print(objInstanceShape.name)
            'Se è travatura
            If Utils.isIPROSteel(objInstanceShape) Then


                Dim cBradeTo As New IPROSteels(objInstanceShape)

                If cBradeTo.IDTypeComponent = iSteelCompType Then


                    'CREO NUOVO STEEL
                    cBradeTo.CreateConnectors = m_cIZMainSteel.CreateConnectors
                    cBradeTo.IDNormativa = m_cIZMainSteel.IDNormativa
                    cBradeTo.IDTypeComponent = m_cIZMainSteel.IDTypeComponent
                    cBradeTo.Code = m_cIZMainSteel.Code
                    cBradeTo.NumOfDecimalInLen = m_cIZMainSteel.NumOfDecimalInLen
                    cBradeTo.Thickness = m_cIZMainSteel.Thickness

                    cBradeTo.FileData = m_cIZMainSteel.FileData
                    cBradeTo.Material = m_cIZMainSteel.Material
                    cBradeTo.FileMaterial = m_cIZMainSteel.FileMaterial
                    cBradeTo.Density = m_cIZMainSteel.Density

                    cBradeTo.AddPrefixTOPartNumber = m_cIZMainSteel.AddPrefixTOPartNumber
                    cBradeTo.AddToBOM = m_cIZMainSteel.AddToBOM
                    cBradeTo.PartNumberAuto = m_cIZMainSteel.PartNumberAuto
                    cBradeTo.PartNameMode = m_cIZMainSteel.PartNameMode
                    cBradeTo.PrefixUserName = m_cIZMainSteel.PrefixUserName
                    cBradeTo.AddPrefixTOUserName = m_cIZMainSteel.AddPrefixTOUserName
                    cBradeTo.Normative = m_cIZMainSteel.Normative
                    cBradeTo.NormativeDescription = m_cIZMainSteel.NormativeDescription
                    cBradeTo.PartNumber = m_cIZMainSteel.PartNumber
                    cBradeTo.Description = m_cIZMainSteel.Description
                    cBradeTo.PrefixPartNumber = m_cIZMainSteel.PrefixPartNumber
                    ' Length is not copied from the reference: each beam keeps its own length,
                    ' measured from its extrusion.
                    cBradeTo.Length = GetSteelLength(objInstanceShape)
                    ' The unique id also comes from the target part, so each beam keeps its own
                    ' identity.
                    cBradeTo.CompUniqueID = Utils.GetUniqueIDOfComponent(objInstanceShape)
                    cBradeTo.CustomData = m_cIZMainSteel.CustomData

                    ' True rebuilds the 3D shape through CreateInPart; false writes only the BOM
                    ' information and leaves the geometry as it is.
                    If bUpdateGeometry Then

                        cBradeTo.CreateInPart(objInstanceShape)
                    Else

                        cBradeTo.setBOMInformations(objInstanceShape)
                    End If
                    objInstanceShape.update()

                End If


            End If

        ElseIf cIZElement.Type = eZElementType.Z_ELEMENT_ASSEMBLY Or cIZElement.Type = eZElementType.Z_ELEMENT_UNKNOWN Then

            ' Assemblies and elements of unknown type are searched recursively, so steel parts are
            ' reached at any nesting depth.
            Dim ChildIZElement As IZElement
            ChildIZElement = cIZElement.GetFirstChild
            Do While Not ChildIZElement Is Nothing
                ElaborateSteels(ChildIZElement, iSteelCompType, bUpdateGeometry, bElaborateAssemblies)
                ' GetNextChild is called on the same element as GetFirstChild, which continues the
                ' enumeration of that element's children.
                ChildIZElement = cIZElement.GetNextChild()
            Loop

        End If

        ' Runs after every element at every level of recursion, including elements that are not
        ' steel.
        m_objPage.update()
    End Sub


    ''' <summary>Funzione per calcolare la lunghezza della trave</summary>
    ''' <param name="objSteelPart">Riferimento all'entità da cambiare</param>
    Private Function GetSteelLength(objSteelPart As Object) As Double

        ' Stays 0 when no extrusion in the history has a height greater than 1.
        Dim d As Double = 0

        ' Only the first history component is inspected; its shape count bounds the 1-based loop.
        Dim iFaceCount As Integer = objSteelPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.count

        For i As Integer = 1 To iFaceCount
            ' Any failure while reading a shape is swallowed, so that shape is skipped and the
            ' loop moves on to the next one.
            Try
                Dim objFeature As Object = objSteelPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes

                Dim objFeatureI = objFeature.item(i)
                If objFeatureI.type = EyeShapeTypes.triExtrudeShape Then
                    Dim objComp As Object = objFeatureI.Components(EyeShapeComponentTypes.triSizeBox).Item(1)


                    Dim dLength As Double = objComp.Variable(EyeSizeboxComponentVariables.triHeight).Value
                    ' The first extrusion with a height above 1 wins: heights 0.5 then 1200 give
                    ' 1200, and a height of exactly 1 is ignored.
                    If dLength > 1 Then
                        d = dLength
                        Exit For
                    End If
                End If
            Catch ex As Exception

            End Try

        Next

        Return d
    End Function


End Class
