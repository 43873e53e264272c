Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Inventor
Namespace ThumbnailList
''' <summary>
''' This GUID is the CLSID under which Register writes the add-in keys, and also the client ID of
''' the button and panel; changing it needs re-registration.
''' </summary>
<GuidAttribute("5878c8fe-e577-4ec8-9abe-8ef711fb072c"), _
ProgIdAttribute("ThumbnailList.StandardAddInServer")> _
Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

    Private m_ClientID As String
    Private WithEvents m_createListButton As ButtonDefinition
    Private WithEvents m_appEvents As ApplicationEvents

    ''' <summary>
    ''' Keeps the latest ListCreation referenced after the click handler returns.
    ''' </summary>
    Private m_ListCreation As ListCreation
    '
    'Description: This method is called by Inventor when it loads the addin.
    '             The AddInSiteObject provides access to the Inventor Application object
    '             The FirstTime flag indicates if the addin is loaded for the first time.

    Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) _
        Implements Inventor.ApplicationAddInServer.Activate

        'Save Inventor Application object
        g_inventorApplication = addInSiteObject.Application
        ' Assigning the WithEvents field hooks OnNewEditObject, which drives the button's enabled
        ' state.
        m_appEvents = g_inventorApplication.ApplicationEvents

        ' Same braced GUID string used by Register, so the button and panel belong to this add-in.
        m_ClientID = AddInGuid(Me.GetType)

        'Initialize Inventor icons
        Dim largeIcon As stdole.IPictureDisp
        Dim largeIconHeight As Integer
        Dim smallIcon As stdole.IPictureDisp

        Dim userInterfaceMgr As UserInterfaceManager = g_inventorApplication.UserInterfaceManager
        ' Ribbon large icons are 32 pixels, classic toolbar large icons 24.
        If userInterfaceMgr.InterfaceStyle = Inventor.InterfaceStyleEnum.kRibbonInterface Then
            largeIconHeight = 32
        Else
            largeIconHeight = 24
        End If

        ' The icon resource is scaled to the requested size and converted to the COM picture type
        ' Inventor takes.
        smallIcon = Microsoft.VisualBasic.Compatibility.VB6.Support.IconToIPicture(New System.Drawing.Icon(My.Resources.ThumbnailList, 16, 16))
        largeIcon = Microsoft.VisualBasic.Compatibility.VB6.Support.IconToIPicture(New System.Drawing.Icon(My.Resources.ThumbnailList, largeIconHeight, largeIconHeight))

        'Add command button
        m_createListButton = _
            g_inventorApplication.CommandManager.ControlDefinitions.AddButtonDefinition( _
                "Thumbnail Parts List", _
                "gartalinListWithThumbnails", _
                CommandTypesEnum.kQueryOnlyCmdType, _
                m_ClientID, _
                "Create parts list in Word with a thumbnail image for each row", _
                "Create parts list with thumbnail.", smallIcon, largeIcon)

        'Add To Inventor interface if first time run.
        If firstTime = True Then
            ' Controls are placed only on first load; the button definition itself is created on
            ' every activation.
            If g_inventorApplication.UserInterfaceManager.InterfaceStyle = InterfaceStyleEnum.kRibbonInterface Then
                CreateOrUpdateRibbon()
            Else
                CreateOrUpdateClassic()
            End If
        End If
    End Sub

    '
    '
    'Description: This method is called by Inventor when the addin is unloaded.
    '             At the time this method is called, the addin is responsible 
    '             for releasing all references to the Inventor Application object
    Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate
        ' Clearing the WithEvents fields unhooks the button-click and application-event handlers.
        m_createListButton = Nothing
        m_appEvents = Nothing

        'Release Inventor Application object
        Runtime.InteropServices.Marshal.ReleaseComObject(g_inventorApplication)
        ' Cleared so nothing uses the released application object afterwards.
        g_inventorApplication = Nothing

        ' Forces finalization and collection so leftover COM wrappers are freed before the add-in
        ' unloads.
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()
    End Sub

    '
    'Description: This property is provided to allow the AddIn to expose an API 
    'of its own.
    'Normally, nothing is returned
    Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
        Get
            ' This add-in exposes no automation API.
            Return Nothing
        End Get
    End Property

    'Notes:  Not used in this example
    Public Sub ExecuteCommand(ByVal commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand

        'Note:this method is now obsolete, you should use the 
        'ControlDefinition functionality for implementing commands.

    End Sub

    Private Sub CreateOrUpdateRibbon()
        ' Now create the button panel for a RibbonTab in the drawing document.
        Dim userInterfaceMgr As UserInterfaceManager = g_inventorApplication.UserInterfaceManager
        ' Item throws if the named ribbon or tab is absent, which aborts Activate.
        Dim drawingRibbon As Ribbon = userInterfaceMgr.Ribbons.Item("Drawing")
        Dim mainTab As RibbonTab = drawingRibbon.RibbonTabs.Item("id_TabTools")
        Dim mainPanel As RibbonPanel = mainTab.RibbonPanels.Add("Report", "gartalinDrawingReportTab", m_ClientID)

        ' True shows the large icon.
        mainPanel.CommandControls.AddButton(m_createListButton, True)
    End Sub

    Private Sub CreateOrUpdateClassic()

        ' Classic interface here.
        Dim userInterfaceMgr As UserInterfaceManager = g_inventorApplication.UserInterfaceManager
        ' Toolbar used only when the classic interface is active.
        Dim annotationBar As CommandBar = userInterfaceMgr.CommandBars.Item("DLxDrawingAnnotationPanelCmdBar")
        annotationBar.Controls.AddButton(m_createListButton)
    End Sub

    Private Sub m_createListButton_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_createListButton.OnExecute
        'Note: this will be called each time the user clicks on the button that
        'corresponds to this ButtonDefinition.
        'Context will vary depending on where the button is clicked.  It can provide 
        'additional information about what was selected at the time the button
        'was clicked.  It is an associative array, so information can be obtained 
        'using the Context.Item(index) method call.  The index can either be an
        'integer index or a string index depending on the type information passed
        'when the Context was created.

        m_ListCreation = New ListCreation(g_inventorApplication.ActiveEditDocument, m_createListButton)
    End Sub

    Private Sub m_appEvents_OnNewEditObject(ByVal EditObject As Object, _
                                            ByVal BeforeOrAfter As Inventor.EventTimingEnum, _
                                            ByVal Context As Inventor.NameValueMap, _
                                            ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles m_appEvents.OnNewEditObject
        ' The event fires both before and after the change; only the after notification reflects
        ' the object now being edited.
        If BeforeOrAfter = EventTimingEnum.kAfter Then
            'Determine if the command button needs to be enabled or disabled based on what kind
            'of object is now being edited.

            'Assume the button will be disabled
            m_createListButton.Enabled = False

            'If a sheet is being edited, allow the command to be enabled
            If TypeOf (EditObject) Is Sheet Then
                m_createListButton.Enabled = True
            End If
        End If

    End Sub

#Region "ComRegisterFunctions"
    ' This function is hidden from Inventor because it is decorated with the attribute
    ' ComRegisterFunctionAttribute. 
    ' This function is executed during regsvr32.exe, when the AddIn is registered
    ' to Windows
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub Register(ByVal t As Type)

        Dim clientID As String
        Dim clsRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim regTopKey As Microsoft.Win32.RegistryKey = Nothing
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing

        ' On any failure the keys opened so far are still closed in Finally.
        Try
            'In order for Inventor to find the AddIn, a key needs to be added 
            'to the registry containing specific information that Inventor 
            'looks for when loading the AddIn.
            clientID = AddInGuid(t)

            ' Create a new registry key for the AddIn under its CLSID.
            regTopKey = clsRoot.CreateSubKey("CLSID\" _
                                                & clientID)

            'The default value of this key is set to the "friendly name" for 
            'your AddIn
            regTopKey.SetValue(Nothing, "Parts List with Thumbnail")

            'Create Implemented Categories Sub key
            regKey = regTopKey.CreateSubKey("Implemented Categories\" _
                                            & "{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}")
            ' Closed here because regKey is reassigned next, and Finally closes only the last key
            ' it holds.
            regKey.Close()

            'Create Settings Sub key
            regKey = regTopKey.CreateSubKey("Settings")

            'For Add-ins with Standard User Interface
            regKey.SetValue("AddInType", "Standard")

            ' Stored as a string, like the other setting values.
            regKey.SetValue("LoadOnStartUp", "1")
            regKey.SetValue("SupportedSoftwareVersionGreaterThan", "13..")

            'Set the value of the version key to 0 - not used by Inventor - but 
            'use it to indicate the version of your AddIn
            regKey.SetValue("Version", 0)
            ' Closed before regKey is reused for the Description key.
            regKey.Close()

            'Set information key about addin
            regKey = regTopKey.CreateSubKey("Description")
            regKey.SetValue(Nothing, _
                            "Generates a parts list in Word that has the " _
                            & "thumbnail image of the part or assembly in the first " _
                            & "column of the table.")
        Catch ex As System.Exception
            ' A registration failure is asserted and rethrown, so the caller sees it.
            System.Diagnostics.Trace.Assert(False)
            Throw
        Finally
            ' Close and release object handles.
            If regKey IsNot Nothing Then
                regKey.Close()
            End If
            If regTopKey IsNot Nothing Then
                regTopKey.Close()
            End If
            If clsRoot IsNot Nothing Then
                clsRoot.Close()
            End If
        End Try
    End Sub

    ' This function is hidden from Inventor because it is decorated with the attribute
    ' ComUnregisterFunctionAttribute. 
    ' This function is executed during regsvr32.exe, when the AddIn is 
    ' unregistered from Windows
    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub Unregister(ByVal t As Type)
        Dim clientID As String
        Dim clsRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            ' Open the registry key for writing.
            clientID = AddInGuid(t)

            ' OpenSubKey returns Nothing when the CLSID key is absent; the next call then throws
            ' and the bare Catch ends unregistration silently.
            regKey = clsRoot.OpenSubKey("CLSID\" & clientID, True)

            'Set information key about addin 
            regKey.SetValue(Nothing, "")

            ' False: a missing subkey is passed over, so the deletions after it still run.
            regKey.DeleteSubKeyTree("Implemented Categories\" _
                                    + "{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}", False)

            regKey.DeleteSubKeyTree("Settings", False)

            'Remove information key about addin
            regKey.DeleteSubKeyTree("Description", False)
        Catch
            ' no error function provided
        Finally
            ' Close and release object handles.
            If regKey IsNot Nothing Then
                regKey.Close()
            End If
            If clsRoot IsNot Nothing Then
                clsRoot.Close()
            End If

        End Try
    End Sub

    ' Used by Register and Unregister functions
    Public Shared ReadOnly Property AddInGuid(ByVal t As Type) As String
        Get
            Dim guid As String = ""

            Try
                Dim customAttributes() As Object = t.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
                ' Indexing throws if the type has no GuidAttribute, and the exception still
                ' propagates after Finally runs.
                Dim attribute As System.Runtime.InteropServices.GuidAttribute = CType(customAttributes(0), System.Runtime.InteropServices.GuidAttribute)
                ' Wraps the GUID in braces, e.g. "5878c8fe-e577-4ec8-9abe-8ef711fb072c" becomes
                ' "{5878c8fe-e577-4ec8-9abe-8ef711fb072c}", the form used both as client ID and as
                ' the CLSID key name.
                guid = "{" & attribute.Value & "}"
            Finally
                ' Assigned in Finally so the property yields whatever guid holds when the Try
                ' block exits.
                AddInGuid = guid
            End Try
        End Get
    End Property

#End Region

End Class
End Namespace
