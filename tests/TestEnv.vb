Imports ICStandIn
Imports interop.ICApiIronCAD
Imports Microsoft.Win32

' The tests share the registry (Mono keeps it in files, which concurrent writes corrupt), the settings and the
' open forms: the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: points the registry values that an installer would write at the repository's data/ folder, and the
''' readers and dialog handling that the test classes share.
''' </summary>
Friend Module TestEnv
    Private m_strDataDir As String

    ''' <summary>The repository's data/ folder.</summary>
    Public ReadOnly Property DataDir As String
        Get
            If m_strDataDir Is Nothing Then
                Dim dir As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
                Do Until IO.Directory.Exists(IO.Path.Combine(dir.FullName, "data", "Lib"))
                    dir = dir.Parent
                Loop
                m_strDataDir = IO.Path.Combine(dir.FullName, "data")
                SetRegistry(m_strDataDir)
            End If
            Return m_strDataDir
        End Get
    End Property

    Private Sub SetRegistry(ByVal strData As String)
        Dim appKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\\Prirevo\\IronPROXT\\")
        appKey.SetValue("ApplDir", strData & "\App")
        appKey.SetValue("NormeDir", strData & "\Lib")
        appKey.SetValue("MaterialDir", strData & "\Materials\")
        appKey.SetValue("PrefsDir", strData & "\Prefs")
        appKey.SetValue("IPROLibraryDir", strData & "\Library\")
        appKey.SetValue("Language", "en-US")
        appKey.Close()
        Dim profKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\\Prirevo\\IronPROXT\\Profil\\")
        profKey.SetValue("Norme#0", "EN")
        profKey.SetValue("Norme Dir#0", "EN")
        profKey.SetValue("Norme#1", "DIN")
        profKey.SetValue("Norme Dir#1", "DIN")
        profKey.SetValue("Data#0", "\Profilati\")
        profKey.SetValue("File INI#0", "Profilati.ini")
        profKey.Close()
    End Sub

    ''' <summary>Runs act, closing the message box it shows (when bKey, after a key pressed on it has gone through its
    ''' message loop); returns the box's text ("" when none shows).</summary>
    Public Function MessageOf(ByVal act As Action, Optional ByVal iInterval As Integer = 50, Optional ByVal bKey As Boolean = False) As String
        Dim strText As String = ""
        Dim t As New Timer With {.Interval = iInterval}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                   strText = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                   If bKey Then
                                       Post(f.Handle, &H100, Keys.Enter)
                                       bKey = False
                                   Else
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        act()
        t.Dispose()
        Return strText
    End Function

    ''' <summary>Posts a message to the window on Mono's message queue (XplatUI.PostMessage), as the keyboard and mouse do.</summary>
    Private Sub Post(ByVal hWnd As IntPtr, ByVal iMsg As Integer, ByVal iWParam As Integer, Optional ByVal iLParam As Integer = 0)
        Dim post As Reflection.MethodInfo = XplatUI.GetMethods(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).First(Function(m) m.Name = "PostMessage" AndAlso m.GetParameters().Length = 4)
        post.Invoke(Nothing, {hWnd, [Enum].ToObject(post.GetParameters()(1).ParameterType, iMsg), New IntPtr(iWParam), New IntPtr(iLParam)})
    End Sub

    Private ReadOnly Property XplatUI As Type
        Get
            Return GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI")
        End Get
    End Property

    ''' <summary>Runs the application's message loop (DoEvents skips its routing of keys to a shown drop-down) for at
    ''' least 50 ms and then until its queue is empty.</summary>
    Private Sub RunLoop()
        Dim bTicked As Boolean = False
        Dim quit As EventHandler = Sub()
                                       If bTicked Then XplatUI.GetMethod("PostQuitMessage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {0})
                                   End Sub
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   bTicked = True
                               End Sub
            AddHandler Application.Idle, quit
            t.Start()
            Application.Run(New ApplicationContext())
            RemoveHandler Application.Idle, quit
        End Using
    End Sub

    ''' <summary>Presses the keys one after another on the window that has the keyboard focus.</summary>
    Public Sub Press(ByVal ParamArray keys As Keys())
        For Each k In keys
            Dim hFocus As IntPtr = CType(XplatUI.GetMethod("GetFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing), IntPtr)
            Post(hFocus, &H100, k)
            Post(hFocus, &H101, k)
            RunLoop()
        Next
    End Sub

    ''' <summary>Clicks the control in its middle with the left mouse button.</summary>
    Public Sub Click(ByVal c As Control)
        Dim iPos As Integer = (c.Height \ 2) << 16 Or c.Width \ 2
        Post(c.Handle, &H201, 1, iPos)
        Post(c.Handle, &H202, 0, iPos)
        RunLoop()
    End Sub

    ''' <summary>The host window gives the dialog the focus (Xvfb has no window manager to raise Activated); returns the dialog.</summary>
    Public Function Focused(Of T As Form)(ByVal dlg As T) As T
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, New Object() {EventArgs.Empty})
        Return dlg
    End Function

    ''' <summary>The names of the part's connectors, in their order.</summary>
    Public Function Connectors(ByVal part As ICNode) As String()
        Dim cMgr As IZConnectorMgr = part
        Return Enumerable.Range(0, cMgr.GetConnectorsCount()).Select(Function(i) cMgr.GetConnectorNameByIndex(i)).ToArray()
    End Function

    ''' <summary>The value of a custom property of the element.</summary>
    Public Function Custom(ByVal n As ICNode, ByVal strTitle As String) As String
        Return CStr(CType(n, IZElement).CustomPropMgr_.GetValueByName(strTitle))
    End Function

    ''' <summary>A parameter of the element, by name.</summary>
    Public Function Param(ByVal n As ICNode, ByVal strName As String) As IZParameter
        Return CType(n, IZSceneElement).ParameterMgr.GetParameterByName(strName)
    End Function

    ''' <summary>The part's body box in global coordinates (mm, to 0.01): x1 y1 z1 x2 y2 z2.</summary>
    Public Function GlobalBox(ByVal n As ICNode) As Double()
        Dim b As Double() = CType(CType(n, IZPart).GetBody().GetBoundingBox(), Array).Cast(Of Object)().Select(Function(v) CDbl(v)).ToArray()
        Dim p1 As New ZMathPoint With {.X = b(0), .Y = b(1), .Z = b(2)}, p2 As New ZMathPoint With {.X = b(3), .Y = b(4), .Z = b(5)}
        p1.TransformBy(CType(n, IZSceneElement).GetTransformToGlobal())
        p2.TransformBy(CType(n, IZSceneElement).GetTransformToGlobal())
        Dim c1 As Double() = {p1.X, p1.Y, p1.Z}, c2 As Double() = {p2.X, p2.Y, p2.Z}
        Return c1.Select(Function(d, i) Math.Min(d, c2(i))).Concat(c1.Select(Function(d, i) Math.Max(d, c2(i)))).Select(Function(d) Math.Round(d * 1000, 2) + 0.0).ToArray()
    End Function

    ''' <summary>A parameter's value in mm (lengths) or as it is (scalars, angles in radians), rounded to iDigits.</summary>
    Public Function PageValue(ByVal n As ICNode, ByVal strName As String, Optional ByVal iDigits As Integer = 6) As Double
        Dim p As IZParameter = Param(n, strName)
        Return Math.Round(CDbl(p.Value) * If(p.Type = eZParamType.Z_PARAMETER_TYPE_LENGTH, 1000, 1), iDigits)
    End Function
End Module
