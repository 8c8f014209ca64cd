' Stand-in for Visual Studio's VB code model (EnvDTE): each .vb file's namespaces, classes, modules, structures,
' interfaces, enums, procedures and properties, parsed from its text with their names and first and last lines.
' Members the add-in never calls throw NotImplementedException or are plain properties left empty.
Imports System.Text.RegularExpressions
Imports EnvDTE
Imports EnvDTE.vsCMElement

''' <summary>A file's text and code model (for a file that is no .vb file, only its text).</summary>
Public Class clsFileCodeModel
    Implements FileCodeModel
    Private Const DECLARATION_PATTERN As String = "^(?:<.*?>\s*)*(?:(?:Public|Private|Friend|Protected|Shared|Shadows|Overloads|Overrides|Overridable|NotOverridable|MustInherit|NotInheritable|Partial|ReadOnly|WriteOnly|Default|Static|Async|Iterator|(MustOverride))\s+)*(Namespace|Class|Module|Structure|Interface|Enum|Sub|Function|Property)\s+\[?(\w[\w.]*)"
    Private Const END_PATTERN As String = "^End\s+(Namespace|Class|Module|Structure|Interface|Enum|Sub|Function|Property)\b"
    Private Shared ReadOnly m_aKeywords() As String = {"namespace", "class", "module", "structure", "interface", "enum", "sub", "function", "property"}
    Private Shared ReadOnly m_aKinds() As vsCMElement = {vsCMElementNamespace, vsCMElementClass, vsCMElementModule, vsCMElementStruct, vsCMElementInterface, vsCMElementEnum, vsCMElementFunction, vsCMElementFunction, vsCMElementProperty}
    Friend m_sPath As String
    Friend m_aLines() As String
    Private m_colElements As New List(Of CodeElement)

    Friend Sub New(ByVal oProjectItem As ProjectItem, ByVal sPath As String)
        m_sPath = sPath : Parent = oProjectItem : CodeElements = New clsCodeElements()
        ' Reads the saved file from disk, so the model misses edits not yet saved; Visual Studio's
        ' code model follows the open editor buffer.
        m_aLines = IO.File.ReadAllText(sPath).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
        If oProjectItem IsNot Nothing Then DTE = oProjectItem.DTE
        ' A file that is no .vb file still gets a model here, with an empty CodeElements; Visual
        ' Studio gives such a project item no FileCodeModel at all.
        If sPath.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) Then Parse(If(oProjectItem Is Nothing, "", CStr(oProjectItem.ContainingProject.Properties.Item("RootNamespace").Value)))
    End Sub

    ReadOnly Property Parent As ProjectItem Implements FileCodeModel.Parent : ReadOnly Property DTE As DTE Implements FileCodeModel.DTE : ReadOnly Property CodeElements As CodeElements Implements FileCodeModel.CodeElements

    Function CodeElementFromPoint(ByVal Point As TextPoint, ByVal Scope As vsCMElement) As CodeElement Implements FileCodeModel.CodeElementFromPoint
        ' Returns Nothing when no element of that kind holds the line, where Visual Studio's
        ' CodeElementFromPoint throws a COMException.
        Return FindElement(Point.Line, Scope)
    End Function

    ''' <summary>The innermost element of the kind holding the line (a module counts as a class), or Nothing.</summary>
    Friend Function FindElement(ByVal lngLine As Integer, ByVal lngScope As vsCMElement) As CodeElement
        Dim oFound As CodeElement = Nothing
        For Each oElement As CodeElement In m_colElements
            If (oElement.Kind = lngScope OrElse (lngScope = vsCMElementClass AndAlso oElement.Kind = vsCMElementModule)) AndAlso oElement.StartPoint.Line <= lngLine AndAlso oElement.EndPoint.Line >= lngLine Then
                If oFound Is Nothing OrElse oElement.StartPoint.Line > oFound.StartPoint.Line Then oFound = oElement
            End If
        Next
        Return oFound
    End Function

    ''' <summary>One element for each declaration and its End line. A property without a Get/Set block and an interface's
    ''' member take one line; Declare, Delegate and MustOverride lines, which have no End, make none.</summary>
    Private Sub Parse(ByVal sRootNamespace As String)
        ' Only namespaces, classes, modules, structures, interfaces, enums, Subs, Functions and
        ' properties become elements. Fields, events, Delegate and Declare lines, MustOverride
        ' members, Imports and enum members never appear, unlike Visual Studio's model, which
        ' lists them too.
        Dim colOpen As New Stack(Of Object())     ' {keyword, name, full name, first line, members} of each open block
        For lngLine As Integer = 1 To m_aLines.Length
            Dim sText As String = m_aLines(lngLine - 1).Trim()
            Dim oDeclaration As Match = Regex.Match(sText, DECLARATION_PATTERN, RegexOptions.IgnoreCase)
            If Regex.IsMatch(sText, END_PATTERN, RegexOptions.IgnoreCase) AndAlso colOpen.Count > 0 Then
                AddElement(colOpen, colOpen.Pop(), lngLine)
            ElseIf oDeclaration.Success AndAlso Not oDeclaration.Groups(1).Success Then
                Dim sKeyword As String = LCase(oDeclaration.Groups(2).Value)
                Dim sPrefix As String = If(colOpen.Count > 0, CStr(colOpen.Peek()(2)) & ".", If(sRootNamespace = "", "", sRootNamespace & "."))
                Dim aOpen() As Object = {sKeyword, oDeclaration.Groups(3).Value, sPrefix & oDeclaration.Groups(3).Value, lngLine, New clsCodeElements()}
                Dim bInInterface As Boolean = colOpen.Count > 0 AndAlso CStr(colOpen.Peek()(0)) = "interface" AndAlso Array.IndexOf(m_aKeywords, sKeyword) >= 6
                If bInInterface OrElse (sKeyword = "property" AndAlso Not HasAccessors(lngLine)) Then AddElement(colOpen, aOpen, lngLine) Else colOpen.Push(aOpen)
            End If
        Next
    End Sub

    ''' <summary>Whether the Property declared on the line has a Get or Set block.</summary>
    Private Function HasAccessors(ByVal lngLine As Integer) As Boolean
        Do While lngLine < m_aLines.Length AndAlso (m_aLines(lngLine - 1).TrimEnd().EndsWith(" _") OrElse m_aLines(lngLine).Trim() = "" OrElse m_aLines(lngLine).Trim().StartsWith("'"))
            lngLine += 1
        Loop
        Return lngLine < m_aLines.Length AndAlso Regex.IsMatch(m_aLines(lngLine).Trim(), "^(?:(?:Public|Private|Friend|Protected)\s+)*(?:Get|Set)\b", RegexOptions.IgnoreCase)
    End Function

    Private Sub AddElement(ByVal colOpen As Stack(Of Object()), ByVal aOpen() As Object, ByVal lngLastLine As Integer)
        Dim lngKind As vsCMElement = m_aKinds(Array.IndexOf(m_aKeywords, aOpen(0)))
        Dim sName As String = CStr(aOpen(1)), sFullName As String = CStr(aOpen(2))
        Dim oStart As New clsEditPoint(Me, CInt(aOpen(3)), 1)
        Dim oEnd As New clsEditPoint(Me, lngLastLine, m_aLines(lngLastLine - 1).Length + 1)
        Dim oMembers As clsCodeElements = CType(aOpen(4), clsCodeElements)
        Dim oElement As CodeElement
        Select Case lngKind
            Case vsCMElementNamespace : oElement = New clsCodeNamespace(Parent, sName, sFullName, lngKind, oStart, oEnd, oMembers)
            Case vsCMElementClass, vsCMElementModule : oElement = New clsCodeClass(Parent, sName, sFullName, lngKind, oStart, oEnd, oMembers)
            Case vsCMElementFunction : oElement = New clsCodeFunction(Parent, sName, sFullName, lngKind, oStart, oEnd, oMembers)
            Case vsCMElementProperty : oElement = New clsCodeProperty(Parent, sName, sFullName, lngKind, oStart, oEnd, oMembers)
            Case Else : oElement = New clsCodeType(Parent, sName, sFullName, lngKind, oStart, oEnd, oMembers)
        End Select
        m_colElements.Add(oElement)
        CType(If(colOpen.Count > 0, colOpen.Peek()(4), CodeElements), clsCodeElements).Add(oElement)
    End Sub
    ''' <summary>
    ''' Each Add method and Remove throws instead of editing the file as Visual Studio's code model
    ''' does.
    ''' </summary>
    Function AddNamespace(Name As String, Optional Position As Object = Nothing) As CodeNamespace Implements FileCodeModel.AddNamespace
        Throw NotImplemented() : End Function
    Function AddClass(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional ImplementedInterfaces As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeClass Implements FileCodeModel.AddClass
        Throw NotImplemented() : End Function
    Function AddInterface(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeInterface Implements FileCodeModel.AddInterface
        Throw NotImplemented() : End Function
    Function AddFunction(Name As String, Kind As vsCMFunction, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeFunction Implements FileCodeModel.AddFunction
        Throw NotImplemented() : End Function
    Function AddVariable(Name As String, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeVariable Implements FileCodeModel.AddVariable
        Throw NotImplemented() : End Function
    Function AddAttribute(Name As String, Value As String, Optional Position As Object = Nothing) As CodeAttribute Implements FileCodeModel.AddAttribute
        Throw NotImplemented() : End Function
    Function AddStruct(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional ImplementedInterfaces As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeStruct Implements FileCodeModel.AddStruct
        Throw NotImplemented() : End Function
    Function AddEnum(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeEnum Implements FileCodeModel.AddEnum
        Throw NotImplemented() : End Function
    Function AddDelegate(Name As String, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeDelegate Implements FileCodeModel.AddDelegate
        Throw NotImplemented() : End Function
    Sub Remove(Element As Object) Implements FileCodeModel.Remove
        ' Language is never set and reads Nothing; Visual Studio returns the VB language constant.
        Throw NotImplemented() : End Sub : ReadOnly Property Language As String Implements FileCodeModel.Language
End Class

Public Class clsCodeElements
    Implements CodeElements
    Private m_colElements As New List(Of CodeElement)

    Friend Sub Add(ByVal oElement As CodeElement)
        m_colElements.Add(oElement)
    End Sub

    ReadOnly Property Count As Integer Implements CodeElements.Count
        Get
            Return m_colElements.Count
        End Get
    End Property

    Function Item(ByVal index As Object) As CodeElement Implements CodeElements.Item
        Return ItemOf(m_colElements, index)
    End Function

    Function GetEnumerator() As IEnumerator Implements CodeElements.GetEnumerator, IEnumerable.GetEnumerator
        Return m_colElements.GetEnumerator()
    End Function
    Sub Reserved1(Element As Object) Implements CodeElements.Reserved1
        Throw NotImplemented() : End Sub
    Function CreateUniqueID(Prefix As String, ByRef NewName As String) As Boolean Implements CodeElements.CreateUniqueID
        ' DTE and Parent are never set and read Nothing, where Visual Studio returns the host and
        ' the owning object.
        Throw NotImplemented() : End Function : ReadOnly Property DTE As DTE Implements CodeElements.DTE : ReadOnly Property Parent As Object Implements CodeElements.Parent
End Class

Public Class clsCodeNamespace
    Implements CodeElement, CodeNamespace

    Friend Sub New(ByVal oProjectItem As ProjectItem, ByVal sName As String, ByVal sFullName As String, ByVal lngKind As vsCMElement, ByVal oStart As TextPoint, ByVal oEnd As TextPoint, ByVal oMembers As CodeElements)
        ProjectItem = oProjectItem : Name = sName : FullName = sFullName : Kind = lngKind : StartPoint = oStart : EndPoint = oEnd : Members = oMembers
    End Sub

    ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeNamespace.ProjectItem : Property Name As String Implements CodeElement.Name, CodeNamespace.Name : ReadOnly Property FullName As String Implements CodeElement.FullName, CodeNamespace.FullName
    ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeNamespace.Kind : ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeNamespace.StartPoint : ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeNamespace.EndPoint
    ReadOnly Property Members As CodeElements Implements CodeNamespace.Members, CodeElement.Children, CodeNamespace.Children : ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeNamespace.IsCodeType
    ''' <summary>
    ''' GetStartPoint and GetEndPoint throw for every part, here and in each element class below.
    ''' Only the StartPoint and EndPoint properties give positions, and StartPoint is always column
    ''' 1 of the declaration line.
    ''' </summary>
    Function Unused1(Optional Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeNamespace.GetStartPoint, CodeElement.GetEndPoint, CodeNamespace.GetEndPoint
        ' DTE and Collection are never set and read Nothing, where Visual Studio returns the host
        ' and the collection holding the element.
        Throw NotImplemented() : End Function : ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeNamespace.DTE : ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeNamespace.Collection
    ''' <summary>
    ''' InfoLocation is never set, so it reads the enum's zero value rather than
    ''' vsCMInfoLocationProject.
    ''' </summary>
    ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeNamespace.InfoLocation
    ReadOnly Property Unused2 As String Implements CodeElement.Language, CodeNamespace.Language, CodeElement.ExtenderCATID, CodeNamespace.ExtenderCATID
    ''' <summary>
    ''' ExtenderNames and Parent share this one property, which is never set, so a namespace reports
    ''' no parent.
    ''' </summary>
    ReadOnly Property Unused3 As Object Implements CodeElement.ExtenderNames, CodeNamespace.ExtenderNames, CodeNamespace.Parent
    ReadOnly Property Extender(ExtenderName As String) As Object Implements CodeElement.Extender, CodeNamespace.Extender
        Get
            Throw NotImplemented() : End Get : End Property
    Function AddNamespace(Name As String, Optional Position As Object = Nothing) As CodeNamespace Implements CodeNamespace.AddNamespace
        Throw NotImplemented() : End Function
    Function AddClass(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional ImplementedInterfaces As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeClass Implements CodeNamespace.AddClass
        Throw NotImplemented() : End Function
    Function AddInterface(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeInterface Implements CodeNamespace.AddInterface
        Throw NotImplemented() : End Function
    Function AddStruct(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional ImplementedInterfaces As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeStruct Implements CodeNamespace.AddStruct
        Throw NotImplemented() : End Function
    Function AddEnum(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeEnum Implements CodeNamespace.AddEnum
        Throw NotImplemented() : End Function
    Function AddDelegate(Name As String, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeDelegate Implements CodeNamespace.AddDelegate
        Throw NotImplemented() : End Function
    Sub Remove(Element As Object) Implements CodeNamespace.Remove
        ' DocComment and Comment share one backing value, so setting one changes the other.
        ' Neither is read from or written to the file.
        Throw NotImplemented() : End Sub : Property Unused4 As String Implements CodeNamespace.DocComment, CodeNamespace.Comment
End Class

''' <summary>A Class or a Module (Kind tells which).</summary>
Public Class clsCodeClass
    Implements CodeElement, CodeType, CodeClass

    Friend Sub New(ByVal oProjectItem As ProjectItem, ByVal sName As String, ByVal sFullName As String, ByVal lngKind As vsCMElement, ByVal oStart As TextPoint, ByVal oEnd As TextPoint, ByVal oMembers As CodeElements)
        ProjectItem = oProjectItem : Name = sName : FullName = sFullName : Kind = lngKind : StartPoint = oStart : EndPoint = oEnd : Members = oMembers : IsCodeType = True
    End Sub

    ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeType.ProjectItem, CodeClass.ProjectItem : Property Name As String Implements CodeElement.Name, CodeType.Name, CodeClass.Name : ReadOnly Property FullName As String Implements CodeElement.FullName, CodeType.FullName, CodeClass.FullName
    ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeType.Kind, CodeClass.Kind : ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeType.StartPoint, CodeClass.StartPoint : ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeType.EndPoint, CodeClass.EndPoint
    ReadOnly Property Members As CodeElements Implements CodeType.Members, CodeClass.Members, CodeElement.Children, CodeType.Children, CodeClass.Children : ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeType.IsCodeType, CodeClass.IsCodeType
    Function Unused1(Optional Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeType.GetStartPoint, CodeClass.GetStartPoint, CodeElement.GetEndPoint, CodeType.GetEndPoint, CodeClass.GetEndPoint
        Throw NotImplemented() : End Function : ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeType.DTE, CodeClass.DTE
    ''' <summary>
    ''' Bases, Attributes, DerivedTypes, ImplementedInterfaces and Collection share one property
    ''' that is never set. Each therefore reads Nothing rather than a collection.
    ''' </summary>
    ReadOnly Property Unused2 As CodeElements Implements CodeElement.Collection, CodeType.Collection, CodeClass.Collection, CodeType.Bases, CodeClass.Bases, CodeType.Attributes, CodeClass.Attributes, CodeType.DerivedTypes, CodeClass.DerivedTypes, CodeClass.ImplementedInterfaces
    ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeType.InfoLocation, CodeClass.InfoLocation
    ReadOnly Property Unused3 As String Implements CodeElement.Language, CodeType.Language, CodeClass.Language, CodeElement.ExtenderCATID, CodeType.ExtenderCATID, CodeClass.ExtenderCATID
    ReadOnly Property Unused4 As Object Implements CodeElement.ExtenderNames, CodeType.ExtenderNames, CodeClass.ExtenderNames, CodeType.Parent, CodeClass.Parent
    ReadOnly Property Extender(ExtenderName As String) As Object Implements CodeElement.Extender, CodeType.Extender, CodeClass.Extender
        Get
            Throw NotImplemented() : End Get : End Property
    Function AddBase(Base As Object, Optional Position As Object = Nothing) As CodeElement Implements CodeType.AddBase, CodeClass.AddBase
        Throw NotImplemented() : End Function
    Function AddAttribute(Name As String, Value As String, Optional Position As Object = Nothing) As CodeAttribute Implements CodeType.AddAttribute, CodeClass.AddAttribute
        Throw NotImplemented() : End Function
    Sub Unused5(Element As Object) Implements CodeType.RemoveBase, CodeClass.RemoveBase, CodeType.RemoveMember, CodeClass.RemoveMember, CodeClass.RemoveInterface
        ' Namespace is never set, and Access is not taken from the declaration's modifiers; it
        ' keeps whatever was last assigned.
        Throw NotImplemented() : End Sub : ReadOnly Property [Namespace] As CodeNamespace Implements CodeType.[Namespace], CodeClass.[Namespace] : Property Access As vsCMAccess Implements CodeType.Access, CodeClass.Access
    Property Unused6 As String Implements CodeType.DocComment, CodeClass.DocComment, CodeType.Comment, CodeClass.Comment
    ReadOnly Property IsDerivedFrom(FullName As String) As Boolean Implements CodeType.IsDerivedFrom, CodeClass.IsDerivedFrom
        Get
            Throw NotImplemented() : End Get : End Property
    Function AddImplementedInterface(Base As Object, Optional Position As Object = Nothing) As CodeInterface Implements CodeClass.AddImplementedInterface
        Throw NotImplemented() : End Function
    Function AddFunction(Name As String, Kind As vsCMFunction, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional Location As Object = Nothing) As CodeFunction Implements CodeClass.AddFunction
        Throw NotImplemented() : End Function
    Function AddVariable(Name As String, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional Location As Object = Nothing) As CodeVariable Implements CodeClass.AddVariable
        Throw NotImplemented() : End Function
    Function AddProperty(GetterName As String, PutterName As String, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional Location As Object = Nothing) As CodeProperty Implements CodeClass.AddProperty
        Throw NotImplemented() : End Function
    Function AddClass(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional ImplementedInterfaces As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeClass Implements CodeClass.AddClass
        Throw NotImplemented() : End Function
    Function AddStruct(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional ImplementedInterfaces As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeStruct Implements CodeClass.AddStruct
        Throw NotImplemented() : End Function
    Function AddEnum(Name As String, Optional Position As Object = Nothing, Optional Bases As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeEnum Implements CodeClass.AddEnum
        Throw NotImplemented() : End Function
    Function AddDelegate(Name As String, [Type] As Object, Optional Position As Object = Nothing, Optional Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeDelegate Implements CodeClass.AddDelegate
        ' IsAbstract is never set from the text, so a MustInherit class reads False. The
        ' declaration pattern matches MustInherit but keeps no group for it.
        Throw NotImplemented() : End Function : Property IsAbstract As Boolean Implements CodeClass.IsAbstract
End Class

''' <summary>A Structure, Interface or Enum (Kind tells which).</summary>
Public Class clsCodeType
    Implements CodeElement, CodeType

    Friend Sub New(ByVal oProjectItem As ProjectItem, ByVal sName As String, ByVal sFullName As String, ByVal lngKind As vsCMElement, ByVal oStart As TextPoint, ByVal oEnd As TextPoint, ByVal oMembers As CodeElements)
        ProjectItem = oProjectItem : Name = sName : FullName = sFullName : Kind = lngKind : StartPoint = oStart : EndPoint = oEnd : Members = oMembers : IsCodeType = True
    End Sub

    ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeType.ProjectItem : Property Name As String Implements CodeElement.Name, CodeType.Name : ReadOnly Property FullName As String Implements CodeElement.FullName, CodeType.FullName
    ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeType.Kind : ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeType.StartPoint : ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeType.EndPoint
    ReadOnly Property Members As CodeElements Implements CodeType.Members, CodeElement.Children, CodeType.Children : ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeType.IsCodeType
    Function Unused1(Optional Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeType.GetStartPoint, CodeElement.GetEndPoint, CodeType.GetEndPoint
        Throw NotImplemented() : End Function : ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeType.DTE
    ''' <summary>
    ''' As in clsCodeClass, Bases, Attributes, DerivedTypes and Collection read Nothing for
    ''' structures, interfaces and enums.
    ''' </summary>
    ReadOnly Property Unused2 As CodeElements Implements CodeElement.Collection, CodeType.Collection, CodeType.Bases, CodeType.Attributes, CodeType.DerivedTypes
    ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeType.InfoLocation
    ReadOnly Property Unused3 As String Implements CodeElement.Language, CodeType.Language, CodeElement.ExtenderCATID, CodeType.ExtenderCATID
    ReadOnly Property Unused4 As Object Implements CodeElement.ExtenderNames, CodeType.ExtenderNames, CodeType.Parent
    ReadOnly Property Extender(ExtenderName As String) As Object Implements CodeElement.Extender, CodeType.Extender
        Get
            Throw NotImplemented() : End Get : End Property
    Function AddBase(Base As Object, Optional Position As Object = Nothing) As CodeElement Implements CodeType.AddBase
        Throw NotImplemented() : End Function
    Function AddAttribute(Name As String, Value As String, Optional Position As Object = Nothing) As CodeAttribute Implements CodeType.AddAttribute
        Throw NotImplemented() : End Function
    Sub Unused5(Element As Object) Implements CodeType.RemoveBase, CodeType.RemoveMember
        Throw NotImplemented() : End Sub : ReadOnly Property [Namespace] As CodeNamespace Implements CodeType.[Namespace] : Property Access As vsCMAccess Implements CodeType.Access
    Property Unused6 As String Implements CodeType.DocComment, CodeType.Comment
    ReadOnly Property IsDerivedFrom(FullName As String) As Boolean Implements CodeType.IsDerivedFrom
        Get
            Throw NotImplemented() : End Get : End Property
End Class

''' <summary>A Sub or Function.</summary>
Public Class clsCodeFunction
    Implements CodeElement, CodeFunction

    Friend Sub New(ByVal oProjectItem As ProjectItem, ByVal sName As String, ByVal sFullName As String, ByVal lngKind As vsCMElement, ByVal oStart As TextPoint, ByVal oEnd As TextPoint, ByVal oChildren As CodeElements)
        ProjectItem = oProjectItem : Name = sName : FullName = sFullName : Kind = lngKind : StartPoint = oStart : EndPoint = oEnd : Children = oChildren
    End Sub

    ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeFunction.ProjectItem : Property Name As String Implements CodeElement.Name, CodeFunction.Name : ReadOnly Property FullName As String Implements CodeElement.FullName, CodeFunction.FullName
    ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeFunction.Kind : ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeFunction.StartPoint : ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeFunction.EndPoint
    ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeFunction.Children : ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeFunction.IsCodeType
    Function Unused1(Optional Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeFunction.GetStartPoint, CodeElement.GetEndPoint, CodeFunction.GetEndPoint
        Throw NotImplemented() : End Function : ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeFunction.DTE
    ReadOnly Property Unused2 As CodeElements Implements CodeElement.Collection, CodeFunction.Collection, CodeFunction.Parameters, CodeFunction.[Overloads], CodeFunction.Attributes
    ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeFunction.InfoLocation
    ReadOnly Property Unused3 As String Implements CodeElement.Language, CodeFunction.Language, CodeElement.ExtenderCATID, CodeFunction.ExtenderCATID
    ReadOnly Property Unused4 As Object Implements CodeElement.ExtenderNames, CodeFunction.ExtenderNames, CodeFunction.Parent
    ReadOnly Property Extender(ExtenderName As String) As Object Implements CodeElement.Extender, CodeFunction.Extender
        Get
            Throw NotImplemented() : End Get : End Property
    Function AddParameter(Name As String, [Type] As Object, Optional Position As Object = Nothing) As CodeParameter Implements CodeFunction.AddParameter
        Throw NotImplemented() : End Function
    Function AddAttribute(Name As String, Value As String, Optional Position As Object = Nothing) As CodeAttribute Implements CodeFunction.AddAttribute
        Throw NotImplemented() : End Function
    Sub RemoveParameter(Element As Object) Implements CodeFunction.RemoveParameter
        ' FunctionKind is never set, so a Sub and a Function are not told apart; both get Kind
        ' vsCMElementFunction from m_aKinds, as in Visual Studio.
        Throw NotImplemented() : End Sub : ReadOnly Property FunctionKind As vsCMFunction Implements CodeFunction.FunctionKind
    ReadOnly Property Prototype(Optional Flags As Integer = 0) As String Implements CodeFunction.Prototype
        Get
            ' Type is never set from the declaration, so a Function's return type reads Nothing.
            Throw NotImplemented() : End Get : End Property : Property [Type] As CodeTypeRef Implements CodeFunction.[Type] : Property Access As vsCMAccess Implements CodeFunction.Access
    ''' <summary>
    ''' IsShared, MustImplement and CanOverride share one backing value. Setting any of them sets
    ''' all three, and none reflects the declaration's modifiers.
    ''' </summary>
    ReadOnly Property IsOverloaded As Boolean Implements CodeFunction.IsOverloaded : Property Unused5 As Boolean Implements CodeFunction.IsShared, CodeFunction.MustImplement, CodeFunction.CanOverride
    Property Unused6 As String Implements CodeFunction.DocComment, CodeFunction.Comment
End Class

Public Class clsCodeProperty
    Implements CodeElement, CodeProperty

    Friend Sub New(ByVal oProjectItem As ProjectItem, ByVal sName As String, ByVal sFullName As String, ByVal lngKind As vsCMElement, ByVal oStart As TextPoint, ByVal oEnd As TextPoint, ByVal oChildren As CodeElements)
        ProjectItem = oProjectItem : Name = sName : FullName = sFullName : Kind = lngKind : StartPoint = oStart : EndPoint = oEnd : Children = oChildren
    End Sub

    ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeProperty.ProjectItem : Property Name As String Implements CodeElement.Name, CodeProperty.Name : ReadOnly Property FullName As String Implements CodeElement.FullName, CodeProperty.FullName
    ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeProperty.Kind : ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeProperty.StartPoint : ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeProperty.EndPoint
    ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeProperty.Children : ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeProperty.IsCodeType
    Function Unused1(Optional Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeProperty.GetStartPoint, CodeElement.GetEndPoint, CodeProperty.GetEndPoint
        Throw NotImplemented() : End Function : ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeProperty.DTE
    ReadOnly Property Unused2 As CodeElements Implements CodeElement.Collection, CodeProperty.Collection, CodeProperty.Attributes
    ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeProperty.InfoLocation
    ReadOnly Property Unused3 As String Implements CodeElement.Language, CodeProperty.Language, CodeElement.ExtenderCATID, CodeProperty.ExtenderCATID
    ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeProperty.ExtenderNames
    ReadOnly Property Extender(ExtenderName As String) As Object Implements CodeElement.Extender, CodeProperty.Extender
        Get
            Throw NotImplemented() : End Get : End Property
    Function AddAttribute(Name As String, Value As String, Optional Position As Object = Nothing) As CodeAttribute Implements CodeProperty.AddAttribute
        ' Parent is never set, so a property reports no containing class even when it sits inside
        ' one.
        Throw NotImplemented() : End Function : ReadOnly Property Parent As CodeClass Implements CodeProperty.Parent
    ReadOnly Property Prototype(Optional Flags As Integer = 0) As String Implements CodeProperty.Prototype
        Get
            ' Getter and Setter share one property that is never set, so both read Nothing even
            ' for a property with Get and Set blocks.
            Throw NotImplemented() : End Get : End Property : Property [Type] As CodeTypeRef Implements CodeProperty.[Type] : Property Unused4 As CodeFunction Implements CodeProperty.Getter, CodeProperty.Setter
    ''' <summary>
    ''' Access is not read from the declaration, and DocComment and Comment share one value, as in
    ''' the other element classes.
    ''' </summary>
    Property Access As vsCMAccess Implements CodeProperty.Access : Property Unused5 As String Implements CodeProperty.DocComment, CodeProperty.Comment
End Class
