' Stand-in for Autodesk Inventor's API: documents, loaded from plain XML files named like
' Inventor's (.iam assembly, .ipt part, .idw and .dwg drawing). Each attribute of a file's root
' is named after the member it gives, e.g. <document BOMStructure="kPurchasedBOMStructure"
' IsOpenExpress="True" ModelStates="[Primary];Light" DeferUpdates="True" />.

''' <summary>Every document is one; a transaction is started on it.</summary>
Public Interface _Document
End Interface

''' <summary>The open documents in the order they were activated: the last one is active.</summary>
Public Class Documents
    Inherits ObjectsEnumerator(Of Document)

    Private ReadOnly _loaded As New Dictionary(Of String, Document)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        MyBase.New(New List(Of Document))
    End Sub

    ''' <summary>Opens a document, loading it unless it is loaded already, and makes a visible one active.</summary>
    Public Function Open(FullDocumentName As String, Optional OpenVisible As Boolean = True) As Document
        Dim doc As Document = Load(FullDocumentName)
        If doc Is Nothing Then Throw New IO.FileNotFoundException("File not found", FullDocumentName)
        If OpenVisible AndAlso Not Items.Contains(doc) Then Items.Add(doc)
        Return doc
    End Function

    ''' <summary>The loaded document of that file, loading it first; Nothing when the file is absent.</summary>
    Friend Function Load(fileName As String) As Document
        Dim fullName As String = PlainFile.Reported(IO.Path.GetFullPath(PlainFile.Local(fileName)))
        Dim doc As Document = Nothing
        If Not _loaded.TryGetValue(fullName, doc) AndAlso IO.File.Exists(PlainFile.Local(fullName)) Then
            doc = Document.Read(Me, fullName)
            _loaded(fullName) = doc
        End If
        Return doc
    End Function

    Friend ReadOnly Property ActiveDocument As Document
        Get
            Return Items.LastOrDefault()
        End Get
    End Property

    Friend Sub Activate(doc As Document)
        Items.Remove(doc)
        Items.Add(doc)
    End Sub

    ''' <summary>A closed document stays loaded while an open one references it.</summary>
    Friend Sub Close(doc As Document)
        Items.Remove(doc)
        If Not Items.Any(Function(d) d.AllReferencedDocuments.Contains(doc)) Then _loaded.Remove(doc.FullFileName)
    End Sub
End Class

Public Class Document
    Implements _Document

    Private ReadOnly _documents As Documents
    Private ReadOnly _faces As New Dictionary(Of String, Face)
    Private ReadOnly _fullFileName As String

    Protected Sub New(documents As Documents, fullFileName As String, type As DocumentTypeEnum, xml As XElement)
        _documents = documents
        _fullFileName = fullFileName
        DocumentType = type
        DisplayName = IO.Path.GetFileName(PlainFile.Local(fullFileName))
        SubType = PlainFile.Attr(xml, "SubType", "")
        IsOpenExpress = PlainFile.Flag(xml, "IsOpenExpress")
        IsInventorDWG = PlainFile.Flag(xml, "IsInventorDWG")
        FlatPatternSettings = New FlatPatternSettings With {.DeferUpdate = PlainFile.Flag(xml, "DeferUpdate")}
        DrawingSettings = New DrawingSettings With {.DeferUpdates = PlainFile.Flag(xml, "DeferUpdates")}
        ModelStateNames = PlainFile.Attr(xml, "ModelStates", "[Primary]").Split(";"c)
        ModelStateName = PlainFile.Attr(xml, "ModelStateName", ModelStateNames(0))
        For Each p As XElement In xml.Elements("property")
            PropertySets.Item(PlainFile.Attr(p, "Set", "")).ItemByPropId(CInt(PlainFile.Attr(p, "Id", ""))).Value = PlainFile.Attr(p, "Value", "")
        Next
    End Sub

    Friend Shared Function Read(documents As Documents, fullFileName As String) As Document
        Dim xml As XElement = XElement.Load(PlainFile.Local(fullFileName))
        Select Case IO.Path.GetExtension(fullFileName).ToLowerInvariant()
            Case ".iam"
                Return New AssemblyDocument(documents, fullFileName, xml)
            Case ".ipt"
                Return New PartDocument(documents, fullFileName, xml)
            Case Else
                Return New DrawingDocument(documents, fullFileName, xml)
        End Select
    End Function

    Friend ReadOnly Property Documents As Documents
        Get
            Return _documents
        End Get
    End Property

    Friend ReadOnly Property ModelStateNames As String()

    Public ReadOnly Property DocumentType As DocumentTypeEnum
    Public Property DisplayName As String
    Public ReadOnly Property SubType As String
    Public ReadOnly Property IsOpenExpress As Boolean
    Public ReadOnly Property IsInventorDWG As Boolean
    Public ReadOnly Property FlatPatternSettings As FlatPatternSettings
    Public ReadOnly Property DrawingSettings As DrawingSettings
    Public ReadOnly Property PropertySets As New PropertySets
    Public ReadOnly Property SelectSet As New SelectSet
    ''' <summary>Read late-bound, as on Inventor's Document: each kind has members of its own.</summary>
    Public Property ComponentDefinition As Object
    ''' <summary>The active model state; ModelState.Activate changes it.</summary>
    Public Property ModelStateName As String
    ''' <summary>Set by Update2: the drawing shows the current model.</summary>
    Public ReadOnly Property Updated As Boolean

    Public ReadOnly Property FullFileName As String
        Get
            Return _fullFileName
        End Get
    End Property

    Public ReadOnly Property FullDocumentName As String
        Get
            Return _fullFileName
        End Get
    End Property

    ''' <summary>Every resolved document below this one, at any depth, each once.</summary>
    Public ReadOnly Property AllReferencedDocuments As DocumentsEnumerator
        Get
            Dim found As New List(Of Document)
            For Each occurrence As ComponentOccurrence In Occurrences()
                Dim doc As Document = occurrence.Definition?.Document
                If doc IsNot Nothing AndAlso Not found.Contains(doc) Then
                    found.Add(doc)
                    found.AddRange(doc.AllReferencedDocuments.Where(Function(d) Not found.Contains(d)).ToList())
                End If
            Next
            Return New DocumentsEnumerator(found)
        End Get
    End Property

    ''' <summary>True when an occurrence at any depth refers to a file that is absent.</summary>
    Public ReadOnly Property HasReferencesMissing As Boolean
        Get
            Return Occurrences().Any(Function(o) o.ReferencedDocumentDescriptor.ReferenceMissing OrElse o.Definition.Document.HasReferencesMissing)
        End Get
    End Property

    Private Function Occurrences() As IEnumerable(Of ComponentOccurrence)
        Return If(TryCast(ComponentDefinition, ComponentDefinition)?.Occurrences, Enumerable.Empty(Of ComponentOccurrence)())
    End Function

    ''' <summary>A face of this document, by name; the same name gives the same face.</summary>
    Friend Function Face(name As String) As Face
        If Not _faces.ContainsKey(name) Then _faces(name) = New Face(Me, name)
        Return _faces(name)
    End Function

    Public Sub Activate()
        _documents.Activate(Me)
    End Sub

    ''' <summary>The stand-in never writes a document back, so closing saves nothing either way.</summary>
    Public Sub Close(Optional SkipSave As Boolean = False)
        _documents.Close(Me)
    End Sub

    ''' <summary>Writes a plain file standing for a copy of the document in the format of the name's
    ''' extension; the stand-in makes copies only.</summary>
    Public Sub SaveAs(FileName As String, SaveCopyAs As Boolean)
        Dim format As String = IO.Path.GetExtension(PlainFile.Local(FileName)).TrimStart("."c).ToUpperInvariant()
        PlainFile.Write(FileName, format & " of " & FullFileName & If(Updated, ", updated", ""))
    End Sub

    Public Sub Update2(Optional AcceptErrorsAndContinue As Boolean = False)
        _Updated = True
    End Sub
End Class

Public Class AssemblyDocument
    Inherits Document

    Friend Sub New(documents As Documents, fullFileName As String, xml As XElement)
        MyBase.New(documents, fullFileName, DocumentTypeEnum.kAssemblyDocumentObject, xml)
        Dim definition As New AssemblyComponentDefinition(Me, xml)
        ComponentDefinition = definition
        For Each occurrence As XElement In xml.Elements("occurrence")
            Dim placed As New ComponentOccurrence(definition, occurrence)
            definition.Occurrences.Items.Add(placed)
            If PlainFile.Flag(occurrence, "Selected") Then SelectSet.Select(placed)
        Next
        For Each constraint As XElement In xml.Elements("constraint")
            definition.Constraints.Read(constraint)
        Next
    End Sub
End Class

Public Class PartDocument
    Inherits Document

    ''' <summary>A part whose file names FlatPattern is sheet metal.</summary>
    Friend Sub New(documents As Documents, fullFileName As String, xml As XElement)
        MyBase.New(documents, fullFileName, DocumentTypeEnum.kPartDocumentObject, xml)
        ComponentDefinition = If(xml.Attribute("FlatPattern") Is Nothing, New PartComponentDefinition(Me, xml), New SheetMetalComponentDefinition(Me, xml))
    End Sub
End Class

Public Class DrawingDocument
    Inherits Document

    Friend Sub New(documents As Documents, fullFileName As String, xml As XElement)
        MyBase.New(documents, fullFileName, DocumentTypeEnum.kDrawingDocumentObject, xml)
    End Sub
End Class

Public Class FlatPatternSettings
    Public Property DeferUpdate As Boolean
End Class

Public Class DrawingSettings
    Public Property DeferUpdates As Boolean
End Class

''' <summary>A document's property sets by GUID; like Inventor's standard sets, each one is there, with empty values until set.</summary>
Public Class PropertySets
    Private ReadOnly _sets As New Dictionary(Of String, PropertySet)(StringComparer.OrdinalIgnoreCase)

    Public Function Item(Index As String) As PropertySet
        If Not _sets.ContainsKey(Index) Then _sets(Index) = New PropertySet
        Return _sets(Index)
    End Function
End Class

Public Class PropertySet
    Private ReadOnly _properties As New Dictionary(Of Integer, [Property])

    Public Function ItemByPropId(PropId As Integer) As [Property]
        If Not _properties.ContainsKey(PropId) Then _properties(PropId) = New [Property] With {.Value = ""}
        Return _properties(PropId)
    End Function
End Class

Public Class [Property]
    Public Property Value As Object
End Class

Public Class SelectSet
    Inherits ObjectsEnumerator(Of Object)

    Public Sub New()
        MyBase.New(New List(Of Object))
    End Sub

    Public Sub [Select](Entity As Object)
        Items.Add(Entity)
    End Sub

    Public Sub Clear()
        Items.Clear()
    End Sub
End Class

''' <summary>
''' A 1-based collection. For Each reads it live, by position, as Inventor's do: when the item just
''' read is deleted inside the loop, the next one moves into its place and the loop goes past it.
''' </summary>
Public Class ObjectsEnumerator(Of T)
    Implements IEnumerable(Of T)

    Private ReadOnly _items As Func(Of List(Of T))

    Public Sub New(items As List(Of T))
        Me.New(Function() items)
    End Sub

    ''' <summary>A view whose items are made anew at each read.</summary>
    Friend Sub New(items As Func(Of List(Of T)))
        _items = items
    End Sub

    Friend ReadOnly Property Items As List(Of T)
        Get
            Return _items()
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As T
        Get
            Return Items(Index - 1)
        End Get
    End Property

    Public Iterator Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Dim position As Integer = 1
        While position <= Count
            Yield Item(position)
            position += 1
        End While
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

Public Class DocumentsEnumerator
    Inherits ObjectsEnumerator(Of Document)

    Public Sub New(items As List(Of Document))
        MyBase.New(items)
    End Sub
End Class
