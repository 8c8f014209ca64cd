' Stand-in for Visual Studio's solution model (EnvDTE, VSLangProj) over a folder: every *.vbproj under it is a VB
' project, the files and folders in its folder its items (a folder holds its own), its properties and references read from the project file. Paths are
' reported Windows-style, as Visual Studio reports them. Members the add-in never calls throw NotImplementedException
' or are plain properties left empty.
Imports System.IO
Imports System.Xml
Imports EnvDTE
Imports VSLangProj

Public Class clsSolution
    Implements Solution
    Friend m_sFolder As String
    Friend m_sName As String

    Friend Sub New(ByVal oDTE As DTE, ByVal sFolder As String)
        Dim colProjects As New List(Of Project)
        Dim aSolutions() As String = Directory.GetFiles(sFolder, "*.sln")
        Dim aProjects() As String = Directory.GetFiles(sFolder, "*.vbproj", SearchOption.AllDirectories)
        Array.Sort(aProjects, StringComparer.OrdinalIgnoreCase)
        m_sFolder = sFolder : DTE = oDTE : Parent = oDTE : IsOpen = True
        ' The solution takes its name from the first .sln file that Directory.GetFiles returns, or
        ' from the folder when there is none. FullName is built from that name even when no such
        ' .sln file exists, whereas Visual Studio reports the path of the solution file it opened.
        m_sName = If(aSolutions.Length > 0, Path.GetFileNameWithoutExtension(aSolutions(0)), Path.GetFileName(sFolder))
        FullName = WinPath(Path.Combine(sFolder, m_sName & ".sln")) : FileName = FullName
        Projects = New clsProjects(oDTE, colProjects)
        For Each sProject As String In aProjects
            colProjects.Add(New clsProject(Projects, sProject, sFolder))
        Next
    End Sub

    ReadOnly Property DTE As DTE Implements _Solution.DTE : ReadOnly Property Parent As DTE Implements _Solution.Parent : ReadOnly Property IsOpen As Boolean Implements _Solution.IsOpen
    ReadOnly Property FullName As String Implements _Solution.FullName : ReadOnly Property FileName As String Implements _Solution.FileName : ReadOnly Property Projects As Projects Implements _Solution.Projects

    ReadOnly Property Count As Integer Implements _Solution.Count
        Get
            Return Projects.Count
        End Get
    End Property

    Function Item(ByVal index As Object) As Project Implements _Solution.Item
        Return Projects.Item(index)
    End Function

    Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator, _Solution.GetEnumerator
        Return Projects.GetEnumerator()
    End Function
    Sub Unused1(FileName As String) Implements _Solution.SaveAs, _Solution.Open
        Throw NotImplemented() : End Sub
    Function AddFromTemplate(FileName As String, Destination As String, ProjectName As String, Optional Exclusive As Boolean = False) As Project Implements _Solution.AddFromTemplate
        Throw NotImplemented() : End Function
    Function AddFromFile(FileName As String, Optional Exclusive As Boolean = False) As Project Implements _Solution.AddFromFile
        Throw NotImplemented() : End Function
    Sub Close(Optional SaveFirst As Boolean = False) Implements _Solution.Close
        Throw NotImplemented() : End Sub
    Sub Remove(proj As Project) Implements _Solution.Remove
        Throw NotImplemented() : End Sub
    Sub Create(Destination As String, Name As String) Implements _Solution.Create
        Throw NotImplemented() : End Sub
    Function FindProjectItem(FileName As String) As ProjectItem Implements _Solution.FindProjectItem
        Throw NotImplemented() : End Function
    Function ProjectItemsTemplatePath(ProjectKind As String) As String Implements _Solution.ProjectItemsTemplatePath
        ' IsDirty and Saved share one Boolean here, so both start False and always read alike,
        ' whereas in Visual Studio Saved is the opposite of IsDirty.
        Throw NotImplemented() : End Function : ReadOnly Property Properties As Properties Implements _Solution.Properties : Property Unused2 As Boolean Implements _Solution.IsDirty, _Solution.Saved
    ReadOnly Property TemplatePath(ProjectType As String) As String Implements _Solution.TemplatePath
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property Globals As Globals Implements _Solution.Globals : ReadOnly Property AddIns As AddIns Implements _Solution.AddIns
    ReadOnly Property Extender(ExtenderName As String) As Object Implements _Solution.Extender
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property ExtenderNames As Object Implements _Solution.ExtenderNames : ReadOnly Property ExtenderCATID As String Implements _Solution.ExtenderCATID
    ReadOnly Property SolutionBuild As SolutionBuild Implements _Solution.SolutionBuild
End Class

Public Class clsProjects
    Implements Projects
    Private m_colProjects As List(Of Project)

    Friend Sub New(ByVal oDTE As DTE, ByVal colProjects As List(Of Project))
        DTE = oDTE : Parent = oDTE : m_colProjects = colProjects
    End Sub

    ReadOnly Property DTE As DTE Implements Projects.DTE : ReadOnly Property Parent As DTE Implements Projects.Parent

    ReadOnly Property Count As Integer Implements Projects.Count
        Get
            Return m_colProjects.Count
        End Get
    End Property

    Function Item(ByVal index As Object) As Project Implements Projects.Item
        Return ItemOf(m_colProjects, index)
    End Function

    Function GetEnumerator() As IEnumerator Implements Projects.GetEnumerator, IEnumerable.GetEnumerator
        Return m_colProjects.GetEnumerator()
    End Function
    ReadOnly Property Properties As Properties Implements Projects.Properties : ReadOnly Property Kind As String Implements Projects.Kind
End Class

Public Class clsProject
    Implements Project
    Friend Const VB_PROJECT_KIND As String = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"

    Friend Sub New(ByVal oCollection As Projects, ByVal sPath As String, ByVal sSolutionFolder As String)
        Dim oXml As New XmlDocument
        Dim oProperties As New clsProperties(oCollection.DTE, Me)
        Dim colReferences As New List(Of XmlElement)
        Dim colFiles As New List(Of String)
        oXml.Load(sPath)
        Collection = oCollection : DTE = oCollection.DTE : Kind = VB_PROJECT_KIND : Name = Path.GetFileNameWithoutExtension(sPath)
        FullName = WinPath(sPath) : FileName = FullName : UniqueName = WinPath(sPath.Substring(sSolutionFolder.Length + 1)) : Properties = oProperties
        ' Properties come only from the children of the project file's own PropertyGroup elements,
        ' kept as text. The first element of a name wins, and Condition attributes and imported
        ' files are ignored, whereas MSBuild evaluates conditions and imports and lets a later
        ' definition override an earlier one. Visual Studio's computed project properties such as
        ' FullPath are never added.
        For Each oElement As XmlElement In oXml.DocumentElement.SelectNodes("*/*")
            If oElement.ParentNode.LocalName = "PropertyGroup" AndAlso Not oProperties.Contains(oElement.LocalName) Then oProperties.Add(oElement.LocalName, oElement.InnerText)
            If oElement.LocalName.EndsWith("Reference") Then colReferences.Add(oElement)
        Next
        ' Visual Studio names the assembly and root namespace after the project when its file does not.
        If Not oProperties.Contains("AssemblyName") Then oProperties.Add("AssemblyName", Name)
        If Not oProperties.Contains("RootNamespace") Then oProperties.Add("RootNamespace", Name)
        [Object] = New clsVSProject(Me, colReferences, Path.GetDirectoryName(sPath))
        AddFiles(colFiles, Path.GetDirectoryName(sPath), True)
        ProjectItems = New clsProjectItems(Me, colFiles)
    End Sub

    ''' <summary>The files and folders of a project's folder (or of a folder in it), but bin, obj, hidden folders and folders of
    ''' other projects; a folder is an item that holds its own.</summary>
    Friend Shared Sub AddFiles(ByVal colFiles As List(Of String), ByVal sFolder As String, ByVal bProjectFolder As Boolean)
        Dim aFiles() As String = Directory.GetFiles(sFolder)
        Dim aFolders() As String = Directory.GetDirectories(sFolder)
        If Not bProjectFolder AndAlso Directory.GetFiles(sFolder, "*.vbproj").Length > 0 Then Exit Sub
        Array.Sort(aFiles, StringComparer.OrdinalIgnoreCase)
        Array.Sort(aFolders, StringComparer.OrdinalIgnoreCase)
        For Each sFile As String In aFiles
            Select Case LCase(Path.GetExtension(sFile))
                Case ".vbproj", ".sln", ".user", ".suo"
                Case Else : colFiles.Add(sFile)
            End Select
        Next
        For Each sSubFolder As String In aFolders
            Select Case LCase(Path.GetFileName(sSubFolder))
                Case "bin", "obj"
                Case Else : If Not Path.GetFileName(sSubFolder).StartsWith(".") AndAlso Directory.GetFiles(sSubFolder, "*.vbproj").Length = 0 Then colFiles.Add(sSubFolder)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Setting Name only stores the string here, whereas in Visual Studio it renames the project.
    ''' </summary>
    Property Name As String Implements Project.Name : ReadOnly Property FullName As String Implements Project.FullName : ReadOnly Property FileName As String Implements Project.FileName
    ReadOnly Property UniqueName As String Implements Project.UniqueName : ReadOnly Property Kind As String Implements Project.Kind : ReadOnly Property DTE As DTE Implements Project.DTE
    ReadOnly Property Collection As Projects Implements Project.Collection : ReadOnly Property ProjectItems As ProjectItems Implements Project.ProjectItems
    ReadOnly Property Properties As Properties Implements Project.Properties : ReadOnly Property [Object] As Object Implements Project.[Object]
    Sub SaveAs(NewFileName As String) Implements Project.SaveAs
        Throw NotImplemented() : End Sub
    Sub Save(Optional FileName As String = "") Implements Project.Save
        Throw NotImplemented() : End Sub
    Sub [Delete]() Implements Project.[Delete]
        ' As in clsSolution, IsDirty and Saved share one Boolean, so they read alike instead of
        ' opposite as in Visual Studio.
        Throw NotImplemented() : End Sub : Property Unused1 As Boolean Implements Project.IsDirty, Project.Saved
    ReadOnly Property Extender(ExtenderName As String) As Object Implements Project.Extender
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property ExtenderNames As Object Implements Project.ExtenderNames : ReadOnly Property ExtenderCATID As String Implements Project.ExtenderCATID
    ReadOnly Property ConfigurationManager As ConfigurationManager Implements Project.ConfigurationManager : ReadOnly Property Globals As Globals Implements Project.Globals
    ReadOnly Property ParentProjectItem As ProjectItem Implements Project.ParentProjectItem : ReadOnly Property CodeModel As CodeModel Implements Project.CodeModel
End Class

Public Class clsProjectItems
    Implements ProjectItems
    Private m_colItems As New List(Of ProjectItem)

    Friend Sub New(ByVal oProject As Project, ByVal colFiles As List(Of String))
        ContainingProject = oProject : Parent = oProject : DTE = oProject.DTE
        For Each sFile As String In colFiles
            m_colItems.Add(New clsProjectItem(Me, sFile))
        Next
        Count = m_colItems.Count
    End Sub

    ReadOnly Property ContainingProject As Project Implements ProjectItems.ContainingProject : ReadOnly Property Parent As Object Implements ProjectItems.Parent
    ReadOnly Property DTE As DTE Implements ProjectItems.DTE : ReadOnly Property Count As Integer Implements ProjectItems.Count

    Function Item(ByVal index As Object) As ProjectItem Implements ProjectItems.Item
        Return ItemOf(m_colItems, index)
    End Function

    Function GetEnumerator() As IEnumerator Implements ProjectItems.GetEnumerator, IEnumerable.GetEnumerator
        Return m_colItems.GetEnumerator()
    End Function
    Function AddFromFile(FileName As String) As ProjectItem Implements ProjectItems.AddFromFile
        Throw NotImplemented() : End Function
    Function AddFromTemplate(FileName As String, Name As String) As ProjectItem Implements ProjectItems.AddFromTemplate
        Throw NotImplemented() : End Function
    Function AddFromDirectory(Directory As String) As ProjectItem Implements ProjectItems.AddFromDirectory
        Throw NotImplemented() : End Function
    Function AddFolder(Name As String, Optional Kind As String = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}") As ProjectItem Implements ProjectItems.AddFolder
        Throw NotImplemented() : End Function
    Function AddFromFileCopy(FilePath As String) As ProjectItem Implements ProjectItems.AddFromFileCopy
        Throw NotImplemented() : End Function : ReadOnly Property Kind As String Implements ProjectItems.Kind
End Class

''' <summary>A file of a project, or a folder with its own items; a .vb file has a code model.</summary>
Public Class clsProjectItem
    Implements ProjectItem
    Friend m_sPath As String
    Private m_oBuffer As clsFileCodeModel

    Friend Sub New(ByVal oCollection As ProjectItems, ByVal sPath As String)
        Collection = oCollection : ContainingProject = oCollection.ContainingProject : DTE = oCollection.DTE
        m_sPath = sPath : Name = Path.GetFileName(sPath) : FileCount = 1 : Kind = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"
        Dim colFiles As New List(Of String)
        If Directory.Exists(sPath) Then
            Kind = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}"
            clsProject.AddFiles(colFiles, sPath, False)
        End If
        ' A folder's items get the containing project as their Parent, where in Visual Studio the
        ' Parent of a folder's ProjectItems is the folder's own ProjectItem.
        ProjectItems = New clsProjectItems(ContainingProject, colFiles)
    End Sub

    ''' <summary>The file's text and code model, read when first asked for.</summary>
    Friend Function Buffer() As clsFileCodeModel
        If m_oBuffer Is Nothing Then m_oBuffer = New clsFileCodeModel(Me, m_sPath)
        Return m_oBuffer
    End Function

    ''' <summary>
    ''' Setting Name only changes the stored string, whereas in Visual Studio it renames the item's
    ''' file.
    ''' </summary>
    Property Name As String Implements ProjectItem.Name : ReadOnly Property Collection As ProjectItems Implements ProjectItem.Collection : ReadOnly Property DTE As DTE Implements ProjectItem.DTE
    ReadOnly Property ContainingProject As Project Implements ProjectItem.ContainingProject : ReadOnly Property FileCount As Short Implements ProjectItem.FileCount : ReadOnly Property Kind As String Implements ProjectItem.Kind

    ''' <summary>The file's path, for any index (the add-in asks for 0, Visual Studio counts from 1).</summary>
    ReadOnly Property FileNames(ByVal index As Short) As String Implements ProjectItem.FileNames
        Get
            Return WinPath(m_sPath)
        End Get
    End Property

    ReadOnly Property FileCodeModel As FileCodeModel Implements ProjectItem.FileCodeModel
        Get
            Return If(m_sPath.EndsWith(".vb", StringComparison.OrdinalIgnoreCase), Buffer(), Nothing)
        End Get
    End Property
    Function SaveAs(NewFileName As String) As Boolean Implements ProjectItem.SaveAs
        Throw NotImplemented() : End Function
    Function Open(Optional ViewKind As String = "{00000000-0000-0000-0000-000000000000}") As Window Implements ProjectItem.Open
        Throw NotImplemented() : End Function
    Sub Unused1() Implements ProjectItem.Remove, ProjectItem.ExpandView, ProjectItem.[Delete]
        Throw NotImplemented() : End Sub
    Sub Save(Optional FileName As String = "") Implements ProjectItem.Save
        ' IsDirty and Saved share one Boolean here too, so they never report opposite values as
        ' Visual Studio's do.
        Throw NotImplemented() : End Sub : Property Unused2 As Boolean Implements ProjectItem.IsDirty, ProjectItem.Saved : ReadOnly Property Properties As Properties Implements ProjectItem.Properties
    ReadOnly Property ProjectItems As ProjectItems Implements ProjectItem.ProjectItems
    ReadOnly Property IsOpen(Optional ViewKind As String = "{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}") As Boolean Implements ProjectItem.IsOpen
        Get
            ' Object and ExtenderNames share one property that is never set, so both give Nothing,
            ' where Visual Studio gives a VSProjectItem as the Object of an item in a VB project.
            Throw NotImplemented() : End Get : End Property : ReadOnly Property Unused3 As Object Implements ProjectItem.[Object], ProjectItem.ExtenderNames
    ReadOnly Property Extender(ExtenderName As String) As Object Implements ProjectItem.Extender
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property ExtenderCATID As String Implements ProjectItem.ExtenderCATID
    ReadOnly Property ConfigurationManager As ConfigurationManager Implements ProjectItem.ConfigurationManager : ReadOnly Property Document As Document Implements ProjectItem.Document
    ReadOnly Property SubProject As Project Implements ProjectItem.SubProject
End Class

Public Class clsProperties
    Implements Properties
    Private m_colProperties As New List(Of [Property])

    Friend Sub New(ByVal oDTE As DTE, ByVal oParent As Object)
        DTE = oDTE : Parent = oParent
    End Sub

    Friend Sub Add(ByVal sName As String, ByVal oValue As Object)
        m_colProperties.Add(New clsProperty(Me, sName, oValue))
    End Sub

    Friend Function Contains(ByVal sName As String) As Boolean
        Return m_colProperties.Exists(Function(oProperty) String.Equals(oProperty.Name, sName, StringComparison.OrdinalIgnoreCase))
    End Function

    ReadOnly Property DTE As DTE Implements Properties.DTE : ReadOnly Property Parent As Object Implements Properties.Parent

    ReadOnly Property Count As Integer Implements Properties.Count
        Get
            Return m_colProperties.Count
        End Get
    End Property

    Function Item(ByVal index As Object) As [Property] Implements Properties.Item
        Return ItemOf(m_colProperties, index)
    End Function

    Function GetEnumerator() As IEnumerator Implements Properties.GetEnumerator, IEnumerable.GetEnumerator
        Return m_colProperties.GetEnumerator()
    End Function
    ReadOnly Property Application As Object Implements Properties.Application
End Class

Public Class clsProperty
    Implements [Property]

    Friend Sub New(ByVal oCollection As Properties, ByVal sName As String, ByVal oValue As Object)
        Collection = oCollection : Parent = oCollection : DTE = oCollection.DTE : Name = sName : Value = oValue
    End Sub

    ReadOnly Property Collection As Properties Implements [Property].Collection : ReadOnly Property Parent As Properties Implements [Property].Parent : ReadOnly Property DTE As DTE Implements [Property].DTE
    ReadOnly Property Name As String Implements [Property].Name : Property Value As Object Implements [Property].Value

    ''' <summary>
    ''' Setting Value, directly or through let_Value, only changes this object and writes nothing to
    ''' the project file, unlike Visual Studio, where a changed project property goes into the
    ''' project.
    ''' </summary>
    Sub let_Value(ByVal lppvReturn As Object) Implements [Property].let_Value
        Value = lppvReturn : End Sub
    Property IndexedValue(Index1 As Object, Optional Index2 As Object = Nothing, Optional Index3 As Object = Nothing, Optional Index4 As Object = Nothing) As Object Implements [Property].IndexedValue
        Get
            Throw NotImplemented() : End Get
        Set(Value As Object)
            Throw NotImplemented() : End Set : End Property : ReadOnly Property NumIndices As Short Implements [Property].NumIndices : ReadOnly Property Application As Object Implements [Property].Application
    Property [Object] As Object Implements [Property].[Object]
End Class

Public Class clsVSProject
    Implements VSProject

    Friend Sub New(ByVal oProject As Project, ByVal colReferences As List(Of XmlElement), ByVal sProjectFolder As String)
        Project = oProject : DTE = oProject.DTE : References = New clsReferences(oProject, colReferences, sProjectFolder)
    End Sub

    ReadOnly Property Project As Project Implements VSProject.Project : ReadOnly Property DTE As DTE Implements VSProject.DTE : ReadOnly Property References As References Implements VSProject.References
    Function CreateWebReferencesFolder() As ProjectItem Implements VSProject.CreateWebReferencesFolder
        Throw NotImplemented() : End Function
    Function AddWebReference(bstrUrl As String) As ProjectItem Implements VSProject.AddWebReference
        Throw NotImplemented() : End Function
    Sub Refresh() Implements VSProject.Refresh
        Throw NotImplemented() : End Sub
    Sub CopyProject(bstrDestFolder As String, bstrDestUNCPath As String, copyProjectOption As prjCopyProjectOption, bstrUsername As String, bstrPassword As String) Implements VSProject.CopyProject
        Throw NotImplemented() : End Sub
    Sub Exec(command As prjExecCommand, bSuppressUI As Integer, varIn As Object, ByRef pVarOut As Object) Implements VSProject.Exec
        Throw NotImplemented() : End Sub
    Sub GenerateKeyPairFiles(strPublicPrivateFile As String, Optional strPublicOnlyFile As String = "0") Implements VSProject.GenerateKeyPairFiles
        Throw NotImplemented() : End Sub
    Function GetUniqueFilename(pDispatch As Object, bstrRoot As String, bstrDesiredExt As String) As String Implements VSProject.GetUniqueFilename
        Throw NotImplemented() : End Function : ReadOnly Property BuildManager As BuildManager Implements VSProject.BuildManager : ReadOnly Property WebReferencesFolder As ProjectItem Implements VSProject.WebReferencesFolder
    ReadOnly Property TemplatePath As String Implements VSProject.TemplatePath : Property WorkOffline As Boolean Implements VSProject.WorkOffline : ReadOnly Property [Imports] As [Imports] Implements VSProject.[Imports]
    ReadOnly Property Events As VSProjectEvents Implements VSProject.Events
End Class

Public Class clsReferences
    Implements References
    Private m_colReferences As New List(Of Reference)

    Friend Sub New(ByVal oProject As Project, ByVal colReferences As List(Of XmlElement), ByVal sProjectFolder As String)
        ContainingProject = oProject : Parent = oProject : DTE = oProject.DTE
        For Each oElement As XmlElement In colReferences
            m_colReferences.Add(New clsReference(Me, oElement, sProjectFolder))
        Next
        Count = m_colReferences.Count
    End Sub

    ReadOnly Property ContainingProject As Project Implements References.ContainingProject : ReadOnly Property Parent As Object Implements References.Parent
    ReadOnly Property DTE As DTE Implements References.DTE : ReadOnly Property Count As Integer Implements References.Count

    Function Item(ByVal index As Object) As Reference Implements References.Item
        Return ItemOf(m_colReferences, index)
    End Function

    Function GetEnumerator() As IEnumerator Implements References.GetEnumerator, IEnumerable.GetEnumerator
        Return m_colReferences.GetEnumerator()
    End Function
    Function Find(bstrIdentity As String) As Reference Implements References.Find
        Throw NotImplemented() : End Function
    Function Add(bstrPath As String) As Reference Implements References.Add
        Throw NotImplemented() : End Function
    Function AddActiveX(bstrTypeLibGuid As String, Optional lMajorVer As Integer = 0, Optional lMinorVer As Integer = 0, Optional lLocaleId As Integer = 0, Optional bstrWrapperTool As String = "") As Reference Implements References.AddActiveX
        Throw NotImplemented() : End Function
    Function AddProject(pProject As Project) As Reference Implements References.AddProject
        Throw NotImplemented() : End Function
End Class

''' <summary>A Reference, PackageReference, ProjectReference or COMReference item of the project file.</summary>
Public Class clsReference
    Implements Reference

    Friend Sub New(ByVal oCollection As References, ByVal oElement As XmlElement, ByVal sProjectFolder As String)
        Dim sInclude As String = oElement.GetAttribute("Include")
        Dim sVersion As String = oElement.GetAttribute("Version") & ChildText(oElement, "Version")
        Dim sPath As String = ""
        Dim oVersion As System.Version = Nothing
        Collection = oCollection : ContainingProject = oCollection.ContainingProject : DTE = oCollection.DTE
        [Type] = prjReferenceType.prjReferenceTypeAssembly : Name = sInclude
        Select Case oElement.LocalName
            Case "Reference"
                ' A framework assembly is looked for in the running framework's folder unless a HintPath names it.
                Dim oName As New Reflection.AssemblyName(sInclude)
                Name = oName.Name : oVersion = oName.Version : sPath = ChildText(oElement, "HintPath")
                sPath = If(sPath = "", IO.Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), Name & ".dll"), LocalPath(IO.Path.Combine(sProjectFolder, sPath)))
                If oVersion Is Nothing AndAlso File.Exists(sPath) Then oVersion = Reflection.AssemblyName.GetAssemblyName(sPath).Version
            Case "PackageReference"
                Dim sPackages As String = Environment.GetEnvironmentVariable("NUGET_PACKAGES")
                If sPackages = "" Then sPackages = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".nuget", "packages")
                sPath = IO.Path.Combine(sPackages, sInclude.ToLower(), sVersion)
                System.Version.TryParse(sVersion.Split("-"c)(0), oVersion)
            Case "ProjectReference"
                Name = IO.Path.GetFileNameWithoutExtension(sInclude.Replace("\", "/")) : sPath = LocalPath(IO.Path.Combine(sProjectFolder, sInclude))
            Case "COMReference"
                [Type] = prjReferenceType.prjReferenceTypeActiveX
                System.Version.TryParse(ChildText(oElement, "VersionMajor") & "." & ChildText(oElement, "VersionMinor"), oVersion)
        End Select
        If oVersion Is Nothing Then oVersion = New System.Version(0, 0)
        Identity = Name : Path = WinPath(sPath) : Version = oVersion.ToString()
        MajorVersion = oVersion.Major : MinorVersion = oVersion.Minor : BuildNumber = Math.Max(oVersion.Build, 0) : RevisionNumber = Math.Max(oVersion.Revision, 0)
    End Sub

    Private Shared Function ChildText(ByVal oElement As XmlElement, ByVal sName As String) As String
        Return If(oElement.Item(sName) Is Nothing, "", oElement.Item(sName).InnerText)
    End Function

    ReadOnly Property Collection As References Implements Reference.Collection : ReadOnly Property ContainingProject As Project Implements Reference.ContainingProject : ReadOnly Property DTE As DTE Implements Reference.DTE
    ReadOnly Property Name As String Implements Reference.Name : ReadOnly Property Identity As String Implements Reference.Identity : ReadOnly Property [Type] As prjReferenceType Implements Reference.[Type]
    ReadOnly Property Path As String Implements Reference.Path : ReadOnly Property Version As String Implements Reference.Version : ReadOnly Property MajorVersion As Integer Implements Reference.MajorVersion
    ReadOnly Property MinorVersion As Integer Implements Reference.MinorVersion : ReadOnly Property BuildNumber As Integer Implements Reference.BuildNumber : ReadOnly Property RevisionNumber As Integer Implements Reference.RevisionNumber
    Sub Remove() Implements Reference.Remove
        Throw NotImplemented() : End Sub : ReadOnly Property Unused1 As String Implements Reference.Description, Reference.Culture, Reference.ExtenderCATID, Reference.PublicKeyToken
    ''' <summary>
    ''' SourceProject stays Nothing even for a ProjectReference, where Visual Studio gives the
    ''' referenced project. CopyLocal is False unless set, whatever the project file's item says.
    ''' </summary>
    ReadOnly Property StrongName As Boolean Implements Reference.StrongName : ReadOnly Property SourceProject As Project Implements Reference.SourceProject : Property CopyLocal As Boolean Implements Reference.CopyLocal
    ReadOnly Property Extender(ExtenderName As String) As Object Implements Reference.Extender
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property ExtenderNames As Object Implements Reference.ExtenderNames
End Class
