' Stand-in for Autodesk Inventor's API: component definitions and occurrences. An assembly file
' lists its occurrences, e.g. <occurrence Name="Rail:1" File="Rail.ipt" DegreesOfFreedom="3 3"
' Grounded="True" Visible="False" Suppressed="True" Flexible="True" IsPatternElement="True"
' IsSubstituteOccurrence="True" Selected="True" />; a file that is absent gives an unresolved one.

Public Class ComponentDefinition
    Friend Sub New(document As Document, xml As XElement)
        Me.Document = document
        Occurrences = New ComponentOccurrences(Me)
        ModelStates = New ObjectsEnumerator(Of ModelState)(document.ModelStateNames.Select(Function(n) New ModelState(document, n)).ToList())
        BOMStructure = CType([Enum].Parse(GetType(BOMStructureEnum), PlainFile.Attr(xml, "BOMStructure", "kNormalBOMStructure")), BOMStructureEnum)
        IsModelStateFactory = PlainFile.Flag(xml, "IsModelStateFactory")
        IsModelStateMember = PlainFile.Flag(xml, "IsModelStateMember")
    End Sub

    Public ReadOnly Property Document As Document
    ''' <summary>A part's is empty.</summary>
    Public ReadOnly Property Occurrences As ComponentOccurrences
    Public ReadOnly Property ModelStates As ObjectsEnumerator(Of ModelState)
    Public ReadOnly Property BOMStructure As BOMStructureEnum
    Public ReadOnly Property IsModelStateFactory As Boolean
    Public ReadOnly Property IsModelStateMember As Boolean
End Class

Public Class AssemblyComponentDefinition
    Inherits ComponentDefinition

    Friend Sub New(document As Document, xml As XElement)
        MyBase.New(document, xml)
        Constraints = New AssemblyConstraints(Me)
        IsiAssemblyFactory = PlainFile.Flag(xml, "IsiAssemblyFactory")
        IsiAssemblyMember = PlainFile.Flag(xml, "IsiAssemblyMember")
    End Sub

    Public ReadOnly Property Constraints As AssemblyConstraints
    Public ReadOnly Property IsiAssemblyFactory As Boolean
    Public ReadOnly Property IsiAssemblyMember As Boolean
End Class

''' <summary>A part's: it has no iAssembly members, as an assembly's has no iPart or content ones.</summary>
Public Class PartComponentDefinition
    Inherits ComponentDefinition

    Friend Sub New(document As Document, xml As XElement)
        MyBase.New(document, xml)
        IsiPartFactory = PlainFile.Flag(xml, "IsiPartFactory")
        IsiPartMember = PlainFile.Flag(xml, "IsiPartMember")
        IsContentMember = PlainFile.Flag(xml, "IsContentMember")
    End Sub

    Public ReadOnly Property IsiPartFactory As Boolean
    Public ReadOnly Property IsiPartMember As Boolean
    Public ReadOnly Property IsContentMember As Boolean
End Class

Public Class SheetMetalComponentDefinition
    Inherits PartComponentDefinition

    ''' <summary>FlatPattern="True" in the part's file gives it a flat pattern.</summary>
    Friend Sub New(document As Document, xml As XElement)
        MyBase.New(document, xml)
        If PlainFile.Flag(xml, "FlatPattern") Then FlatPattern = New FlatPattern(document)
    End Sub

    Public ReadOnly Property FlatPattern As FlatPattern
End Class

Public Class FlatPattern
    Public Sub New(document As Document)
        Me.Document = document
    End Sub

    Public ReadOnly Property Document As Document
End Class

Public Class ModelState
    Private ReadOnly _document As Document

    Public Sub New(document As Document, name As String)
        _document = document
        Me.Name = name
    End Sub

    Public ReadOnly Property Name As String

    Public Sub Activate()
        _document.ModelStateName = Name
    End Sub
End Class

Public Class ComponentOccurrences
    Inherits ObjectsEnumerator(Of ComponentOccurrence)

    Private ReadOnly _definition As ComponentDefinition

    Public Sub New(definition As ComponentDefinition)
        MyBase.New(New List(Of ComponentOccurrence))
        _definition = definition
    End Sub

    ''' <summary>Places a new occurrence of the file, named after it with the next free number.</summary>
    Public Function Add(FullDocumentName As String, Position As Matrix) As ComponentOccurrence
        Dim baseName As String = IO.Path.GetFileNameWithoutExtension(PlainFile.Local(FullDocumentName))
        Dim number As Integer = 1
        While Items.Any(Function(o) o.Name = baseName & ":" & number)
            number += 1
        End While
        Dim placed As New ComponentOccurrence(_definition, New XElement("occurrence", New XAttribute("Name", baseName & ":" & number), New XAttribute("File", FullDocumentName))) With {
            .Transformation = Position}
        Items.Add(placed)
        Return placed
    End Function
End Class

Public Class ReferencedDocumentDescriptor
    Public Sub New(missing As Boolean, suppressed As Boolean)
        ReferenceMissing = missing
        ReferenceSuppressed = suppressed
    End Sub

    Public ReadOnly Property ReferenceMissing As Boolean
    Public Property ReferenceSuppressed As Boolean
End Class

''' <summary>
''' An occurrence in its assembly, or, below an occurrence of a subassembly, a proxy of one: the
''' proxy shares the state of the occurrence it stands for and knows its ParentOccurrence.
''' </summary>
Public Class ComponentOccurrence
    Private ReadOnly _native As ComponentOccurrence
    Private ReadOnly _owner As ComponentDefinition
    Private ReadOnly _fileName As String
    Private ReadOnly _document As Document
    Private ReadOnly _descriptor As ReferencedDocumentDescriptor
    Private ReadOnly _translationFreedom As Integer
    Private ReadOnly _rotationFreedom As Integer
    Private ReadOnly _proxies As New Dictionary(Of ComponentOccurrence, ComponentOccurrence)
    Private _grounded, _visible, _flexible As Boolean
    Private _activeModelState, _activePositionalRepresentation As String
    Private _transformation As New Matrix

    ''' <summary>Reads one occurrence of an assembly file; its File is relative to the assembly.</summary>
    Friend Sub New(owner As ComponentDefinition, xml As XElement)
        _owner = owner
        Name = PlainFile.Attr(xml, "Name", "")
        _fileName = IO.Path.Combine(IO.Path.GetDirectoryName(PlainFile.Local(owner.Document.FullFileName)), PlainFile.Local(PlainFile.Attr(xml, "File", "")))
        _document = owner.Document.Documents.Load(_fileName)
        _descriptor = New ReferencedDocumentDescriptor(_document Is Nothing, PlainFile.Flag(xml, "Suppressed"))
        Dim freedom As String() = PlainFile.Attr(xml, "DegreesOfFreedom", "3 3").Split(" "c)
        _translationFreedom = CInt(freedom(0))
        _rotationFreedom = CInt(freedom(1))
        _grounded = PlainFile.Flag(xml, "Grounded")
        _visible = PlainFile.Flag(xml, "Visible", True)
        _flexible = PlainFile.Flag(xml, "Flexible")
        IsPatternElement = PlainFile.Flag(xml, "IsPatternElement")
        IsSubstituteOccurrence = PlainFile.Flag(xml, "IsSubstituteOccurrence")
        _activeModelState = If(_document?.ModelStateName, "")
        _activePositionalRepresentation = PlainFile.Attr(xml, "ActivePositionalRepresentation", "[Primary]")
    End Sub

    Private Sub New(native As ComponentOccurrence, parent As ComponentOccurrence)
        _native = native
        ParentOccurrence = parent
        Name = native.Name
        IsPatternElement = native.IsPatternElement
        IsSubstituteOccurrence = native.IsSubstituteOccurrence
    End Sub

    Private ReadOnly Property Native As ComponentOccurrence
        Get
            Return If(_native, Me)
        End Get
    End Property

    Public ReadOnly Property Name As String
    Public ReadOnly Property ParentOccurrence As ComponentOccurrence
    Public ReadOnly Property IsPatternElement As Boolean
    Public ReadOnly Property IsSubstituteOccurrence As Boolean

    Public ReadOnly Property ReferencedDocumentDescriptor As ReferencedDocumentDescriptor
        Get
            Return Native._descriptor
        End Get
    End Property

    ''' <summary>Nothing for an unresolved occurrence.</summary>
    Public ReadOnly Property Definition As ComponentDefinition
        Get
            Return Native._document?.ComponentDefinition
        End Get
    End Property

    Public ReadOnly Property DefinitionDocumentType As DocumentTypeEnum
        Get
            Return If(Native._fileName.EndsWith(".iam", StringComparison.OrdinalIgnoreCase), DocumentTypeEnum.kAssemblyDocumentObject, DocumentTypeEnum.kPartDocumentObject)
        End Get
    End Property

    Public Property Grounded As Boolean
        Get
            Return Native._grounded
        End Get
        Set(value As Boolean)
            Native._grounded = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return Native._visible
        End Get
        Set(value As Boolean)
            Native._visible = value
        End Set
    End Property

    Public Property Flexible As Boolean
        Get
            Return Native._flexible
        End Get
        Set(value As Boolean)
            Native._flexible = value
        End Set
    End Property

    Public Property ActiveModelState As String
        Get
            Return Native._activeModelState
        End Get
        Set(value As String)
            Native._activeModelState = value
        End Set
    End Property

    Public Property ActivePositionalRepresentation As String
        Get
            Return Native._activePositionalRepresentation
        End Get
        Set(value As String)
            Native._activePositionalRepresentation = value
        End Set
    End Property

    Public Property Transformation As Matrix
        Get
            Return Native._transformation
        End Get
        Set(value As Matrix)
            Native._transformation = value
        End Set
    End Property

    ''' <summary>A grounded occurrence has no freedom left.</summary>
    Public Sub GetDegreesOfFreedom(ByRef TranslationDegreesCount As Integer, ByRef TranslationDOFVectors As Object,
                                   ByRef RotationDegreesCount As Integer, ByRef RotationDOFVectors As Object, ByRef DOFCenter As Object)
        TranslationDegreesCount = If(Grounded, 0, Native._translationFreedom)
        RotationDegreesCount = If(Grounded, 0, Native._rotationFreedom)
    End Sub

    ''' <summary>The occurrences of a subassembly's definition, as proxies below this occurrence.</summary>
    Public ReadOnly Property SubOccurrences As ObjectsEnumerator(Of ComponentOccurrence)
        Get
            Return New ObjectsEnumerator(Of ComponentOccurrence)(
                Function() If(Definition?.Occurrences, Enumerable.Empty(Of ComponentOccurrence)()).Select(AddressOf ProxyFor).ToList())
        End Get
    End Property

    Private Function ProxyFor(native As ComponentOccurrence) As ComponentOccurrence
        If Not _proxies.ContainsKey(native) Then _proxies(native) = New ComponentOccurrence(native, Me)
        Return _proxies(native)
    End Function

    ''' <summary>The constraints of its assembly that hold this occurrence.</summary>
    Public ReadOnly Property Constraints As ObjectsEnumerator(Of AssemblyConstraint)
        Get
            Return New ObjectsEnumerator(Of AssemblyConstraint)(Native.AssemblyConstraints().ToList())
        End Get
    End Property

    Private Function AssemblyConstraints() As IEnumerable(Of AssemblyConstraint)
        Dim all As AssemblyConstraints = TryCast(_owner, AssemblyComponentDefinition)?.Constraints
        Return all.Items.Where(Function(c) c.AffectedOccurrenceOne Is Me OrElse c.AffectedOccurrenceTwo Is Me)
    End Function

    ''' <summary>Removes the occurrence, and its constraints, from its assembly.</summary>
    Public Sub Delete2(Optional SaveUnsavedChildren As Boolean = False)
        Dim constraints As List(Of AssemblyConstraint) = Native.AssemblyConstraints().ToList()
        DirectCast(Native._owner, AssemblyComponentDefinition).Constraints.Items.RemoveAll(AddressOf constraints.Contains)
        Native._owner.Occurrences.Items.Remove(Native)
        Native._owner.Document.SelectSet.Items.Remove(Native)
    End Sub

    Public Sub Unsuppress()
        ReferencedDocumentDescriptor.ReferenceSuppressed = False
    End Sub

    ''' <summary>
    ''' A face of this occurrence's document gives its proxy through this occurrence; a proxy
    ''' through an occurrence below this one stands as it is. A proxy through this occurrence is
    ''' already in the context of the assembly above it, and is refused.
    ''' </summary>
    Public Sub CreateGeometryProxy(Geometry As Object, ByRef Result As Object)
        Dim proxy As FaceProxy = TryCast(Geometry, FaceProxy)
        If proxy Is Nothing Then
            Result = New FaceProxy(DirectCast(Geometry, Face), Me)
        ElseIf proxy.ContainingOccurrence IsNot Me AndAlso proxy.ContainingOccurrence.Path().Contains(Me) Then
            Result = proxy
        Else
            Throw New ArgumentException("The geometry is not in the context of " & Name)
        End If
    End Sub

    ''' <summary>This occurrence and its parents, innermost first.</summary>
    Friend Function Path() As List(Of ComponentOccurrence)
        Dim chain As New List(Of ComponentOccurrence)
        Dim occurrence As ComponentOccurrence = Me
        While occurrence IsNot Nothing
            chain.Add(occurrence)
            occurrence = occurrence.ParentOccurrence
        End While
        Return chain
    End Function
End Class
