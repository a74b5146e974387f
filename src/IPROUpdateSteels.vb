' Sets the drawing mode of steel parts, either under the main steel's parent element or across
' every top-level element of the active document. Both public entry points start from
' m_cMainSteel.IZElementPart, so MainSteel must be set first. ICPage must also be set before a
' call, because ElaborateSteels uses the page to turn elements into tree shapes and to refresh it.
' ElaborateSteels recurses through assemblies and unknown-type elements down to parts, wraps each
' steel part in IPROSteels, filters it by component type and writes the new mode.
Imports interop.ICApiIronCAD

Public Class IPROUpdateSteels

#Region "Public Variables"

    Private m_cMainSteel As IPROSteels
    Private m_objPage As Object

#End Region

#Region "Proprieties"

    Public WriteOnly Property MainSteel() As IPROSteels
        Set(ByVal Value As IPROSteels)
            m_cMainSteel = Value
        End Set
    End Property

    Public WriteOnly Property ICPage() As Object
        Set(ByVal value As Object)
            m_objPage = value
        End Set
    End Property

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' The parent's type only chooses the flag handed to ElaborateSteels, and that flag is passed
    ''' down unchanged through the recursion; the walk starts at the parent, so sibling parts are
    ''' processed along with the main steel.
    ''' </summary>
    Public Sub UpdateSteelsDrawingModeInAssembly(ByVal iSteelCompType As Integer, ByVal iDrawingMode As Integer)
        Dim cIZElement As IZElement
        Dim cIZElementParent As IZElement

        cIZElement = m_cMainSteel.IZElementPart

        cIZElementParent = cIZElement.GetParent
        If cIZElementParent.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
            ElaborateSteels(cIZElementParent, iSteelCompType, iDrawingMode, True)
        Else
            ElaborateSteels(cIZElementParent, iSteelCompType, iDrawingMode, False)
        End If

    End Sub

    Public Sub UpdateSteelsDrawingModeInScene(ByVal iSteelCompType As Integer, ByVal iDrawingMode As Integer)
        Dim cIZElement As IZElement
        Dim cIZSceneDoc As IZSceneDoc
        Dim cIZChildElement As IZElement

        ' The main steel's element is used only to reach the application's active document; the
        ' walk then covers every top-level child of that document.
        cIZElement = m_cMainSteel.IZElementPart

        cIZSceneDoc = cIZElement.Application.ActiveDoc
        ' GetNextChild is called on the same document object that gave GetFirstChild, so the loop
        ' relies on that object keeping its position between calls.
        cIZChildElement = cIZSceneDoc.GetFirstChild
        Do Until cIZChildElement Is Nothing
            ElaborateSteels(cIZChildElement, iSteelCompType, iDrawingMode, True)
            cIZChildElement = cIZSceneDoc.GetNextChild
        Loop

    End Sub

#End Region

#Region "Private Functions"

    Private Sub ElaborateSteels(ByVal cIZElement As IZElement, ByVal iSteelCompType As Integer, _
                                ByVal iDrawingMode As Integer, ByVal bElaborateAssemblies As Boolean)
        If cIZElement.Type = eZElementType.Z_ELEMENT_PART Then
            Dim objTShape As Object
            Dim objPropStruct As Object
            Dim cIPROSteel As IPROSteels
            Dim bProcessItem As Boolean = False

            ' The properties that isIPROSteel and IPROSteels read come from the tree shape's
            ' instanceshape, not from the IZElement itself.
            objTShape = XformIZElementToTShape(m_objPage, cIZElement)
            objPropStruct = objTShape.instanceshape
            Debug.Print(objPropStruct.name)

            If isIPROSteel(objPropStruct) Then
                cIPROSteel = New IPROSteels(objPropStruct)
                ' A component type of 0 or less processes every steel; for example, 3 processes
                ' only steels whose IDTypeComponent is 3.
                If iSteelCompType > 0 Then
                    If cIPROSteel.IDTypeComponent = iSteelCompType Then
                        bProcessItem = True
                    End If
                Else
                    bProcessItem = True
                End If
                If bProcessItem Then
                    ' DrawingMode is set on the wrapper first, and UpdateDrawingMode then writes
                    ' it to the property structure.
                    cIPROSteel.DrawingMode = iDrawingMode
                    cIPROSteel.UpdateDrawingMode(objPropStruct)
                End If
            End If
        ElseIf cIZElement.Type = eZElementType.Z_ELEMENT_ASSEMBLY Or cIZElement.Type = eZElementType.Z_ELEMENT_UNKNOWN Then
            Dim cIZChildElement As IZElement

            cIZChildElement = cIZElement.GetFirstChild
            Do Until cIZChildElement Is Nothing
                ElaborateSteels(cIZChildElement, iSteelCompType, iDrawingMode, bElaborateAssemblies)
                cIZChildElement = cIZElement.GetNextChild
            Loop
        End If
        ' This runs at the end of every call, recursive ones included, so the page is updated once
        ' for each element visited: each part, each container and each element of any other type,
        ' which is otherwise skipped.
        m_objPage.Update()
    End Sub

#End Region

End Class
