' Stand-in for Autodesk Inventor's API: the application, its add-in interface, user interface,
' commands, transactions and translators. It is a plain host for running the add-in, not Inventor.

Public Interface ApplicationAddInServer
    Sub Activate(AddInSiteObject As ApplicationAddInSite, FirstTime As Boolean)
    Sub Deactivate()
    Sub ExecuteCommand(CommandID As Integer)
    ReadOnly Property Automation As Object
End Interface

Public Class ApplicationAddInSite
    Public Sub New(application As Application)
        Me.Application = application
    End Sub

    Public ReadOnly Property Application As Application
End Class

Public Class Application
    Public Sub New()
        Documents = New Documents()
    End Sub

    ''' <summary>The release reported; Major 30 is Inventor 2026. A host may report another.</summary>
    Public ReadOnly Property SoftwareVersion As New SoftwareVersion With {.Major = 30}
    Public ReadOnly Property UserInterfaceManager As New UserInterfaceManager
    Public ReadOnly Property CommandManager As New CommandManager
    Public ReadOnly Property TransientObjects As New TransientObjects
    Public ReadOnly Property TransactionManager As New TransactionManager
    Public ReadOnly Property ApplicationAddIns As New ApplicationAddIns
    Public ReadOnly Property Documents As Documents

    ''' <summary>The document activated last that is still open; Nothing when none is.</summary>
    Public ReadOnly Property ActiveDocument As Document
        Get
            Return Documents.ActiveDocument
        End Get
    End Property
End Class

Public Class SoftwareVersion
    Public Property Major As Integer
End Class

''' <summary>A placement; the stand-in keeps no geometry, so it only travels from one occurrence to another.</summary>
Public Class Matrix
End Class

' --- User interface: the one ribbon panel the add-in uses ---

Public Class UserInterfaceManager
    ''' <summary>
    ''' Only the Assembly ribbon is here, with one tab and one panel, so looking up any other
    ''' ribbon, tab or panel throws KeyNotFoundException; Inventor also has Part, Drawing and other
    ''' ribbons.
    ''' </summary>
    Public ReadOnly Property Ribbons As New Dictionary(Of String, Ribbon) From {{"Assembly", New Ribbon("id_TabAssemble", "id_PanelA_AssembleManage")}}
End Class

Public Class Ribbon
    Public Sub New(tabId As String, panelId As String)
        RibbonTabs.Add(tabId, New RibbonTab(panelId))
    End Sub

    Public ReadOnly Property RibbonTabs As New Dictionary(Of String, RibbonTab)
End Class

Public Class RibbonTab
    Public Sub New(panelId As String)
        RibbonPanels.Add(panelId, New RibbonPanel())
    End Sub

    Public ReadOnly Property RibbonPanels As New Dictionary(Of String, RibbonPanel)
End Class

Public Class RibbonPanel
    Public ReadOnly Property CommandControls As New CommandControls
End Class

Public Class CommandControls
    Inherits List(Of CommandControl)

    Public Function AddButton(ButtonDefinition As ButtonDefinition, Optional UseLargeIcon As Boolean = False, Optional ShowText As Boolean = True) As CommandControl
        Dim control As New CommandControl(ButtonDefinition, UseLargeIcon, ShowText)
        Add(control)
        Return control
    End Function
End Class

Public Class CommandControl
    Public Sub New(definition As ButtonDefinition, useLargeIcon As Boolean, showText As Boolean)
        ControlDefinition = definition
        Me.UseLargeIcon = useLargeIcon
        Me.ShowText = showText
    End Sub

    Public ReadOnly Property ControlDefinition As ButtonDefinition
    Public ReadOnly Property UseLargeIcon As Boolean
    Public ReadOnly Property ShowText As Boolean
End Class

Public Class CommandManager
    Public ReadOnly Property ControlDefinitions As New ControlDefinitions
End Class

Public Class ControlDefinitions
    Private ReadOnly _definitions As New Dictionary(Of String, ButtonDefinition)

    ''' <summary>Throws when the internal name is taken, as each command has one definition.</summary>
    Public Function AddButtonDefinition(DisplayName As String, InternalName As String, Classification As CommandTypesEnum,
                                        Optional ClientId As Object = Nothing, Optional DescriptionText As String = "",
                                        Optional ToolTipText As String = "") As ButtonDefinition
        ' Classification is ignored in this stub, where Inventor uses it to set the command's
        ' type.
        Dim definition As New ButtonDefinition(DisplayName, InternalName, CStr(ClientId), DescriptionText, ToolTipText)
        _definitions.Add(InternalName, definition)
        Return definition
    End Function
End Class

Public Class ButtonDefinition
    Public Event OnExecute(Context As NameValueMap)

    Public Sub New(displayName As String, internalName As String, clientId As String, descriptionText As String, toolTipText As String)
        Me.DisplayName = displayName
        Me.InternalName = internalName
        Me.ClientId = clientId
        Me.DescriptionText = descriptionText
        Me.ToolTipText = toolTipText
    End Sub

    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property InternalName As String
    Public ReadOnly Property ClientId As String
    Public ReadOnly Property DescriptionText As String
    Public ReadOnly Property ToolTipText As String

    ''' <summary>Runs the command, as a click on its control does.</summary>
    Public Sub Execute()
        RaiseEvent OnExecute(New NameValueMap)
    End Sub
End Class

' --- Transactions: Abort puts back the occurrences and constraints the document had at the start ---

Public Class TransactionManager
    Public Function StartTransaction(Document As _Document, DisplayName As String) As Transaction
        Return New Transaction(DirectCast(Document, Document), DisplayName)
    End Function
End Class

Public Class Transaction
    Private ReadOnly _definition As AssemblyComponentDefinition
    Private ReadOnly _occurrences As List(Of ComponentOccurrence)
    Private ReadOnly _constraints As List(Of AssemblyConstraint)

    Public Sub New(document As Document, displayName As String)
        Me.DisplayName = displayName
        _definition = TryCast(document.ComponentDefinition, AssemblyComponentDefinition)
        If _definition IsNot Nothing Then
            _occurrences = _definition.Occurrences.Items.ToList()
            _constraints = _definition.Constraints.Items.ToList()
        End If
    End Sub

    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property Ended As Boolean

    Public Sub [End]()
        ' Only marks the transaction ended, with no undo step recorded; in Inventor, End commits
        ' the changes as one undoable step.
        _Ended = True
    End Sub

    Public Sub Abort()
        ' Only the assembly's occurrence and constraint lists go back, and a document of another
        ' kind gets nothing back; Inventor's Abort undoes every change made in the transaction,
        ' such as a changed Suppressed flag.
        If _definition IsNot Nothing Then
            Restore(_definition.Occurrences.Items, _occurrences)
            Restore(_definition.Constraints.Items, _constraints)
        End If
        _Ended = True
    End Sub

    Private Shared Sub Restore(Of T)(items As List(Of T), saved As List(Of T))
        items.Clear()
        items.AddRange(saved)
    End Sub
End Class

' --- Translation: the DXF translator writes a plain file standing for the flat pattern ---

Public Class TransientObjects
    Public Function CreateTranslationContext() As TranslationContext
        Return New TranslationContext
    End Function

    Public Function CreateNameValueMap() As NameValueMap
        Return New NameValueMap
    End Function

    Public Function CreateDataMedium() As DataMedium
        Return New DataMedium
    End Function
End Class

Public Class TranslationContext
    Public Property Type As IOMechanismEnum
End Class

Public Class DataMedium
    Public Property FileName As String
End Class

Public Class NameValueMap
    Private ReadOnly _values As New Dictionary(Of String, Object)

    Public Property Value(Name As String) As Object
        Get
            Return _values(Name)
        End Get
        Set(value As Object)
            _values(Name) = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _values.Count
        End Get
    End Property
End Class

Public Class ApplicationAddIns
    Private ReadOnly _addIns As New Dictionary(Of String, TranslatorAddIn)(StringComparer.OrdinalIgnoreCase) From {
        {"{C24E3AC4-122E-11D5-8E91-0010B541CD80}", New TranslatorAddIn("DXF")}}

    ''' <summary>Throws when no add-in has that id.</summary>
    Public Function ItemById(ClientId As String) As TranslatorAddIn
        ' Only the one id listed above resolves here; Inventor's collection holds every installed
        ' add-in.
        Return _addIns(ClientId)
    End Function
End Class

Public Class TranslatorAddIn
    Private ReadOnly _format As String

    Public Sub New(format As String)
        _format = format
    End Sub

    ''' <summary>A flat pattern has options, the ini file among them.</summary>
    Public Function HasSaveCopyAsOptions(SourceObject As Object, Context As TranslationContext, Options As NameValueMap) As Boolean
        ' Options is left as it came here; Inventor's translators fill it with their default
        ' options.
        Return TypeOf SourceObject Is FlatPattern
    End Function

    Public Sub SaveCopyAs(SourceObject As Object, Context As TranslationContext, Options As NameValueMap, TargetData As DataMedium)
        Dim flat As FlatPattern = DirectCast(SourceObject, FlatPattern)
        Dim ini As String = If(Options.Count > 0, " with " & CStr(Options.Value("Export_Acad_IniFile")), "")
        ' Writes one line of text naming the source document, not the drawing data that Inventor's
        ' DXF translator writes.
        PlainFile.Write(TargetData.FileName, _format & " of the flat pattern of " & flat.Document.FullFileName & ini)
    End Sub
End Class

''' <summary>The stand-in's plain files: paths as Inventor on Windows reports them, with backslashes, and back; the
''' files written for exports; the attributes of the files documents load from.</summary>
Friend Module PlainFile
    Friend Function Reported(path As String) As String
        Return path.Replace(IO.Path.DirectorySeparatorChar, "\"c)
    End Function

    Friend Function Local(path As String) As String
        Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>Writes the plain text that stands for an exported file.</summary>
    Friend Sub Write(path As String, text As String)
        IO.File.WriteAllText(Local(path), text & Environment.NewLine)
    End Sub

    Friend Function Attr(xml As XElement, name As String, [default] As String) As String
        Dim found As XAttribute = xml.Attribute(name)
        Return If(found Is Nothing, [default], found.Value)
    End Function

    Friend Function Flag(xml As XElement, name As String, Optional [default] As Boolean = False) As Boolean
        Return CBool(Attr(xml, name, [default].ToString()))
    End Function
End Module
