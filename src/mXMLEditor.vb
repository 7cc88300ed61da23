''' <summary>
''' Holds two module-level strings of form-description XML and fills them on demand. One sub builds
''' the edit-mode toolbar: a single wide form, 21 pixels high, whose items are icon buttons laid out
''' left to right in groups separated by 1-pixel items. The other sub builds the starting markup for
''' a blank form, with empty datasource and item sections. A String field is Nothing until it is
''' assigned, so code that reads m_sXMLEditor or m_sXMLNewTmpl must call the matching sub first.
''' Each sub rebuilds its string from scratch, so repeated calls produce the same text.
''' </summary>
Module mXMLEditor

    'm_sXMLEditor - contains the toolbar form for editing forms in EditMode
    Public m_sXMLEditor As String
    'Template for creating a new form in edit mode
    Public m_sXMLNewTmpl As String
    ''' <summary>
    ''' Builds the whole toolbar markup by appending fragments in order. The fragments contain no
    ''' newline characters, so the result is one long line, and the indentation spaces inside the
    ''' quotes become whitespace between the tags.
    ''' </summary>
    Public Sub init_m_sXMLEditor()
        ' Resetting to an empty string first means a second call replaces the markup instead of
        ' appending another copy to the old text.
        m_sXMLEditor = ""
        m_sXMLEditor = m_sXMLEditor & "<Application>"
        m_sXMLEditor = m_sXMLEditor & " <forms>"
        m_sXMLEditor = m_sXMLEditor & "  <action type=""add"">"
        ' The form is 800 wide and 21 high at position 0,0. This matches the 21-pixel height of
        ' the items placed at top 0, so the visible strip holds exactly one row of buttons.
        m_sXMLEditor = m_sXMLEditor & "   <form type=""6"" uid=""editor"" title=""Toolbar"" default_button=""0"" color=""0"" left=""0"" top=""0"" appformnumber=""-1"" width=""800"" height=""21"" visible=""1"">"
        m_sXMLEditor = m_sXMLEditor & "    <datasources>"
        m_sXMLEditor = m_sXMLEditor & "     <dbdatasources>"
        m_sXMLEditor = m_sXMLEditor & "      <action type=""add""/>"
        m_sXMLEditor = m_sXMLEditor & "     </dbdatasources>"
        m_sXMLEditor = m_sXMLEditor & "     <userdatasources>"
        m_sXMLEditor = m_sXMLEditor & "      <action type=""add""/>"
        m_sXMLEditor = m_sXMLEditor & "     </userdatasources>"
        m_sXMLEditor = m_sXMLEditor & "    </datasources>"
        m_sXMLEditor = m_sXMLEditor & "    <items>"
        ' Every item below is added inside this one add action. Its closing tag follows the last
        ' item, Help, so any new item must be inserted before that closing tag to belong to the
        ' same action.
        m_sXMLEditor = m_sXMLEditor & "     <action type=""add"">"
        ' The items with uid 1 and 2 are hidden (visible 0) and sit at top 27, below the 21-pixel
        ' height of the form. Every other item in this string sits at top 0.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""8"" width=""65"" top=""27"" height=""21"" visible=""0"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description="""" uid=""1"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""OK""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""77"" width=""65"" top=""27"" height=""21"" visible=""0"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description="""" uid=""2"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""Cancel""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' From here the visible buttons are 23 wide and mostly placed 25 apart, which leaves a
        ' 2-pixel gap between them: New at 0, Preview at 25, Open at 50, Save at 75.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""0"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""New Form"" uid=""New"">"
        ' On the toolbar buttons the caption holds the *ICON* marker followed by a relative bitmap
        ' path instead of caption text. The readable name, such as New Form, is in the description
        ' attribute.
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\new.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""25"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Preview Mode"" uid=""Preview"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\PreviewMode.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""50"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Open Form from File"" uid=""Open"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\open.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""75"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Save Form to File"" uid=""Save"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\save.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""100"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Save As to File"" uid=""SaveAs"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\saveas.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""105"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Exit"" uid=""Exit"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\close.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' Line1 is a 1-pixel-wide item of a different type. It sits at 137, in the gap before
        ' Static starts at 150, and marks the boundary between the file functions and the control
        ' buttons.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""100"" left=""137"" width=""1"" top=""0"" height=""21"" visible=""1"" enabled=""1"" from_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description="""" uid=""Line1"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' The control group keeps the 25-pixel step, from Static at 150 to BtnCombo at 500. These
        ' items share type 4 and the same size, so each is told apart only by its uid and icon
        ' path.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""150"" width=""23"" top=""0"" height=""20"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Static"" uid=""Static"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\static.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""175"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Edit Box"" uid=""Edit"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\editText.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""200"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Extended Edit Box"" uid=""ExtEdit"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\extEditText.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""225"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Button"" uid=""Button"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\button.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""250"" width=""23"" top=""0"" height=""20"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Check Box"" uid=""CheckBox"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\checkBox.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""275"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Option Button"" uid=""OptionBtn"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\optionButton.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""300"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Combo Box"" uid=""ComboBox"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\comboBox.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""325"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Pane Combo Box"" uid=""PaneCmbBox"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\paneComboBox.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""350"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Folder"" uid=""Folder"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\folder.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""375"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Matrix"" uid=""Matrix"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\matrix.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""400"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Grid"" uid=""Grid"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\grid.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""425"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Picture Box"" uid=""Picture"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\pictureBox.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""450"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Rectangle"" uid=""Rectangle"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\rectangle.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""475"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Button Link"" uid=""LinkedBtn"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\buttonLink.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""500"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Add Button Combo"" uid=""BtnCombo"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\controls\buttonCombo.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' Line2 sits at 537, between BtnCombo, which ends at 500 + 23 = 523, and AlignLef, which
        ' starts at 550.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""100"" left=""537"" width=""1"" top=""0"" height=""21"" visible=""1"" enabled=""1"" from_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description="""" uid=""Line2"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' The alignment group keeps the same 25-pixel step, with buttons at 550, 575, 600 and 625.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""550"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Align Left"" uid=""AlignLef"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\alignLeft.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""575"" width=""23"" top=""0"" height=""20"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Align Right"" uid=""AlignRig"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\alignRight.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""600"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Align Top"" uid=""AlignTop"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\alignTop.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""625"" width=""23"" top=""0"" height=""20"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description=""Align Bottom"" uid=""AlignBot"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\alignBottom.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' Line3 at 661 falls midway between AlignBot, which ends at 625 + 23 = 648, and Help,
        ' which starts at 675.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""100"" left=""661"" width=""1"" top=""0"" height=""21"" visible=""1"" enabled=""1"" from_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description="""" uid=""Line3"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' Help is the rightmost item and ends at 675 + 23 = 698, inside the 800-pixel form width.
        ' Unlike the other icon buttons, it has an empty description.
        m_sXMLEditor = m_sXMLEditor & "      <Item type=""4"" left=""675"" width=""23"" top=""0"" height=""21"" visible=""1"" enabled=""1"" form_pane=""0"" to_pane=""0"" disp_desc=""0"" right_just=""0"" description="""" uid=""Help"">"
        m_sXMLEditor = m_sXMLEditor & "       <Specific caption=""*ICON*images\toolbar\functions\help.bmp""/>"
        m_sXMLEditor = m_sXMLEditor & "      </Item>"
        ' The closing tags from here unwind the nesting opened at the start, in reverse order:
        ' action, items, form, action, forms, Application. Dropping or reordering any one of them
        ' leaves the markup unbalanced.
        m_sXMLEditor = m_sXMLEditor & "     </action>"
        m_sXMLEditor = m_sXMLEditor & "    </items>"
        m_sXMLEditor = m_sXMLEditor & "   </form>"
        m_sXMLEditor = m_sXMLEditor & "  </action>"
        m_sXMLEditor = m_sXMLEditor & " </forms>"
        m_sXMLEditor = m_sXMLEditor & "</Application>"

    End Sub

    ''' <summary>
    ''' Builds the markup for a blank form: a UTF-16 XML declaration, then one form whose
    ''' dbdatasources, userdatasources, Menus and items sections are all empty, so a form built from
    ''' it starts with no controls.
    ''' </summary>
    Public Sub InitNewFormTmplStr()

        m_sXMLNewTmpl = ""
        ' Unlike the toolbar string, this one begins with an XML declaration that names UTF-16,
        ' the same encoding .NET uses for strings in memory.
        m_sXMLNewTmpl = m_sXMLNewTmpl & "<?xml version=""1.0"" encoding=""UTF-16"" ?>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "<Application>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "   <forms>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "       <action type=""add"">"
        ' The form start tag is split across three fragments. It stays well-formed only because
        ' each following fragment begins with spaces, so title="New Form1" and visible="1" come
        ' out separated by whitespace. Trimming those leading spaces would run the attributes
        ' together.
        m_sXMLNewTmpl = m_sXMLNewTmpl & "           <form appformnumber="""" FormType=""FormEditorType"" type=""0"" BorderStyle=""0"" uid="""" title=""New Form1"""
        ' The outer size of 508 by 337 exceeds the client size on the next fragment, 500 by 310,
        ' by 8 pixels in width and 27 in height. Changing one pair without the other changes that
        ' margin.
        m_sXMLNewTmpl = m_sXMLNewTmpl & "               visible=""1"" default_button="""" pane=""0"" color=""0"" left=""370"" top=""88"" width=""508"" height=""337"""
        ' This fragment ends the form start tag with >, so the datasources, Menus, items,
        ' DataBrowser and Settings elements that follow are children of the form.
        m_sXMLNewTmpl = m_sXMLNewTmpl & "              client_width=""500"" client_height=""310"" AutoManaged=""0"" SupportedModes=""15"" ObjectType="""">"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "              <datasources>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "                  <dbdatasources>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "                      <action type=""add"" />"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "                 </dbdatasources>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "                <userdatasources>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "                    <action type=""add"" />"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "                 </userdatasources>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "            </datasources>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "            <Menus />"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "            <items>"
        ' The items section holds only an empty, self-closing add action, so the new form is
        ' created without any items.
        m_sXMLNewTmpl = m_sXMLNewTmpl & "                 <action type=""add"" />"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "            </items>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "             <DataBrowser />"
        ' The form carries an empty DataBrowser element and a Settings element with Enabled set to
        ' 0. Both elements are present, but neither carries any content.
        m_sXMLNewTmpl = m_sXMLNewTmpl & "             <Settings Enabled=""0"" />"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "         </form>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "      </action>"
        m_sXMLNewTmpl = m_sXMLNewTmpl & "  </forms>"
        ' This closing tag completes the document, and m_sXMLNewTmpl holds the whole document as a
        ' single line with no trailing newline.
        m_sXMLNewTmpl = m_sXMLNewTmpl & "</Application>"
    End Sub

End Module
