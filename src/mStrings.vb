''' <summary>
''' The add-on's string table, m_asString(index, language id). Only English is filled in; for any
''' other language entry 1 is empty, so the toolbar keeps its template's descriptions.
''' </summary>
Module mStrings

    ''' <summary>
    ''' This is the second index of m_asString: a lookup gives text only for language id 3, and
    ''' Nothing for any other id up to 99.
    ''' </summary>
    Private Const LANGUAGE_ENGLISH As Integer = 3
    ''' <summary>
    ''' This is the upper bound of the language dimension: ids 0 to 99 are valid, and indexing with
    ''' a higher id throws IndexOutOfRangeException.
    ''' </summary>
    Private Const LAST_LANGUAGE_ID As Integer = 99

    ''' <summary>
    ''' Every entry is Nothing until InitStrings runs. Indexes 0 and 24 are never filled, so they
    ''' stay Nothing even afterwards.
    ''' </summary>
    Public m_asString(29, LAST_LANGUAGE_ID) As String

    ''' <summary>
    ''' This must run before any text is read; running it again only rewrites the same English
    ''' entries.
    ''' </summary>
    Public Sub InitStrings()
        m_asString(1, LANGUAGE_ENGLISH) = "Toolbar"
        m_asString(2, LANGUAGE_ENGLISH) = "New Form"
        m_asString(3, LANGUAGE_ENGLISH) = "Open Form from File"
        m_asString(4, LANGUAGE_ENGLISH) = "Save Form to File"
        m_asString(5, LANGUAGE_ENGLISH) = "Save As to File"
        m_asString(6, LANGUAGE_ENGLISH) = "Add Static"
        m_asString(7, LANGUAGE_ENGLISH) = "Add Edit Box"
        m_asString(8, LANGUAGE_ENGLISH) = "Add Extended Edit Box"
        m_asString(9, LANGUAGE_ENGLISH) = "Add Button"
        m_asString(10, LANGUAGE_ENGLISH) = "Add Check Box"
        m_asString(11, LANGUAGE_ENGLISH) = "Add Option Button"
        m_asString(12, LANGUAGE_ENGLISH) = "Add Combo Box"
        m_asString(13, LANGUAGE_ENGLISH) = "Add Pane Combo Box"
        m_asString(14, LANGUAGE_ENGLISH) = "Add Folder"
        m_asString(15, LANGUAGE_ENGLISH) = "Add Matrix"
        m_asString(16, LANGUAGE_ENGLISH) = "Add Picture Box"
        m_asString(17, LANGUAGE_ENGLISH) = "Add Rectangle"
        m_asString(18, LANGUAGE_ENGLISH) = "Add Button Link"
        m_asString(19, LANGUAGE_ENGLISH) = "Align Left"
        m_asString(20, LANGUAGE_ENGLISH) = "Align Right"
        m_asString(21, LANGUAGE_ENGLISH) = "Align Top"
        m_asString(22, LANGUAGE_ENGLISH) = "Align Bottom"
        m_asString(23, LANGUAGE_ENGLISH) = "Exit"
        ' The tests expect this text as the title of the menuEditor entry, and the next one as the
        ' Help button's description.
        m_asString(25, LANGUAGE_ENGLISH) = "Screen Painter"
        m_asString(26, LANGUAGE_ENGLISH) = "Help"
        m_asString(27, LANGUAGE_ENGLISH) = "Add Button Combo"
        m_asString(28, LANGUAGE_ENGLISH) = "Add Grid"
        m_asString(29, LANGUAGE_ENGLISH) = "Preview Mode"
    End Sub

End Module
