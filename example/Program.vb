Imports Inventor
Imports ThumbnailList.ThumbnailList

''' <summary>
''' Plays Inventor's part on the stand-ins: `Example DRAWING [classic]` loads the add-in, edits the
''' drawing's sheet and clicks the button; `Example register` and `Example unregister` do what
''' regasm does on Windows.
''' </summary>
Module Program
    ''' <summary>
    ''' Expects at least one argument: the first is either a command word or the drawing's path, and
    ''' with none, args(0) throws.
    ''' </summary>
    Sub Main(args As String())
        Dim addInType As Type = GetType(StandardAddInServer)
        If args(0) = "register" Then
            StandardAddInServer.Register(addInType)
            Console.WriteLine("Registered the add-in under CLSID\" & StandardAddInServer.AddInGuid(addInType))
            Return
        ElseIf args(0) = "unregister" Then
            StandardAddInServer.Unregister(addInType)
            Console.WriteLine("Unregistered the add-in")
            Return
        End If

        Dim app As New Inventor.Application(If(args.Length > 1 AndAlso args(1) = "classic", InterfaceStyleEnum.kClassicInterface, InterfaceStyleEnum.kRibbonInterface))
        ' Documents.Open resolves each part file against the drawing's folder, so a full path
        ' makes those part paths absolute too.
        Dim drawing As DrawingDocument = app.Documents.Open(IO.Path.GetFullPath(args(0)))
        app.ActiveEditDocument = drawing
        Dim addIn As ApplicationAddInServer = New StandardAddInServer
        ' Passing True for firstTime is what the tests show makes the add-in place its button.
        ' With False, the button is only defined.
        addIn.Activate(New ApplicationAddInSite With {.Application = app}, True)

        ' Looked up by internal name. NamedItems.Item throws if the add-in defined no such button.
        Dim button As ButtonDefinition = app.CommandManager.ControlDefinitions.Item("gartalinListWithThumbnails")
        Dim ui As UserInterfaceManager = app.UserInterfaceManager
        ' Walks every ribbon, tab and panel and prints each place holding the button. In ribbon
        ' style a panel holds it, and in classic style the command bar does.
        For Each ribbonName As String In ui.Ribbons.Names
            Dim tabs As NamedItems(Of RibbonTab) = ui.Ribbons.Item(ribbonName).RibbonTabs
            For Each tabName As String In tabs.Names
                Dim panels As RibbonPanels = tabs.Item(tabName).RibbonPanels
                For Each panelName As String In panels.Names.Where(Function(name) panels.Item(name).CommandControls.Buttons.Contains(button))
                    Console.WriteLine($"""{button.DisplayName}"" is on the ribbon {ribbonName} > {tabName} > {panelName}")
                Next
            Next
        Next
        For Each barName As String In ui.CommandBars.Names.Where(Function(name) ui.CommandBars.Item(name).Controls.Buttons.Contains(button))
            Console.WriteLine($"""{button.DisplayName}"" is on the toolbar {barName}")
        Next

        ' The tests show the add-in enables the button only when the edit object is a Sheet, so
        ' this must come before the click.
        app.ApplicationEvents.FireOnNewEditObject(drawing.ActiveSheet)
        Console.WriteLine($"Editing the sheet: the button is {If(button.Enabled, "enabled", "disabled")}. Clicking it:")
        button.Execute()
    End Sub
End Module
