Imports Xunit

''' <summary>
''' The rules, branches and error paths behind the user's tasks.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Loading a form under the UID SBOFormEditor_12 first makes the editor's batch fail with an
    ''' error naming that UID, yet the next form it opens is SBOFormEditor_13.
    ''' </summary>
    <Fact>
    Public Sub BatchError_IsShownAndTheFormCounterStillRises()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()
        Dim sOutput As String

        LoadDesignForm(oClient, "SBOFormEditor_12", "")
        sOutput = Run(oClient, "menu menuEditor", "click editor New", "click editor Open")
        Assert.Contains("MessageBox: Error: ", sOutput)
        Assert.Contains("SBOFormEditor_12", sOutput)
        ' A sizable form under UID SBOFormEditor_13 shows that the counter moved past the UID
        ' whose batch failed.
        Assert.Equal(SAPbouiCOM.BoFormBorderStyle.fbs_Sizable, oClient.Forms.Item("SBOFormEditor_13").BorderStyle)
    End Sub

    <Fact>
    Public Sub Preview_RefusesAFloatingFormAndFailsWithNoDesignFormSelected()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor")
        ' The floating form is loaded last, so Preview runs against it.
        LoadDesignForm(oClient, "Floating", "", SAPbouiCOM.BoFormBorderStyle.fbs_SizableToolbox)
        Assert.Equal("menu activated: 49161" & vbLf & "MessageBox: Preview Mode does not support displaying floating form." & vbLf, Run(oClient, "click editor Preview"))
        ' After the editor form is selected, no design form is selected, and Preview reports
        ' failure with the error appended.
        Assert.StartsWith("menu activated: 49161" & vbLf & "MessageBox: Viewing form in Preview Mode Failed. Error: ", Run(oClient, "select editor", "click editor Preview"))
        ' Neither refused preview leaves a TestingForm behind, so the lookup throws.
        Assert.Throws(Of ArgumentException)(Function() oClient.Forms.Item("TestingForm"))
    End Sub

    <Fact>
    Public Sub Preview_AddsARowOnlyToAMatrixOrGridWithColumns()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()
        Dim oItems As SAPbouiCOM.Items

        Run(oClient, "menu menuEditor")
        ' Of the three items, only G1 has a column, so only it may get a row in the preview.
        LoadDesignForm(oClient, "Design", "<item uid=""M"" type=""127""/><item uid=""G"" type=""128""/>" &
                       "<item uid=""G1"" type=""128""><specific><columns><action type=""add""><column uid=""C""/></action></columns></specific></item>")
        Run(oClient, "click editor Preview")
        oItems = oClient.Forms.Item("TestingForm").Items
        Assert.Equal(0, oItems.Item("M").Specific.RowCount)
        Assert.Equal(0, oItems.Item("G").Specific.DataTable.Rows.Count)
        Assert.Equal(1, oItems.Item("G1").Specific.DataTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub FolderClick_LeavesThePaneForAFolderOutsideThePreviewedForm()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor")
        ' Other's folder F9 switches to pane 3, but Design is loaded after it, so Design is the
        ' one previewed.
        LoadDesignForm(oClient, "Other", "<item uid=""F9"" type=""99""><specific pane=""3""/></item>")
        LoadDesignForm(oClient, "Design", "")
        Run(oClient, "click editor Preview")
        ' The pane is set to 3 beforehand so the click would show any change the add-on made.
        oClient.Forms.Item("Other").PaneLevel = 3
        Run(oClient, "click Other F9")
        Assert.Equal(3, oClient.Forms.Item("Other").PaneLevel)
    End Sub

    <Fact>
    Public Sub Exit_StopsWhileADesignFormRefusesToClose()
        Dim oClient As SAPbouiCOM.Application = StartAddOn()

        Run(oClient, "menu menuEditor")
        ' The handler is attached after the editor is open, so only Exit meets the refusal.
        AddHandler oClient.ItemEvent, AddressOf RefuseToCloseTheFirstDesignForm
        Run(oClient, "click editor Exit")
        Assert.Equal("SBOFormEditor_11", oClient.Forms.Item("SBOFormEditor_11").UniqueID)
        Assert.Equal("editor", oClient.Forms.Item("editor").UniqueID)
        Assert.False(oClient.Forms.GetFormByTypeAndCount("169", 1).Visible)
        Assert.True(oClient.Menus.Item("menuEditor").Checked)
    End Sub

    Private Sub RefuseToCloseTheFirstDesignForm(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' The close is cancelled only in the before-action pass, which is when setting BubbleEvent
        ' to False can stop it.
        If FormUID = "SBOFormEditor_11" And pVal.EventType = SAPbouiCOM.BoEventTypes.et_FORM_CLOSE And pVal.BeforeAction Then BubbleEvent = False
    End Sub

End Class
