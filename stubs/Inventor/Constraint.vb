' Stand-in for Autodesk Inventor's API: assembly constraints between faces. An assembly file lists
' them by occurrence path and face name, e.g. <constraint Type="Flush" EntityOne="Frame:1/Rail:1/Top"
' EntityTwo="Plate:1/Bottom" Offset="2 mm" Suppressed="True" />; Type is Mate, Flush, Angle (with
' Angle), Tangent (with InsideTangency) or Insert (with AxesOpposed and Distance).

''' <summary>A face of a document, by name.</summary>
Public Class Face
    Public Sub New(document As Document, name As String)
        Me.Document = document
        Me.Name = name
    End Sub

    Public ReadOnly Property Document As Document
    Public ReadOnly Property Name As String
End Class

''' <summary>A face as seen through an occurrence, in the context of the assembly above it.</summary>
Public Class FaceProxy
    Public Sub New(nativeObject As Face, containingOccurrence As ComponentOccurrence)
        Me.NativeObject = nativeObject
        Me.ContainingOccurrence = containingOccurrence
    End Sub

    Public ReadOnly Property NativeObject As Face
    Public ReadOnly Property ContainingOccurrence As ComponentOccurrence

    ''' <summary>The occurrence path and face name, as an assembly file writes them.</summary>
    Public Overrides Function ToString() As String
        Return String.Join("/", ContainingOccurrence.Path().Select(Function(o) o.Name).Reverse()) & "/" & NativeObject.Name
    End Function
End Class

Public Class Parameter
    Public Sub New(expression As Object)
        Me.Expression = CStr(expression)
        ' Val reads only the leading number and drops the unit, so "2 mm" gives 2 and "90 deg"
        ' gives 90; Inventor gives Value in database units, centimetres and radians, so those
        ' would be 0.2 and about 1.5708.
        Value = Val(Me.Expression)
    End Sub

    Public ReadOnly Property Expression As String
    Public ReadOnly Property Value As Double
End Class

Public MustInherit Class AssemblyConstraint
    Protected Sub New(type As ObjectTypeEnum, entityOne As Object, entityTwo As Object)
        Me.Type = type
        Me.EntityOne = entityOne
        Me.EntityTwo = entityTwo
    End Sub

    Public ReadOnly Property Type As ObjectTypeEnum
    Public Property Suppressed As Boolean
    Public ReadOnly Property EntityOne As Object
    Public ReadOnly Property EntityTwo As Object

    ''' <summary>The occurrence of this assembly that holds entity one.</summary>
    Public ReadOnly Property AffectedOccurrenceOne As ComponentOccurrence
        Get
            Return DirectCast(EntityOne, FaceProxy).ContainingOccurrence.Path().Last()
        End Get
    End Property

    Public ReadOnly Property AffectedOccurrenceTwo As ComponentOccurrence
        Get
            Return DirectCast(EntityTwo, FaceProxy).ContainingOccurrence.Path().Last()
        End Get
    End Property
End Class

Public Class MateConstraint
    Inherits AssemblyConstraint

    Public Sub New(entityOne As Object, entityTwo As Object, offset As Object, entityOneInferredType As Integer, entityTwoInferredType As Integer, solutionType As Integer)
        MyBase.New(ObjectTypeEnum.kMateConstraintObject, entityOne, entityTwo)
        Me.Offset = New Parameter(offset)
        Me.EntityOneInferredType = entityOneInferredType
        Me.EntityTwoInferredType = entityTwoInferredType
        Me.SolutionType = solutionType
    End Sub

    Public ReadOnly Property Offset As Parameter
    Public ReadOnly Property EntityOneInferredType As Integer
    Public ReadOnly Property EntityTwoInferredType As Integer
    Public ReadOnly Property SolutionType As Integer
End Class

Public Class FlushConstraint
    Inherits AssemblyConstraint

    Public Sub New(entityOne As Object, entityTwo As Object, offset As Object)
        MyBase.New(ObjectTypeEnum.kFlushConstraintObject, entityOne, entityTwo)
        Me.Offset = New Parameter(offset)
    End Sub

    Public ReadOnly Property Offset As Parameter
End Class

Public Class AngleConstraint
    Inherits AssemblyConstraint

    Public Sub New(entityOne As Object, entityTwo As Object, angle As Object, solutionType As AngleConstraintSolutionTypeEnum, referenceVectorEntity As Object)
        MyBase.New(ObjectTypeEnum.kAngleConstraintObject, entityOne, entityTwo)
        Me.Angle = New Parameter(angle)
        Me.SolutionType = solutionType
        Me.ReferenceVectorEntity = referenceVectorEntity
    End Sub

    Public ReadOnly Property Angle As Parameter
    Public ReadOnly Property SolutionType As AngleConstraintSolutionTypeEnum
    Public ReadOnly Property ReferenceVectorEntity As Object
End Class

Public Class TangentConstraint
    Inherits AssemblyConstraint

    Public Sub New(entityOne As Object, entityTwo As Object, insideTangency As Boolean, offset As Object)
        MyBase.New(ObjectTypeEnum.kTangentConstraintObject, entityOne, entityTwo)
        Me.InsideTangency = insideTangency
        Me.Offset = New Parameter(offset)
    End Sub

    Public ReadOnly Property InsideTangency As Boolean
    Public ReadOnly Property Offset As Parameter
End Class

Public Class InsertConstraint
    Inherits AssemblyConstraint

    Public Sub New(entityOne As Object, entityTwo As Object, axesOpposed As Boolean, distance As Object)
        MyBase.New(ObjectTypeEnum.kInsertConstraintObject, entityOne, entityTwo)
        Me.AxesOpposed = axesOpposed
        Me.Distance = New Parameter(distance)
    End Sub

    Public ReadOnly Property AxesOpposed As Boolean
    Public ReadOnly Property Distance As Parameter
End Class

Public Class AssemblyConstraints
    Inherits ObjectsEnumerator(Of AssemblyConstraint)

    Private ReadOnly _definition As ComponentDefinition

    Public Sub New(definition As ComponentDefinition)
        MyBase.New(New List(Of AssemblyConstraint))
        _definition = definition
    End Sub

    Public Function AddMateConstraint2(EntityOne As Object, EntityTwo As Object, Offset As Object, EntityOneInferredType As Integer,
                                       EntityTwoInferredType As Integer, SolutionType As Integer) As MateConstraint
        Return Added(New MateConstraint(EntityOne, EntityTwo, Offset, EntityOneInferredType, EntityTwoInferredType, SolutionType))
    End Function

    Public Function AddFlushConstraint(EntityOne As Object, EntityTwo As Object, Offset As Object) As FlushConstraint
        Return Added(New FlushConstraint(EntityOne, EntityTwo, Offset))
    End Function

    Public Function AddAngleConstraint(EntityOne As Object, EntityTwo As Object, Angle As Object,
                                       Optional SolutionType As AngleConstraintSolutionTypeEnum = AngleConstraintSolutionTypeEnum.kDirectedSolution,
                                       Optional ReferenceVectorEntity As Object = Nothing) As AngleConstraint
        Return Added(New AngleConstraint(EntityOne, EntityTwo, Angle, SolutionType, ReferenceVectorEntity))
    End Function

    Public Function AddTangentConstraint(EntityOne As Object, EntityTwo As Object, InsideTangency As Boolean, Optional Offset As Object = 0) As TangentConstraint
        Return Added(New TangentConstraint(EntityOne, EntityTwo, InsideTangency, Offset))
    End Function

    Public Function AddInsertConstraint(EntityOne As Object, EntityTwo As Object, AxesOpposed As Boolean, Optional Distance As Object = 0) As InsertConstraint
        Return Added(New InsertConstraint(EntityOne, EntityTwo, AxesOpposed, Distance))
    End Function

    ''' <summary>Each entity must be a face proxy through an occurrence of this assembly.</summary>
    Private Function Added(Of T As AssemblyConstraint)(constraint As T) As T
        If Not _definition.Occurrences.Items.Contains(constraint.AffectedOccurrenceOne) OrElse
           Not _definition.Occurrences.Items.Contains(constraint.AffectedOccurrenceTwo) Then
            Throw New ArgumentException("The entities are not in this assembly")
        End If
        Items.Add(constraint)
        Return constraint
    End Function

    ''' <summary>Adds a constraint an assembly file lists.</summary>
    Friend Sub Read(xml As XElement)
        Dim one As FaceProxy = Entity(PlainFile.Attr(xml, "EntityOne", ""))
        Dim two As FaceProxy = Entity(PlainFile.Attr(xml, "EntityTwo", ""))
        Dim constraint As AssemblyConstraint
        Select Case PlainFile.Attr(xml, "Type", "")
            Case "Mate"
                constraint = AddMateConstraint2(one, two, PlainFile.Attr(xml, "Offset", "0"), 0, 0, 0)
            Case "Flush"
                constraint = AddFlushConstraint(one, two, PlainFile.Attr(xml, "Offset", "0"))
            Case "Angle"
                constraint = AddAngleConstraint(one, two, PlainFile.Attr(xml, "Angle", "0 deg"))
            Case "Tangent"
                constraint = AddTangentConstraint(one, two, PlainFile.Flag(xml, "InsideTangency"), PlainFile.Attr(xml, "Offset", "0"))
            Case Else
                constraint = AddInsertConstraint(one, two, PlainFile.Flag(xml, "AxesOpposed"), PlainFile.Attr(xml, "Distance", "0"))
        End Select
        constraint.Suppressed = PlainFile.Flag(xml, "Suppressed")
    End Sub

    ''' <summary>The face at the end of a path such as "Frame:1/Rail:1/Top", through those occurrences.</summary>
    Private Function Entity(path As String) As FaceProxy
        Dim names As String() = path.Split("/"c)
        Dim occurrence As ComponentOccurrence = _definition.Occurrences.Items.First(Function(o) o.Name = names(0))
        For Each name As String In names.Skip(1).Take(names.Length - 2)
            occurrence = occurrence.SubOccurrences.First(Function(o) o.Name = name)
        Next
        Return New FaceProxy(occurrence.Definition.Document.Face(names.Last()), occurrence)
    End Function
End Class
