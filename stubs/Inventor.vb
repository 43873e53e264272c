' Stand-in for Autodesk Inventor's API, the CAD program that loads the add-in and can't be had
' here: only the members the add-in calls, holding what the host holds and keeping what the add-in
' adds. Drawings are read from text files (see Documents.Open); a part's file is its thumbnail.
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace Inventor
Public Enum InterfaceStyleEnum
    kRibbonInterface
    kClassicInterface
End Enum
Public Enum CommandTypesEnum
    kQueryOnlyCmdType
End Enum
Public Enum EventTimingEnum
    kBefore
    kAfter
End Enum
Public Enum HandlingCodeEnum
    kEventNotHandled
End Enum

Public Interface ApplicationAddInServer
    Sub Activate(addInSiteObject As ApplicationAddInSite, firstTime As Boolean)
    Sub Deactivate()
    ReadOnly Property Automation As Object
    Sub ExecuteCommand(commandID As Integer)
End Interface

Public Class ApplicationAddInSite
    Public Application As Application
End Class

Public Class NameValueMap
End Class

''' <summary>A 1-based collection, as Inventor's are; Item takes an index or a name and throws
''' for one it doesn't hold.</summary>
Public Class NamedItems(Of T)
    Public ReadOnly Names As New List(Of String)
    Public ReadOnly Values As New List(Of T)
    Public ReadOnly Property Count As Integer
        Get
            Return Values.Count
        End Get
    End Property
    Public Function Item(index As Object) As T
        If TypeOf index Is String Then index = Names.IndexOf(index) + 1
        Return Values(index - 1)
    End Function
    Public Function Add(name As String, value As T) As T
        Names.Add(name)
        Values.Add(value)
        Return value
    End Function
End Class

Public Class Application
    Public ReadOnly ApplicationEvents As New ApplicationEvents
    Public ReadOnly UserInterfaceManager As New UserInterfaceManager
    Public ReadOnly CommandManager As New CommandManager
    Public ReadOnly Documents As New Documents
    Public ActiveEditDocument As Document

    Public Sub New(style As InterfaceStyleEnum)
        UserInterfaceManager.InterfaceStyle = style
        UserInterfaceManager.Ribbons.Add("Drawing", New Ribbon).RibbonTabs.Add("id_TabTools", New RibbonTab)
        UserInterfaceManager.CommandBars.Add("DLxDrawingAnnotationPanelCmdBar", New CommandBar)
    End Sub
End Class

Public Class ApplicationEvents
    Public Event OnNewEditObject(EditObject As Object, BeforeOrAfter As EventTimingEnum,
                                 Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    ''' <summary>Plays the host when the user starts editing another object.</summary>
    Public Sub FireOnNewEditObject(editObject As Object)
        RaiseEvent OnNewEditObject(editObject, EventTimingEnum.kBefore, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
        RaiseEvent OnNewEditObject(editObject, EventTimingEnum.kAfter, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
    End Sub
End Class

Public Class UserInterfaceManager
    Public InterfaceStyle As InterfaceStyleEnum
    Public ReadOnly Ribbons As New NamedItems(Of Ribbon)
    Public ReadOnly CommandBars As New NamedItems(Of CommandBar)
End Class

Public Class Ribbon
    Public ReadOnly RibbonTabs As New NamedItems(Of RibbonTab)
End Class

Public Class RibbonTab
    Public ReadOnly RibbonPanels As New RibbonPanels
End Class

''' <summary>Panels are kept under their display name.</summary>
Public Class RibbonPanels
    Inherits NamedItems(Of RibbonPanel)
    Public Overloads Function Add(displayName As String, internalName As String, clientId As String) As RibbonPanel
        Return Add(displayName, New RibbonPanel)
    End Function
End Class

Public Class RibbonPanel
    Public ReadOnly CommandControls As New CommandControls
End Class

Public Class CommandBar
    Public ReadOnly Controls As New CommandControls
End Class

Public Class CommandControls
    Public ReadOnly Buttons As New List(Of ButtonDefinition)
    Public Sub AddButton(button As ButtonDefinition, Optional useLargeIcon As Boolean = False)
        Buttons.Add(button)
    End Sub
End Class

Public Class CommandManager
    Public ReadOnly ControlDefinitions As New ControlDefinitions
End Class

''' <summary>Button definitions are kept under their internal name.</summary>
Public Class ControlDefinitions
    Inherits NamedItems(Of ButtonDefinition)
    Public Function AddButtonDefinition(displayName As String, internalName As String, classification As CommandTypesEnum, clientId As String,
            description As String, toolTip As String, standardIcon As stdole.IPictureDisp, largeIcon As stdole.IPictureDisp) As ButtonDefinition
        Return Add(internalName, New ButtonDefinition With {.DisplayName = displayName, .StandardIcon = standardIcon, .LargeIcon = largeIcon})
    End Function
End Class

Public Class ButtonDefinition
    Public DisplayName As String
    Public StandardIcon, LargeIcon As stdole.IPictureDisp
    Public Enabled As Boolean = True
    Public Event OnExecute(Context As NameValueMap)

    ''' <summary>Plays a click on the button; a disabled button ignores it.</summary>
    Public Sub Execute()
        If Enabled Then RaiseEvent OnExecute(New NameValueMap)
    End Sub
End Class

Public Class Documents
    ''' <summary>
    ''' A .txt file is a drawing: its first line the parts list's column titles, separated by ';',
    ''' each further line a row, its cell values and then the file of the part or assembly it refers
    ''' to, relative to the drawing's folder. An empty one has no parts list. Any other file is a
    ''' part or assembly, whose thumbnail is the picture the file holds.
    ''' </summary>
    Public Function Open(fullFileName As String, Optional openVisible As Boolean = True) As Document
        If IO.Path.GetExtension(fullFileName).ToLower <> ".txt" Then Return New Document With {.Thumbnail = New Picture(Image.FromFile(fullFileName))}
        Dim drawing As New DrawingDocument
        Dim lines() As String = IO.File.ReadAllLines(fullFileName)
        If lines.Length = 0 Then Return drawing
        Dim list As PartsList = drawing.ActiveSheet.PartsLists.Add("", New PartsList)
        For Each title As String In lines(0).Split(";"c)
            list.PartsListColumns.Add(title, New PartsListColumn With {.Title = title})
        Next
        For Each line As String In lines.Skip(1)
            Dim fields() As String = line.Split(";"c)
            Dim row As PartsListRow = list.PartsListRows.Add("", New PartsListRow)
            For Each value As String In fields.Take(fields.Length - 1)
                row.Add(value, New PartsListCell With {.Value = value})
            Next
            Dim partFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(fullFileName), fields.Last)
            row.ReferencedFiles.Add(partFile, New FileDescriptor With {.FullFileName = partFile})
        Next
        Return drawing
    End Function
End Class

Public Class Document
    Public Thumbnail As stdole.IPictureDisp
End Class

Public Class DrawingDocument
    Inherits Document
    Public ReadOnly ActiveSheet As New Sheet
End Class

Public Class Sheet
    Public ReadOnly PartsLists As New NamedItems(Of PartsList)
End Class

Public Class PartsList
    Public ReadOnly PartsListColumns As New NamedItems(Of PartsListColumn)
    Public ReadOnly PartsListRows As New NamedItems(Of PartsListRow)
End Class

Public Class PartsListColumn
    Public Title As String
End Class

''' <summary>A row's cells, in column order.</summary>
Public Class PartsListRow
    Inherits NamedItems(Of PartsListCell)
    Public ReadOnly ReferencedFiles As New NamedItems(Of FileDescriptor)
End Class

Public Class PartsListCell
    Public Value As String
End Class

Public Class FileDescriptor
    Public FullFileName As String
End Class
End Namespace
