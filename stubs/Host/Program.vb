' Stand-in for the IronCAD program itself: starts the frame, loads the add-in (Profilati.dll) by path, writes the
' installer's registry values when missing, and runs commands typed in the window or read from a script file.
'   IronCADHost [SCRIPT] [--addin PATH] [--data DIR] [--stay]
' Commands: load FILE | drop ITEM [on ELEMENT] [at X Y Z] | dblclick ELEMENT | update ELEMENT |
'           select ELEMENT... [face N] | run COMMAND [right] [shift] | list | quit
' An ELEMENT is a name (in "quotes" when it has blanks), a path "Assembly/Part" or "#id".
Imports System.IO
Imports System.Reflection
Imports ICStandIn

Namespace IronCADHost

    Public Module Program

        Private m_form As MainForm
        Private m_app As ICApplication
        Private m_strDataDir As String = ""
        Private m_script As New Queue(Of String)
        Private m_bScript As Boolean
        Private m_bStay As Boolean
        Private WithEvents m_timer As Timer

        <STAThread>
        Public Function Main(ByVal args As String()) As Integer
            Dim strAddin As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profilati.dll")
            Dim strScript As String = ""
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i).ToLowerInvariant()
                    Case "--addin" : i += 1 : strAddin = args(i)
                    Case "--data" : i += 1 : m_strDataDir = args(i)
                    Case "--stay" : m_bStay = True
                    Case Else : strScript = args(i)
                End Select
                i += 1
            End While
            If m_strDataDir = "" Then m_strDataDir = FindDataDir()
            m_strDataDir = Path.GetFullPath(m_strDataDir)

            Application.EnableVisualStyles()
            m_form = New MainForm()
            AddHandler m_form.CommandEntered, AddressOf RunLine
            m_app = New ICApplication(m_form.Handle.ToInt32())

            Try
                EnsureRegistryDefaults(m_strDataDir)
            Catch ex As Exception
                m_form.WriteLine("Registry defaults not written: " & ex.Message)
            End Try
            m_form.WriteLine("IronCAD stand-in. Data folder: " & m_strDataDir)
            LoadAddin(strAddin)

            If strScript <> "" Then
                If File.Exists(strScript) Then
                    For Each l In File.ReadAllLines(strScript) : m_script.Enqueue(l) : Next
                    m_bScript = True
                Else
                    m_form.WriteLine("Script not found: " & strScript)
                    If Not m_bStay Then Return 2
                End If
            End If
            m_timer = New Timer With {.Interval = 50}
            m_timer.Start()
            Application.Run(m_form)
            Return 0
        End Function

        ''' <summary>The repository's data/ folder: the first "data" folder up from the program's folder.</summary>
        Private Function FindDataDir() As String
            Dim d As DirectoryInfo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While d IsNot Nothing
                Dim c As String = Path.Combine(d.FullName, "data")
                If Directory.Exists(c) Then Return c
                d = d.Parent
            End While
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        End Function

        Private Sub LoadAddin(ByVal strPath As String)
            If Not File.Exists(strPath) Then
                m_form.WriteLine("Add-in not found: " & strPath & " (continuing without it).")
                Return
            End If
            Try
                Dim a As Assembly = Assembly.LoadFrom(strPath)
                m_form.WriteLine("Add-in loaded: " & a.GetName().Name & " from " & strPath)
            Catch ex As Exception
                m_form.WriteLine("Add-in not loaded: " & ex.Message)
            End Try
        End Sub

        ''' <summary>Runs the script one line per tick, so forms the add-in shows keep a message loop between lines.</summary>
        Private Sub m_timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            If Not m_bScript Then Return
            If m_script.Count = 0 Then
                m_bScript = False
                If Not m_bStay Then m_timer.Stop() : m_form.Close()
                Return
            End If
            m_timer.Stop()
            Try
                RunLine(m_script.Dequeue())
            Finally
                If Not m_form.IsDisposed Then m_timer.Start()
            End Try
        End Sub

        Private Function Num(ByVal s As String) As Double
            Return Double.Parse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Function Element(ByVal strName As String) As ICNode
            Dim n As ICNode = m_app.Document.FindByName(strName)
            If n Is Nothing Then Throw New ArgumentException("No element """ & strName & """.")
            Return n
        End Function

        ''' <summary>A catalogue item: a .ics path, or a name looked up in the data folder's Catalog (subfolders too).</summary>
        Private Function CatalogItem(ByVal strItem As String) As String
            If File.Exists(strItem) Then Return strItem
            Dim cat As String = Path.Combine(m_strDataDir, "Catalog")
            If Directory.Exists(cat) Then
                Dim names As String() = {strItem, strItem & ".ics"}
                For Each f In Directory.GetFiles(cat, "*.ics", SearchOption.AllDirectories)
                    If names.Any(Function(nm) String.Equals(Path.GetFileName(f), nm, StringComparison.OrdinalIgnoreCase)) Then Return f
                Next
            End If
            Throw New FileNotFoundException("Catalogue item not found: " & strItem)
        End Function

        Public Sub RunLine(ByVal strLine As String)
            Dim line As String = strLine.Trim()
            If line = "" OrElse line.StartsWith("#") Then Return
            m_form.WriteLine("> " & line)
            Dim t As List(Of String) = IcsLoader.Tokenize(line)
            Dim doc As ICDocument = m_app.Document
            Try
                Select Case t(0).ToLowerInvariant()
                    Case "load"
                        Dim f As String = t(1)
                        If Not File.Exists(f) AndAlso File.Exists(Path.Combine(m_strDataDir, f)) Then f = Path.Combine(m_strDataDir, f)
                        Dim made As List(Of ICNode) = doc.LoadFile(f)
                        m_form.WriteLine("Loaded " & String.Join(", ", made.Select(Function(n) """" & n.Name & """ #" & n.Id)))
                    Case "drop"
                        Dim onElem As ICNode = Nothing
                        Dim x, y, z As Double
                        Dim k As Integer = 2
                        While k < t.Count
                            Select Case t(k).ToLowerInvariant()
                                Case "on" : onElem = Element(t(k + 1)) : k += 2
                                Case "at" : x = Num(t(k + 1)) : y = Num(t(k + 2)) : z = Num(t(k + 3)) : k += 4
                                Case Else : Throw New ArgumentException("Unexpected '" & t(k) & "'.")
                            End Select
                        End While
                        Dim shape As ICNode = doc.Drop(CatalogItem(t(1)), onElem, x, y, z)
                        m_form.WriteLine(doc.LastMessage)
                    Case "dblclick"
                        doc.DblClick(Element(t(1)))
                        m_form.WriteLine(doc.LastMessage)
                    Case "update"
                        doc.UpdateElement(Element(t(1)))
                        m_form.WriteLine(doc.LastMessage)
                    Case "select"
                        Dim sel As New List(Of ICNode)
                        Dim faces As New List(Of KeyValuePair(Of ICNode, Integer))
                        Dim k As Integer = 1
                        While k < t.Count
                            If t(k).ToLowerInvariant() = "face" AndAlso sel.Count > 0 AndAlso k + 1 < t.Count Then
                                faces.Add(New KeyValuePair(Of ICNode, Integer)(sel(sel.Count - 1), CInt(Num(t(k + 1)))))
                                k += 2
                            Else
                                sel.Add(Element(t(k)))
                                k += 1
                            End If
                        End While
                        doc.Select(sel.ToArray())
                        For Each kv In faces : doc.SelectFace(kv.Key, kv.Value) : Next
                        m_form.WriteLine("Selected " & sel.Count & " element(s).")
                    Case "run"
                        RunCommand(t(1), t.Skip(2).Any(Function(s) s.ToLowerInvariant() = "right"), t.Skip(2).Any(Function(s) s.ToLowerInvariant() = "shift"))
                    Case "list"
                        m_form.WriteLine(doc.ListText())
                    Case "quit", "exit"
                        m_script.Clear()
                        m_bScript = False
                        m_form.Close()
                    Case Else
                        m_form.WriteLine("Unknown command: " & t(0))
                End Select
            Catch ex As Exception
                m_form.WriteLine("Error: " & ex.GetType().Name & ": " & ex.Message)
                Dim st As String = If(ex.StackTrace, "")
                If st <> "" Then m_form.WriteLine(st)
            End Try
        End Sub

        ''' <summary>Calls COMMAND on the add-in's command class (ProgId Profilati.IPROCommands) with
        ''' (application, page, the page's selection of shapes (1-based), right, shift).</summary>
        Private Sub RunCommand(ByVal strCommand As String, ByVal bRight As Boolean, ByVal bShift As Boolean)
            Dim t As Type = ICDocument.FindClassByProgId("Profilati.IPROCommands")
            If t Is Nothing Then
                m_form.WriteLine("The add-in has no command class Profilati.IPROCommands.")
                Return
            End If
            Dim mi As MethodInfo = t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).
                FirstOrDefault(Function(m) String.Equals(m.Name, strCommand, StringComparison.OrdinalIgnoreCase))
            If mi Is Nothing Then
                m_form.WriteLine("Profilati.IPROCommands has no command " & strCommand & ".")
                Return
            End If
            Dim sel As Object = m_app.Document.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triShape)
            Dim target As Object = If(mi.IsStatic, Nothing, Activator.CreateInstance(t))
            ICDocument.CallMethod(target, mi, New Object() {m_app, m_app.Document, sel, bRight, bShift})
            m_form.WriteLine("Ran " & strCommand & ".")
        End Sub

    End Module

End Namespace
