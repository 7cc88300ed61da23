' Runs a form-editing add-on inside the SAP Business One UI client: it adds a menu entry that
' toggles an editor mode, shows a toolbar form built from batch XML, creates or opens editor forms
' from a template, and previews the selected form as a copy. The constructor wires a
' CEventDispatcher whose events feed the handlers at the end of the class. The editor menu entry
' calls startAddOn or exitEditor depending on whether the toolbar form is open. Toolbar clicks are
' routed through itemClicked. Preview copies the selected form's XML under a fixed uid and records
' folder-to-pane pairs in m_oFolderArray, so folder clicks can later switch panes.
Option Explicit On
Imports System.Windows.Forms
Imports System.Diagnostics

''' <summary>
''' Holds the client session and two XML documents: m_oXMLDoc for the toolbar and m_oXMLNewTmpl for
''' the new-form template, which is reused and overwritten for every form created.
''' </summary>
Friend Class CAddOn
    Public m_oApplication As SAPbouiCOM.Application
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below bind to the dispatcher's events.
    ''' </summary>
    Public WithEvents m_oEventDispatcher As CEventDispatcher
    Private m_oXMLDoc As MSXML2.DOMDocument
    ''' <summary>
    ''' Incremented on every loadFile call and never decremented, so uids and titles keep counting
    ''' up for the whole session even after forms close.
    ''' </summary>
    Private m_nFormsCount As Integer
    Private m_oStringTable As MSXML2.IXMLDOMNode
    ''' <summary>
    ''' Second index into m_asString; it selects the language column and is refreshed by
    ''' languageChanged.
    ''' </summary>
    Private m_nLangID As Integer
    ''' <summary>
    ''' Rows of (folder item uid, pane number) filled by CountFolderItem. Only the first
    ''' m_nFolderCount rows are valid; rows beyond that are left empty by the ReDim.
    ''' </summary>
    Private m_oFolderArray(,) As Object
    Private m_nFolderCount As Integer
    Private m_oXMLNewTmpl As MSXML2.DOMDocument

    ''' <summary>
    ''' Uid of the toolbar form; whether a form with this uid is open is the only test for edit
    ''' mode.
    ''' </summary>
    Private Const FE_EDITOR_FORM_PANEL_UID As String = "editor"
    ''' <summary>
    ''' Looked up with count 1. startAddOn hides this form while editing and exitEditor shows it
    ''' again.
    ''' </summary>
    Private Const FE_SBO_CONTROL_PANEL_FORM_TYPE As String = "169"
    Private Const FE_FORM_EDITOR_MENU_UID As String = "menuEditor"
    ''' <summary>
    ''' Row index into m_asString, not a literal title.
    ''' </summary>
    Private Const FE_FORM_EDITOR_MENU_TITLE As Integer = 25
    Private Const FE_GROUP_MENU_UID As String = "addOns"
    Private Const FE_GROUP_MENU_TITLE As Integer = 24

    ''' <summary>
    ''' Joined with m_nFormsCount, so the third form loaded gets uid "SBOFormEditor_13".
    ''' </summary>
    Private Const FE_SBO_FORM_EDITOR_FORM_UID As String = "SBOFormEditor_1"
    Private Const FE_PARENT_MENU_UID As String = "4864"

    ''' <summary>
    ''' The preview copy always takes this one uid, so at most one preview can exist;
    ''' CloseOpenPreviewForm removes it before a new one is made.
    ''' </summary>
    Private Const TestingUid As String = "TestingForm"
    ''' <summary>
    ''' TypeEx that marks editor forms; exitEditor and FindSelectedForm filter on it.
    ''' </summary>
    Private Const FE_FORM_EDITOR_TYPE As String = "FormEditorType"
    Private Const FE_NEW_FORM_TEMPL_FILE_NAME = "NewForm.xml"
    Private Const FE_SBO_SCREENPAINTER_HELP_FILE_NAME = "ScreenPainter.chm"

    ''' <summary>
    ''' The language ID must be read before addMenu, because the menu title is looked up with it.
    ''' </summary>
    Public Sub New()
        m_oApplication = getCurrentApplication()
        m_oXMLDoc = New MSXML2.DOMDocument
        m_oXMLNewTmpl = New MSXML2.DOMDocument

        m_oEventDispatcher = New CEventDispatcher
        m_oEventDispatcher.setApplication(m_oApplication)

        m_nLangID = m_oApplication.Language            'get current language
        InitStrings()

        addMenu()
        Dim oForm As New frmFormEditor
        
    End Sub
    ''' <summary>
    ''' addToolBar returns early when the toolbar is already open, but newFile always runs, so every
    ''' call adds one more editor form.
    ''' </summary>
    Public Sub startAddOn()

        m_oApplication.Menus.Item(FE_FORM_EDITOR_MENU_UID).Checked = True
        m_oApplication.Forms.GetFormByTypeAndCount(FE_SBO_CONTROL_PANEL_FORM_TYPE, 1).Visible = False
       
        addToolBar()
        newFile()

    End Sub
    Private Function isEditModeOn() As Boolean
        ' editor form open -> editor mode active
        isEditModeOn = IsFormOpen(FE_EDITOR_FORM_PANEL_UID)

    End Function

    ''' <summary>
    ''' Loads the toolbar XML into m_oXMLDoc, adjusts it, then sends it to the client. Localised
    ''' descriptions must be written before LoadBatchActions, because only the XML sent at that
    ''' point reaches the form.
    ''' </summary>
    Private Sub addToolBar()

        Dim ID As Integer
        Dim nodeList As MSXML2.IXMLDOMNodeList

        If isEditModeOn() Then Exit Sub

        init_m_sXMLEditor()
        m_oXMLDoc.loadXML(m_sXMLEditor)
        ' The string is cleared once it has been parsed; the later steps edit the DOM in
        ' m_oXMLDoc.
        m_sXMLEditor = ""
        InitNewFormTmplStr()
        m_oXMLNewTmpl.loadXML(m_sXMLNewTmpl)
        ' Takes every attribute of each item's Specific element. Values that start with the *ICON*
        ' marker get g_sAppPath inserted after it, so "*ICON*new.bmp" becomes "*ICON*" &
        ' g_sAppPath & "new.bmp".
        nodeList = m_oXMLDoc.selectNodes("Application/forms/action/form/items/action/Item/Specific/@*")
        For ID = 0 To nodeList.length - 1
            If Left(nodeList.item(ID).nodeValue, Len("*ICON*")) = "*ICON*" Then
                nodeList.item(ID).nodeValue = Replace(nodeList.item(ID).nodeValue, "*ICON*", "*ICON*" & g_sAppPath)
            End If
        Next

        ' Stretches the toolbar across the desktop and keeps Exit near the right edge. With a
        ' 1024-wide desktop, the form is 1016 wide and Exit sits at left 989.
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/@width").nodeValue = m_oApplication.Desktop.Width - 8
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/@left").nodeValue = 0
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Exit']/@left").nodeValue = m_oApplication.Desktop.Width - 35

        initFormString()
        m_oApplication.LoadBatchActions(m_oXMLDoc.xml)

    End Sub

    ''' <summary>
    ''' Appends the editor entry at the end of the parent menu's submenu, using the current count as
    ''' its position.
    ''' </summary>
    Private Sub addMenu()
        Dim oMenuItem As SAPbouiCOM.MenuItem
        Dim oMenus As SAPbouiCOM.Menus
        Dim nTopMenu As Integer


        On Error GoTo wasException

        oMenuItem = m_oApplication.Menus.Item(FE_PARENT_MENU_UID)
        oMenus = oMenuItem.SubMenus
        nTopMenu = oMenus.Count

        oMenuItem = oMenus.Add(FE_FORM_EDITOR_MENU_UID, m_asString(FE_FORM_EDITOR_MENU_TITLE, m_nLangID), SAPbouiCOM.BoMenuType.mt_STRING, nTopMenu)
        Exit Sub

' Any error, including one raised by Add, ends here with no message; the locals are released and
' the sub returns.
wasException:
        oMenus = Nothing
        oMenuItem = Nothing

    End Sub

    ''' <summary>
    ''' Removes any preview, closes every editor form, then closes the toolbar and shows the hidden
    ''' form again, reversing startAddOn.
    ''' </summary>
    Private Sub exitEditor()
        Dim sFormTypeEx As String
        Dim sFormUID As String = ""
        Dim nForm As Integer = 0

        CloseOpenPreviewForm()

        ' The index is not advanced after a Close, because the collection shrinks and the next
        ' form moves into the same slot.
        Do While nForm < m_oApplication.Forms.Count()
            sFormTypeEx = m_oApplication.Forms.Item(nForm).TypeEx
            If sFormTypeEx = FE_FORM_EDITOR_TYPE Then
                sFormUID = m_oApplication.Forms.Item(nForm).UniqueID
                m_oApplication.Forms.Item(nForm).Close()

                ' If a form is still open after Close, the whole exit is abandoned, so the toolbar
                ' and edit mode stay as they are.
                If IsFormOpen(sFormUID) Then
                    Exit Sub
                End If
            Else
                nForm += 1
            End If
        Loop

        'close editor screen and select the template form
        m_oApplication.Forms.Item(FE_EDITOR_FORM_PANEL_UID).Close()
        m_oApplication.Forms.GetFormByTypeAndCount(FE_SBO_CONTROL_PANEL_FORM_TYPE, 1).Visible = True

    End Sub

    ' create new form from template
    Private Sub newFile()
        loadFile(False)
    End Sub
    ''' <summary>
    ''' Opens a sizable form through the same template path that newFile uses.
    ''' </summary>
    Private Sub openFile()
        loadFile(True)
    End Sub

    ''' <summary>
    ''' Writes the next uid and a border style into the shared template and loads it. In the browse
    ''' branch the title attribute is not set, so it keeps whatever the template last held. With the
    ''' counter at 2, newFile produces title "New Form 3" and uid "SBOFormEditor_13".
    ''' </summary>
    Private Sub loadFile(ByRef browse As Boolean)

        Dim sResults As String
        Dim oXmlDoc As MSXML2.DOMDocument
        ' The counter rises before the error handler is armed, so a failed load still uses up a
        ' number.
        m_nFormsCount = m_nFormsCount + 1

        On Error GoTo wasError
        If (browse) Then
            m_oXMLNewTmpl.selectSingleNode("Application/forms/action/form/@uid").nodeValue = FE_SBO_FORM_EDITOR_FORM_UID & CStr(m_nFormsCount)
            m_oXMLNewTmpl.selectSingleNode("Application/forms/action/form/@BorderStyle").nodeValue = SAPbouiCOM.BoFormBorderStyle.fbs_Sizable
        Else
            m_oXMLNewTmpl.selectSingleNode("Application/forms/action/form/@title").nodeValue = "New Form " & CStr(m_nFormsCount)
            m_oXMLNewTmpl.selectSingleNode("Application/forms/action/form/@uid").nodeValue = FE_SBO_FORM_EDITOR_FORM_UID & CStr(m_nFormsCount)
            m_oXMLNewTmpl.selectSingleNode("Application/forms/action/form/@BorderStyle").nodeValue = SAPbouiCOM.BoFormBorderStyle.fbs_Fixed
        End If
        m_oApplication.LoadBatchActions(m_oXMLNewTmpl.xml)
        ' The batch results are XML; only the descr of the first result/errors/error element is
        ' shown, even when several errors are listed.
        sResults = m_oApplication.GetLastBatchResults
        oXmlDoc = New MSXML2.DOMDocument

        oXmlDoc.loadXML(sResults)
        ' A nonzero node count is treated as True.
        If (oXmlDoc.selectNodes("result/errors/error").length) Then
            m_oApplication.MessageBox("Error: " & oXmlDoc.selectSingleNode("result/errors/error/@descr").nodeValue)

        End If

        Exit Sub

' Reads the same batch results, so an exception raised by LoadBatchActions is reported in the same
' way as a listed error.
wasError:
        sResults = m_oApplication.GetLastBatchResults
        oXmlDoc = New MSXML2.DOMDocument
        oXmlDoc.loadXML(sResults)
        If (oXmlDoc.selectNodes("result/errors/error").length) Then
            m_oApplication.MessageBox("Error: " & oXmlDoc.selectSingleNode("result/errors/error/@descr").nodeValue)

        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns the uid of the first selected form whose TypeEx marks it as an editor form, or "" if
    ''' there is none. Title is overwritten for each form visited, so on a miss it holds the last
    ''' form's title rather than an empty string.
    ''' </summary>
    Public Function FindSelectedForm(ByRef Title As String) As String

        Dim nForm As Integer
        Dim oForm As SAPbouiCOM.Form
        Dim sFormUID As String
        Dim sFormTypeEx As String

        nForm = 0
        FindSelectedForm = ""

        While (nForm < (m_oApplication.Forms.Count))
            oForm = m_oApplication.Forms.Item(nForm)
            sFormUID = oForm.UniqueID
            Title = oForm.Title
            sFormTypeEx = oForm.TypeEx

            'find the addon forms
            If sFormTypeEx = FE_FORM_EDITOR_TYPE And (oForm.Selected) Then
                FindSelectedForm = sFormUID
                Exit While
            End If
            nForm = nForm + 1
        End While
    End Function

    ''' <summary>
    ''' Gives the preview something to show: each matrix or grid that has at least one column gets
    ''' one blank row, then pane 1 is selected.
    ''' </summary>
    Public Sub SetDefaultMatrixRow(ByRef Uid As String)
        Dim oMatrix As SAPbouiCOM.Matrix
        Dim oGrid As SAPbouiCOM.Grid
        Dim nItem As Integer = 0
        Dim oForm As SAPbouiCOM.Form

        oForm = m_oApplication.Forms.Item(Uid)
     
        While (nItem < oForm.Items.Count)
            If oForm.Items.Item(nItem).Type = SAPbouiCOM.BoFormItemTypes.it_MATRIX Then
                oMatrix = oForm.Items.Item(nItem).Specific
                If (oMatrix.Columns.Count) > 0 Then
                    oMatrix.AddRow(1)
                End If

            ElseIf oForm.Items.Item(nItem).Type = SAPbouiCOM.BoFormItemTypes.it_GRID Then
                oGrid = oForm.Items.Item(nItem).Specific
                If (oGrid.Columns.Count) > 0 Then
                    oGrid.DataTable.Rows.Add()
                End If

            End If
            nItem = nItem + 1
        End While
        oForm.PaneLevel = 1
        oForm = Nothing
        oMatrix = Nothing
    End Sub

    ''' <summary>
    ''' Parses the whole form XML on every call and finds the item whose type attribute is "99" and
    ''' whose uid matches. It returns the pane attribute of that element's last child. If nothing
    ''' matches, the function returns its default of 0.
    ''' </summary>
    Public Function ReadFolderPane(ByRef ItemUid As String, ByRef FormUID As String) As Integer

        Dim oXmlDoc As MSXML2.DOMDocument
        Dim sXml As String
        Dim nCount As Integer
        Dim nIndex As Integer
        Dim oform As SAPbouiCOM.Form


        oXmlDoc = New MSXML2.DOMDocument
        oform = m_oApplication.Forms.Item(FormUID)
        sXml = oform.GetAsXML()
        oXmlDoc.loadXML(sXml)

        nIndex = 0
        nCount = oXmlDoc.selectNodes("Application/forms/action/form/items/action/item[@type=""99""]").length

        While (nIndex < nCount)
            If (oXmlDoc.selectNodes("Application/forms/action/form/items/action/item[@type=""99""]").item(nIndex).attributes.getNamedItem("uid").nodeValue = ItemUid) Then
                ReadFolderPane = oXmlDoc.selectNodes("Application/forms/action/form/items/action/item[@type=""99""]").item(nIndex).lastChild.attributes.getNamedItem("pane").nodeValue
                Exit Function
            End If
            nIndex = nIndex + 1
        End While

        oform = Nothing

    End Function
    ''' <summary>
    ''' The array gets nCount+1 rows, because VB upper bounds are inclusive. A form with 10 items, 3
    ''' of them folders, gives an 11x2 array and m_nFolderCount = 3. ReadFolderPane parses the form
    ''' XML once for each folder.
    ''' </summary>
    Public Sub CountFolderItem(ByRef Uid As String)
        Dim nItem As Integer
        Dim nCount As Integer
        Dim nSelect As Integer
        Dim oForm As SAPbouiCOM.Form
        oForm = m_oApplication.Forms.Item(Uid)

        nCount = oForm.Items.Count
        nItem = 0
        nSelect = 0
        ReDim m_oFolderArray(nCount, 1)

        While (nItem < nCount)
            If oForm.Items.Item(nItem).Type = SAPbouiCOM.BoFormItemTypes.it_FOLDER Then
                m_oFolderArray(nSelect, 0) = oForm.Items.Item(nItem).UniqueID
                m_oFolderArray(nSelect, 1) = ReadFolderPane(oForm.Items.Item(nItem).UniqueID, Uid)
                nSelect = nSelect + 1
            End If
            nItem = nItem + 1
        End While
        m_nFolderCount = nSelect
        oForm = Nothing
    End Sub

    ''' <summary>
    ''' Sets the pane of every row that matches ItemUid, so a later duplicate row wins. itemClicked
    ''' ignores the Boolean result.
    ''' </summary>
    Public Function FormSetPane(ByRef FormUID As String, ByRef ItemUid As String) As Boolean
        Dim nSelect As Integer = 0
        Dim oForm As SAPbouiCOM.Form
        oForm = m_oApplication.Forms.Item(FormUID)

        While (nSelect < m_nFolderCount)
            If m_oFolderArray(nSelect, 0) = ItemUid Then
                oForm.PaneLevel = m_oFolderArray(nSelect, 1)
            End If
            nSelect = nSelect + 1
        End While
        oForm = Nothing
  
    End Function

    ''' <summary>
    ''' After a Close, both the index and the count step back, so the form that shifts into the
    ''' freed slot is still checked.
    ''' </summary>
    Public Sub CloseOpenPreviewForm()
        Dim nForm As Short
        Dim nCount As Integer
        Dim oForm As SAPbouiCOM.Form
        nCount = m_oApplication.Forms.Count
        nForm = 0

        While nForm < nCount
            oForm = m_oApplication.Forms.Item(nForm)
            If oForm.UniqueID = TestingUid Then
                oForm.Close()
                nForm -= 1
                nCount -= 1
            End If
            nForm += 1
        End While
        
        oForm = Nothing

    End Sub
    ''' <summary>
    ''' Copies the selected editor form under TestingUid so the original stays open beside it.
    ''' Folder panes are read from the original; this works because the copy is built from the same
    ''' XML and keeps the same item uids.
    ''' </summary>
    Public Sub PreviewModeOn()

        Dim oXmlDoc As MSXML2.DOMDocument
        Dim oForm As SAPbouiCOM.Form
        Dim nItemCount As Integer = 0
        Dim sTitle As String = ""
      
        On Error GoTo wasError

        CloseOpenPreviewForm()
        oXmlDoc = New MSXML2.DOMDocument

        Dim sFormUID = FindSelectedForm(sTitle)
        oForm = m_oApplication.Forms.Item(sFormUID)

        ' Forms with this border style are refused with a message, and no copy is made.
        If oForm.BorderStyle = SAPbouiCOM.BoFormBorderStyle.fbs_SizableToolbox Then

            m_oApplication.MessageBox("Preview Mode does not support displaying floating form.")
            oForm = Nothing
            oXmlDoc = Nothing
            Exit Sub

        End If

        oXmlDoc.loadXML(oForm.GetAsXML())
        oXmlDoc.selectSingleNode("Application/forms/action/form/@uid").nodeValue = TestingUid
        m_oApplication.LoadBatchActions(oXmlDoc.xml)
        CountFolderItem(sFormUID)
        SetDefaultMatrixRow(TestingUid)
        oForm = Nothing
        oXmlDoc = Nothing
        Exit Sub

' Any error raised above lands here. The handler removes a half-built preview and reports
' Err.Description.
wasError:
        CloseOpenPreviewForm()
        m_oApplication.MessageBox("Viewing form in Preview Mode Failed. Error: " & Err.Description)
        Exit Sub
    End Sub

    Private Sub m_oEventDispatcher_formClose(ByRef pVal As SAPbouiCOM.IItemEvent, ByRef BubbleEvent As Boolean) Handles m_oEventDispatcher.formClose
        ' The menu check is cleared only after the toolbar form has actually closed, not in the
        ' before-action pass. By then the client holds the form no more, so its uid comes from the
        ' event.
        If pVal.FormUID = FE_EDITOR_FORM_PANEL_UID _
        And (Not pVal.BeforeAction) Then

            m_oApplication.Menus.Item(FE_FORM_EDITOR_MENU_UID).Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Only before-action clicks on the toolbar form go through the Select. The tool buttons
    ''' activate menu ids made of &amp;HC401 plus an mnu_ offset; the other commands use fixed ids.
    ''' </summary>
    Private Sub m_oEventDispatcher_itemClicked(ByRef pVal As SAPbouiCOM.IItemEvent, _
                                ByRef BubbleEvent As Boolean) _
                                Handles m_oEventDispatcher.itemClicked

        Dim sPath As String

        On Error GoTo wasException

        If pVal.FormUID = FE_EDITOR_FORM_PANEL_UID _
        And pVal.Before_Action Then

            Select Case pVal.ItemUID
                Case "Button"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Button)
                Case "CheckBox"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_CheckBox)
                Case "ComboBox"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_ComboBox)
                Case "Folder"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Folder)
                Case "Edit"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Edit)
                Case "ExtEdit"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_ExtEdit)
                Case "OptionBtn"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_OptionBtn)
                Case "Static"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Static)
                Case "Matrix"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Matrix)
                Case "Grid"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Grid)
                Case "Picture"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Picture)
                Case "Rectangle"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_Rectangle)
                Case "LinkedBtn"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_LinkedBtn)
                Case "PaneCmbBox"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_PaneCmbBox)
                Case "BtnCombo"
                    m_oApplication.ActivateMenuItem(&HC401 + mnu_BtnCombo)
                Case "New"
                    newFile()
                Case "Open"
                    openFile()
                Case "Save"
                    ' Save and SaveAs go through the client's menu ids, so the client's own
                    ' handlers do the work.
                    m_oApplication.ActivateMenuItem(&HC004I)
                Case "SaveAs"
                    m_oApplication.ActivateMenuItem(&HC005I)
                Case "AlignLef"
                    m_oApplication.ActivateMenuItem(&HC501I)
                Case "AlignRig"
                    m_oApplication.ActivateMenuItem(&HC502I)
                Case "AlignTop"
                    m_oApplication.ActivateMenuItem(&HC503I)
                Case "AlignBot"
                    m_oApplication.ActivateMenuItem(&HC504I)
                Case "Help"
                    ' Opens ScreenPainter.chm from g_sAppPath through HtmlHelp, using this
                    ' process's handle.
                    sPath = g_sAppPath & FE_SBO_SCREENPAINTER_HELP_FILE_NAME
                    HtmlHelp(Process.GetCurrentProcess.Handle, sPath, 0, 0)
                Case "Preview"
                    ' &HC009 is 49161, the menu id that menuClick catches to call PreviewModeOn.
                    m_oApplication.ActivateMenuItem(&HC009I)
                Case "Exit"
                    exitEditor()
            End Select

        End If
        ' This check runs for clicks on any form, not just the toolbar. A before-action click on a
        ' folder switches the pane using the pairs recorded by the last preview.
        If m_oApplication.Forms.Item(pVal.FormUID).Items.Item(pVal.ItemUID).Type = SAPbouiCOM.BoFormItemTypes.it_FOLDER And pVal.Before_Action Then

            FormSetPane(pVal.FormUID, pVal.ItemUID)
        End If

        Exit Sub
' Errors are swallowed, including a failed item lookup, so a bad click never reaches the user.
wasException:

        Exit Sub

    End Sub

    ''' <summary>
    ''' addMenu runs again with the new language index; any error it meets is swallowed there.
    ''' </summary>
    Private Sub m_oEventDispatcher_languageChanged() Handles m_oEventDispatcher.languageChanged

        m_nLangID = m_oApplication.Language            ' get the new language ID
        addMenu()

    End Sub

    ''' <summary>
    ''' The editor entry toggles edit mode only in the after-action pass.
    ''' </summary>
    Private Sub m_oEventDispatcher_menuClick(ByRef pVal As SAPbouiCOM.IMenuEvent, ByRef BubbleEvent As Boolean) Handles m_oEventDispatcher.menuClick

        If pVal.MenuUID = FE_FORM_EDITOR_MENU_UID _
        And (Not pVal.BeforeAction) Then
            If isEditModeOn() Then
                exitEditor()
            Else
                startAddOn()
            End If
        End If
        ' Both the toolbar's Preview button and any other activation of this menu id start a
        ' preview.
        If pVal.MenuUID = "49161" And (Not pVal.BeforeAction) Then
            PreviewModeOn()
        End If
        ' Case : Clicking on the Form x Close Button on a Form that was created by the Addon, However
        ' the Click is not catched by the Addon, but by the Kernel and is handle by the kernel.
        ' in this case, we want to uncheck the AddOns menu Form Editor Item
        If pVal.MenuUID = "1026" Then
            m_oApplication.Menus.Item(FE_FORM_EDITOR_MENU_UID).Checked = False
        End If

    End Sub
    ''' <summary>
    ''' Server termination and shutdown both end in the same terminate call.
    ''' </summary>
    Private Sub m_oEventDispatcher_serverTerminition() Handles m_oEventDispatcher.serverTerminition
        terminate()
    End Sub
    Private Sub m_oEventDispatcher_shutDown() Handles m_oEventDispatcher.shutDown
        terminate()
    End Sub

    ''' <summary>
    ''' Skips all localisation when string 1 for the current language is empty, leaving the
    ''' template's descriptions. Indices 24 and 25 are skipped because they are the two menu-title
    ''' constants.
    ''' </summary>
    Private Sub initFormString()

        If m_asString(1, m_nLangID) = "" Then Exit Sub

        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='New']/@description").nodeValue = m_asString(2, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Open']/@description").nodeValue = m_asString(3, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Save']/@description").nodeValue = m_asString(4, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='SaveAs']/@description").nodeValue = m_asString(5, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Static']/@description").nodeValue = m_asString(6, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Edit']/@description").nodeValue = m_asString(7, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='ExtEdit']/@description").nodeValue = m_asString(8, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Button']/@description").nodeValue = m_asString(9, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='CheckBox']/@description").nodeValue = m_asString(10, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='OptionBtn']/@description").nodeValue = m_asString(11, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='ComboBox']/@description").nodeValue = m_asString(12, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='PaneCmbBox']/@description").nodeValue = m_asString(13, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Folder']/@description").nodeValue = m_asString(14, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Matrix']/@description").nodeValue = m_asString(15, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Picture']/@description").nodeValue = m_asString(16, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Rectangle']/@description").nodeValue = m_asString(17, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='LinkedBtn']/@description").nodeValue = m_asString(18, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='AlignLef']/@description").nodeValue = m_asString(19, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='AlignRig']/@description").nodeValue = m_asString(20, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='AlignTop']/@description").nodeValue = m_asString(21, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='AlignBot']/@description").nodeValue = m_asString(22, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Exit']/@description").nodeValue = m_asString(23, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Help']/@description").nodeValue = m_asString(26, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='BtnCombo']/@description").nodeValue = m_asString(27, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Grid']/@description").nodeValue = m_asString(28, m_nLangID)
        m_oXMLDoc.selectSingleNode("Application/forms/action/form/items/action/Item[@uid='Preview']/@description").nodeValue = m_asString(29, m_nLangID)

    End Sub

    ''' <summary>
    ''' Linear scan by UniqueID over all open forms; it returns on the first match and gives False
    ''' when no forms are open.
    ''' </summary>
    Public Function IsFormOpen(ByRef strForm As String) As Boolean

        Dim oForm As SAPbouiCOM.Form
        Dim intFormCount, intCount As Short

        intFormCount = m_oApplication.Forms.Count

        For intCount = 0 To intFormCount - 1
            oForm = m_oApplication.Forms.Item(intCount)
            If oForm.UniqueID = strForm Then
                IsFormOpen = True
                Exit Function
            End If
        Next intCount
        IsFormOpen = False
    End Function
End Class
