Imports System.Xml
Imports Xunit

''' <summary>
''' The user's tasks, each run through the add-on as the program starts it, with the client
''' stand-in as its host.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' This is an XPath into the toolbar's XML as Form.GetAsXML writes it. The Application wrapper
    ''' keeps its capital, while the form and everything below it are lowercased, so the path
    ''' matches whatever case the loaded template used.
    ''' </summary>
    Private Const TOOLBAR_ITEMS As String = "Application/forms/action/form/items/action/item"

    <Fact>
    Public Sub Start_AddsTheEditorEntryUnderMenu4864()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        ' Menus.Print writes the root 4864 with its empty title as 4864 "" and indents each
        ' submenu by two spaces. So the editor entry must be a child of 4864, titled Screen
        ' Painter and not checked.
        Assert.Equal("4864 """"" & vbLf & "  menuEditor ""Screen Painter""" & vbLf, Run(oClient, "menus"))
    End Sub

    <Fact>
    Public Sub EditModeOn_HidesTheMainMenuAndLoadsTheToolbarAndANewForm()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()
        Dim oToolbar As XmlDocument
        ' The width is read before edit mode because the layout follows it: on a 1920-pixel
        ' screen, the toolbar is expected to be 1912 wide at left 0, with its Exit button at left
        ' 1885.
        Dim nWidth As Integer = oClient.Desktop.Width

        Run(oClient, "menu menuEditor")
        oToolbar = FormXml(oClient, "editor")
        Assert.True(oClient.Menus.Item("menuEditor").Checked)
        Assert.False(oClient.Forms.GetFormByTypeAndCount("169", 1).Visible)
        Assert.Equal(CStr(nWidth - 8), oToolbar.SelectSingleNode("Application/forms/action/form/@width").Value)
        Assert.Equal("0", oToolbar.SelectSingleNode("Application/forms/action/form/@left").Value)
        Assert.Equal(CStr(nWidth - 35), oToolbar.SelectSingleNode(TOOLBAR_ITEMS & "[@uid='Exit']/@left").Value)
        ' All 26 icon captions must point into images\toolbar\ under g_sAppPath, which already
        ' ends in a separator, so no separator is added between them.
        Assert.Equal(26, oToolbar.SelectNodes(TOOLBAR_ITEMS & "/specific/@caption").Cast(Of XmlNode).Count(Function(oCaption) oCaption.Value.StartsWith("*ICON*" & g_sAppPath & "images\toolbar\")))
        Assert.Equal("Help", oToolbar.SelectSingleNode(TOOLBAR_ITEMS & "[@uid='Help']/@description").Value)
        ' The first design form opened by edit mode is SBOFormEditor_11, titled New Form 1; the
        ' next tests expect SBOFormEditor_12 after either New or Open.
        Assert.Equal("New Form 1", oClient.Forms.Item("SBOFormEditor_11").Title)
    End Sub

    <Fact>
    Public Sub New_LoadsTheNextDesignFormWithAFixedBorder()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor", "click editor New")
        ' New counts the title on to New Form 2 and gives a fixed border, whereas Open below keeps
        ' New Form 1 and gives a sizable border.
        Assert.Equal("New Form 2", oClient.Forms.Item("SBOFormEditor_12").Title)
        Assert.Equal(SAPbouiCOM.BoFormBorderStyle.fbs_Fixed, oClient.Forms.Item("SBOFormEditor_12").BorderStyle)
    End Sub

    <Fact>
    Public Sub Open_LoadsTheNextDesignFormSizableWithTheTitleUnchanged()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor", "click editor Open")
        Assert.Equal("New Form 1", oClient.Forms.Item("SBOFormEditor_12").Title)
        Assert.Equal(SAPbouiCOM.BoFormBorderStyle.fbs_Sizable, oClient.Forms.Item("SBOFormEditor_12").BorderStyle)
    End Sub

    <Fact>
    Public Sub AddControl_ActivatesADifferentClientMenuForEachControl()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()
        ' These are in the same order as the mnu_ offsets 0 to 14 in mMain. The test checks only
        ' that each click prints one numeric menu activation and nothing else, and that the 15 ids
        ' all differ.
        Dim asControl() As String = {"Static", "Edit", "ExtEdit", "Button", "CheckBox", "OptionBtn", "ComboBox", "PaneCmbBox", "Folder", "Matrix", "Grid", "Picture", "Rectangle", "LinkedBtn", "BtnCombo"}
        Dim asOutput() As String

        Run(oClient, "menu menuEditor")
        asOutput = asControl.Select(Function(sControl) Run(oClient, "click editor " & sControl)).ToArray()
        Assert.All(asOutput, Sub(sOutput) Assert.Matches("^menu activated: \d+\n$", sOutput))
        Assert.Equal(15, asOutput.Distinct().Count())
    End Sub

    <Fact>
    Public Sub SaveAndAlign_ActivateTheClientsMenus()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor")
        ' Order matters in this comparison. Each click's output is cut down to its menu id by
        ' removing the prefix and the trailing newline, so any extra output line would make the
        ' test fail.
        Assert.Equal({"49156", "49157", "50433", "50434", "50435", "50436"},
                     {"Save", "SaveAs", "AlignLef", "AlignRig", "AlignTop", "AlignBot"}.Select(Function(sButton) Run(oClient, "click editor " & sButton).Replace("menu activated: ", "").Trim()))
    End Sub

    <Fact>
    Public Sub Preview_ReplacesTheEarlierPreviewWithACopyOfTheSelectedForm()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()
        Dim oPreview As SAPbouiCOM.Form

        Run(oClient, "menu menuEditor")
        ' Type 127 is BoFormItemTypes.it_MATRIX, so the stub gives item M a Matrix with one column
        ' and no rows.
        LoadDesignForm(oClient, "Design", "<item uid=""M"" type=""127""><specific><columns><action type=""add""><column uid=""C""/></action></columns></specific></item>")
        ' The stub refuses a second form with uid TestingForm, so the second preview can only load
        ' once the first is gone. The preview of Design is then expected at pane 1 with one matrix
        ' row.
        Run(oClient, "click editor Preview", "select Design", "click editor Preview")
        oPreview = oClient.Forms.Item("TestingForm")
        Assert.Equal(1, oPreview.PaneLevel)
        Assert.Equal(1, oPreview.Items.Item("M").Specific.RowCount)
    End Sub

    <Fact>
    Public Sub FolderClick_SwitchesTheFormToTheFoldersPane()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor")
        LoadDesignForm(oClient, "Design", "")
        ' The preview is expected to move to pane 2 on its F2 click, while Design, clicked on F1,
        ' stays at pane 1.
        Run(oClient, "click editor Preview", "click TestingForm F2", "click Design F1")
        Assert.Equal(2, oClient.Forms.Item("TestingForm").PaneLevel)
        Assert.Equal(1, oClient.Forms.Item("Design").PaneLevel)
    End Sub

    <Fact>
    Public Sub Help_OpensTheHelpFileBesideTheAddOn()
        ' The closing shutdown line ends the program, as the last test expects, so the whole
        ' output can be searched for the help file's path.
        Assert.Contains("HtmlHelp: " & g_sAppPath & "ScreenPainter.chm (found)", RunProgram("menu menuEditor" & vbLf & "click editor Help" & vbLf & "shutdown" & vbLf))
    End Sub

    <Fact>
    Public Sub ExitEditMode_FromTheToolbarOrTheMenuClosesTheEditorsForms()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor", "click editor Preview", "click editor Exit")
        AssertEditModeOff(oClient)
        ' Activating menuEditor a second time leaves edit mode, with the same end state as the
        ' toolbar's Exit button.
        Run(oClient, "menu menuEditor", "menu menuEditor")
        AssertEditModeOff(oClient)
    End Sub

    ''' <summary>
    ''' Edit mode off means only form 169 is left, visible again, with the entry unchecked.
    ''' GetFormByTypeAndCount counts from 1, so 1 is the first form of that type.
    ''' </summary>
    Private Sub AssertEditModeOff(ByVal oClient As SAPbouiCOM.Application)
        Assert.Equal(1, oClient.Forms.Count)
        Assert.True(oClient.Forms.GetFormByTypeAndCount("169", 1).Visible)
        Assert.False(oClient.Menus.Item("menuEditor").Checked)
    End Sub

    <Fact>
    Public Sub ToolbarClosedOrMenu1026_UnchecksTheEntry()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor", "close editor")
        Assert.False(oClient.Menus.Item("menuEditor").Checked)
        ' Activating menu 1026 during edit mode is expected to uncheck the entry, just as closing
        ' the toolbar form does.
        Run(oClient, "menu menuEditor", "menu 1026")
        Assert.False(oClient.Menus.Item("menuEditor").Checked)
    End Sub

    <Fact>
    Public Sub LanguageChange_KeepsTheEntryAndTheNextToolbarTakesTheTemplatesDescriptions()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        ' Language 8 has no texts, since m_asString holds English only under id 3. So the Help
        ' description stays the template's, which is expected to be empty, while the entry stays
        ' checked through the change.
        Run(oClient, "language 8", "menu menuEditor")
        Assert.True(oClient.Menus.Item("menuEditor").Checked)
        Assert.Equal("", FormXml(oClient, "editor").SelectSingleNode(TOOLBAR_ITEMS & "[@uid='Help']/@description").Value)
    End Sub

    <Fact>
    Public Sub ShutDownOrServerTerminated_EndsTheProgram()
        ' Each command runs as its own program, since both end it. The output holds only the
        ' echoed command line; terminate raises aet_ServerTerminition in the stub client.
        Assert.Equal("> shutdown" & vbLf, RunProgram("shutdown" & vbLf))
        Assert.Equal("> terminate" & vbLf, RunProgram("terminate" & vbLf))
    End Sub

End Class
