' Stand-in for IronCAD's element managers (interop.ICApiIronCAD): custom properties, attribute sets, parameters.
Imports interop.ICApiIronCAD

Namespace ICStandIn

    ''' <summary>Custom properties of an element: 0-based, titled values.</summary>
    Public Class ICCustomPropMgr
        Implements IZCustomPropMgr

        Friend Props As New List(Of KeyValuePair(Of String, Object))

        Public ReadOnly Property Count As Integer Implements IZCustomPropMgr.Count
            Get
                Return Props.Count
            End Get
        End Property

        Public Sub GetAt(ByVal index As Integer, ByRef strTitle As String, ByRef objValue As Object) Implements IZCustomPropMgr.GetAt
            strTitle = Props(index).Key
            objValue = Props(index).Value
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IZCustomPropMgr.RemoveAt
            Props.RemoveAt(index)
        End Sub

        ''' <summary>Adds the property, or replaces the value of one with the same title.</summary>
        Public Sub AddCustomProp(ByVal strTitle As String, ByVal objValue As Object, Optional ByVal bForce As Boolean = False) Implements IZCustomPropMgr.AddCustomProp
            For i As Integer = 0 To Props.Count - 1
                If String.Equals(Props(i).Key, strTitle, StringComparison.OrdinalIgnoreCase) Then
                    Props(i) = New KeyValuePair(Of String, Object)(Props(i).Key, objValue)
                    Return
                End If
            Next
            Props.Add(New KeyValuePair(Of String, Object)(strTitle, objValue))
        End Sub

        Public Function GetValueByName(ByVal strTitle As String) As Object Implements IZCustomPropMgr.GetValueByName
            For Each kv In Props
                If String.Equals(kv.Key, strTitle, StringComparison.OrdinalIgnoreCase) Then Return kv.Value
            Next
            Return Nothing
        End Function

        Friend Function Clone() As ICCustomPropMgr
            Dim c As New ICCustomPropMgr()
            c.Props.AddRange(Props)
            Return c
        End Function
    End Class

    Public Class ICAttribute
        Implements IZAttribute
        Friend Name As String
        Friend Value As Object

        Public ReadOnly Property AttributeValue As Object Implements IZAttribute.AttributeValue
            Get
                Return Value
            End Get
        End Property
    End Class

    Public Class ICAttributeSet
        Implements IZAttributeSet
        Friend Name As String
        Friend Attrs As New List(Of ICAttribute)

        Public Sub Add(ByVal strName As String, ByVal objValue As Object, ByVal bFlag As Boolean) Implements IZAttributeSet.Add
            Dim a As ICAttribute = Attrs.FirstOrDefault(Function(x) String.Equals(x.Name, strName, StringComparison.OrdinalIgnoreCase))
            If a Is Nothing Then
                Attrs.Add(New ICAttribute With {.Name = strName, .Value = objValue})
            Else
                a.Value = objValue
            End If
        End Sub

        ''' <summary>The attribute, or Nothing when missing.</summary>
        Default Public ReadOnly Property Item(ByVal strName As String) As IZAttribute Implements IZAttributeSet.Item
            Get
                Return Attrs.FirstOrDefault(Function(x) String.Equals(x.Name, strName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class ICAttributeMgr
        Implements IZAttributeMgr
        Friend Sets As New List(Of ICAttributeSet)

        ''' <summary>The set, or Nothing when missing.</summary>
        Public Function GetAttributeSet(ByVal strName As String) As IZAttributeSet Implements IZAttributeMgr.GetAttributeSet
            Return Sets.FirstOrDefault(Function(x) String.Equals(x.Name, strName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function CreateAttributeSet(ByVal strName As String) As IZAttributeSet Implements IZAttributeMgr.CreateAttributeSet
            Dim s As IZAttributeSet = GetAttributeSet(strName)
            If s IsNot Nothing Then Return s
            Dim n As New ICAttributeSet With {.Name = strName}
            Sets.Add(n)
            Return n
        End Function

        Public Sub RemoveAttributeSet(ByVal strName As String) Implements IZAttributeMgr.RemoveAttributeSet
            Sets.RemoveAll(Function(x) String.Equals(x.Name, strName, StringComparison.OrdinalIgnoreCase))
        End Sub

        Friend Function Clone() As ICAttributeMgr
            Dim c As New ICAttributeMgr()
            For Each s In Sets
                Dim n As New ICAttributeSet With {.Name = s.Name}
                For Each a In s.Attrs : n.Attrs.Add(New ICAttribute With {.Name = a.Name, .Value = a.Value}) : Next
                c.Sets.Add(n)
            Next
            Return c
        End Function
    End Class

    ''' <summary>The IZ view of a shape's parameters (the same list as its Eye parameters component).</summary>
    Public Class ICParameterMgr
        Implements IZParameterMgr
        Private ReadOnly m_node As ICNode

        Friend Sub New(ByVal node As ICNode)
            m_node = node
        End Sub

        ''' <summary>The parameter, or Nothing when missing.</summary>
        Public Function GetParameterByName(ByVal strName As String) As IZParameter Implements IZParameterMgr.GetParameterByName
            Return m_node.Params.FirstOrDefault(Function(p) String.Equals(p.Name, strName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public ReadOnly Property Count As Integer Implements IZParameterMgr.Count
            Get
                Return m_node.Params.Count
            End Get
        End Property

        Public Function GetParameter(ByVal index As Integer) As IZParameter Implements IZParameterMgr.GetParameter
            Return m_node.Params(index)
        End Function
    End Class

End Namespace
