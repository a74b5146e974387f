' Holds one entry of the type-selection combo boxes: a name, a description, and the names of its
' dimension file and material file. The constructor trims every text, but the setters store values
' as given. ToString returns the name, so a combo box filled with these objects shows the name.
Option Strict Off
Option Explicit On

   'In questa classe sono contenuti i valori per popolare i combo per la selezione dei vari tipi
   Public Class NormativeData
       Private m_strName As String
       Private m_strFile As String
       Private m_strDescr As String

       Private m_strMatFile As String

       Public Sub New(ByVal strName As String, ByVal strFile As String, ByVal strDescr As String, _
                       ByVal strMathfile As String)

           ' Trim is called on each argument, so passing Nothing for any of the four throws here.
           m_strName = strName.Trim
           m_strFile = strFile.Trim
           m_strDescr = strDescr.Trim
           m_strMatFile = strMathfile.Trim

       End Sub

       Public Property Name() As String
           Get
               Return m_strName
           End Get
           Set(ByVal value As String)
               m_strName = value
           End Set
       End Property

       Public Property Description() As String
           Get
               Return m_strDescr
           End Get
           Set(ByVal value As String)
               m_strDescr = value
           End Set
       End Property

       ''' <summary>
       ''' Returns the strFile argument of the constructor, the dimension file, whereas FileMat
       ''' returns strMathfile.
       ''' </summary>
       Public Property FileDim() As String
           Get
               Return m_strFile
           End Get
           Set(ByVal value As String)
               m_strFile = value
           End Set
       End Property

       Public Property FileMat() As String
           Get
               Return m_strMatFile
           End Get
           Set(ByVal value As String)
               m_strMatFile = value
           End Set
       End Property

       Public Overrides Function ToString() As String
           Return m_strName
       End Function


   End Class
