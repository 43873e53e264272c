Imports System.Drawing
Imports Inventor
Imports Microsoft.Win32
Imports ThumbnailList.ThumbnailList
Imports Xunit

''' <summary>The add-in's jobs, run as Inventor runs them: through its StandardAddInServer on the
''' stand-in Inventor. One class, so that the tests sharing the registry and the add-in's
''' application global run one at a time.</summary>
Public Class AddInTests
    ''' <summary>
    ''' The add-in's key under HKEY_CLASSES_ROOT. If it differs from what Register writes, every
    ''' registry assertion opens Nothing.
    ''' </summary>
    Private Const ClsidKey As String = "CLSID\{5878c8fe-e577-4ec8-9abe-8ef711fb072c}"

    Private Shared Function Load(style As InterfaceStyleEnum, firstTime As Boolean) As Inventor.Application
        Dim app As New Inventor.Application(style)
        Dim addIn As ApplicationAddInServer = New StandardAddInServer
        addIn.Activate(New ApplicationAddInSite With {.Application = app}, firstTime)
        Return app
    End Function

    ''' <summary>
    ''' Throws, through NamedItems.Item, if the add-in defined no button under this internal name.
    ''' </summary>
    Private Shared Function Button(app As Inventor.Application) As ButtonDefinition
        Return app.CommandManager.ControlDefinitions.Item("gartalinListWithThumbnails")
    End Function

    <Fact>
    Public Sub RegisterWritesTheAddInKeys()
        ' Writes to the machine's real registry, which is why these tests share one class and run
        ' one at a time.
        StandardAddInServer.Register(GetType(StandardAddInServer))
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClsidKey)
            Assert.Equal("Parts List with Thumbnail", key.GetValue(Nothing))
            Assert.NotNull(key.OpenSubKey("Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}"))
            Dim settings As RegistryKey = key.OpenSubKey("Settings")
            ' Each value is compared through ToString, so the check holds whether it is stored as
            ' a string or a number.
            Assert.Equal({"Standard", "1", "13..", "0"},
                         {"AddInType", "LoadOnStartUp", "SupportedSoftwareVersionGreaterThan", "Version"}.Select(Function(name) settings.GetValue(name).ToString()))
            Assert.StartsWith("Generates a parts list in Word", key.OpenSubKey("Description").GetValue(Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub UnregisterRemovesTheKeysAndIsSilentWhenNotRegistered()
        StandardAddInServer.Register(GetType(StandardAddInServer))
        StandardAddInServer.Unregister(GetType(StandardAddInServer))
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClsidKey)
            ' Unregister leaves the CLSID key itself in place with an empty default value, and
            ' removes only the three subkeys below.
            Assert.Equal("", key.GetValue(Nothing))
            Assert.Equal({Nothing, Nothing, Nothing}, {"Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}", "Settings", "Description"}.Select(Function(name) key.OpenSubKey(name)))
        End Using

        ' With the whole tree gone, Unregister must neither throw nor recreate the key.
        Registry.ClassesRoot.DeleteSubKeyTree(ClsidKey)
        StandardAddInServer.Unregister(GetType(StandardAddInServer))
        Assert.Null(Registry.ClassesRoot.OpenSubKey(ClsidKey))
    End Sub

    <Fact>
    Public Sub ActivatePlacesTheButtonOnFirstLoadOnly()
        ' On a first ribbon load the button goes on the Drawing > id_TabTools > Report panel, with
        ' a 16-pixel standard icon and a 32-pixel large one.
        Dim app As Inventor.Application = Load(InterfaceStyleEnum.kRibbonInterface, True)
        Dim panel As RibbonPanel = app.UserInterfaceManager.Ribbons.Item("Drawing").RibbonTabs.Item("id_TabTools").RibbonPanels.Item("Report")
        Assert.Equal({Button(app)}, panel.CommandControls.Buttons)
        Assert.Equal("Thumbnail Parts List", Button(app).DisplayName)
        Assert.Equal({16, 32}, {Button(app).StandardIcon.Height, Button(app).LargeIcon.Height})

        ' In classic style the command bar gets the button instead, and its large icon is 24
        ' pixels.
        app = Load(InterfaceStyleEnum.kClassicInterface, True)
        Assert.Equal({Button(app)}, app.UserInterfaceManager.CommandBars.Item("DLxDrawingAnnotationPanelCmdBar").Controls.Buttons)
        Assert.Equal(24, Button(app).LargeIcon.Height)

        ' When not loaded for the first time, no panel is created, but the button is still
        ' defined.
        app = Load(InterfaceStyleEnum.kRibbonInterface, False)
        Assert.Equal(0, app.UserInterfaceManager.Ribbons.Item("Drawing").RibbonTabs.Item("id_TabTools").RibbonPanels.Count)
        Assert.NotNull(Button(app))
    End Sub

    <Fact>
    Public Sub TheButtonIsEnabledOnlyWhileASheetIsEdited()
        Dim app As Inventor.Application = Load(InterfaceStyleEnum.kRibbonInterface, True)
        ' Each fire raises both the kBefore and kAfter timings. The checks see the state after
        ' both.
        app.ApplicationEvents.FireOnNewEditObject(New DrawingDocument)
        Assert.False(Button(app).Enabled)
        app.ApplicationEvents.FireOnNewEditObject(New Sheet)
        Assert.True(Button(app).Enabled)
    End Sub

    <Fact>
    Public Sub AClickWritesThePartsListWithThumbnailsToWord()
        Dim folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        ' Differently shaped blank bitmaps let the output tell the rows apart, as "[picture
        ' 20x10]" and "[picture 8x30]".
        Using bolt As New Bitmap(20, 10), plate As New Bitmap(8, 30)
            bolt.Save(IO.Path.Combine(folder, "bolt.png"))
            plate.Save(IO.Path.Combine(folder, "plate.png"))
        End Using
        ' First line is the column titles. Each further line holds the cell values, then the
        ' part's file relative to the drawing's folder.
        IO.File.WriteAllLines(IO.Path.Combine(folder, "drawing.txt"), {"ITEM;QTY;PART NUMBER", "1;4;Bolt;bolt.png", "2;1;Plate;plate.png"})

        Dim app As Inventor.Application = Load(InterfaceStyleEnum.kRibbonInterface, True)
        Dim drawing As DrawingDocument = app.Documents.Open(IO.Path.Combine(folder, "drawing.txt"))
        app.ActiveEditDocument = drawing
        app.ApplicationEvents.FireOnNewEditObject(drawing.ActiveSheet)
        Dim output As New IO.StringWriter
        Dim standardOutput As IO.TextWriter = Console.Out
        Console.SetOut(output)
        Try
            Button(app).Execute()
        Finally
            Console.SetOut(standardOutput)
        End Try

        ' Expected: a header row of "Thumbnail" and the titles, then each row's picture and
        ' values. RemoveEmptyEntries drops the empty entry after the final newline.
        Assert.Equal({"Thumbnail | ITEM | QTY | PART NUMBER", "[picture 20x10] | 1 | 4 | Bolt", "[picture 8x30] | 2 | 1 | Plate"},
                     output.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
    End Sub
End Class
