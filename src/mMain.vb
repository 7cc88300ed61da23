''' <summary>
''' The program's entry and what the add-on shares: its folder, its connection to the client, the
''' menu ids of the client's add-control commands and the HTML Help viewer.
''' </summary>
Module mMain

    ' The add-on's folder, ending in a separator.
    Public g_sAppPath As String = IO.Path.GetDirectoryName(GetType(mMain).Assembly.Location) & IO.Path.DirectorySeparatorChar
    Private g_oAddOn As CAddOn

    ' Offsets from menu &HC401 of the client's commands that add a control to the design form.
    Public Const mnu_Static As Integer = 0
    Public Const mnu_Edit As Integer = 1
    Public Const mnu_ExtEdit As Integer = 2
    Public Const mnu_Button As Integer = 3
    Public Const mnu_CheckBox As Integer = 4
    Public Const mnu_OptionBtn As Integer = 5
    Public Const mnu_ComboBox As Integer = 6
    Public Const mnu_PaneCmbBox As Integer = 7
    Public Const mnu_Folder As Integer = 8
    Public Const mnu_Matrix As Integer = 9
    Public Const mnu_Grid As Integer = 10
    Public Const mnu_Picture As Integer = 11
    Public Const mnu_Rectangle As Integer = 12
    Public Const mnu_LinkedBtn As Integer = 13
    Public Const mnu_BtnCombo As Integer = 14

    Public Declare Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As IntPtr, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As Integer

    ' The client starts the add-on with a connection string on its command line; the add-on then
    ' works through the client's events until terminate ends it.
    Public Sub Main()
        g_oAddOn = New CAddOn
        System.Windows.Forms.Application.Run()
    End Sub

    Public Function getCurrentApplication() As SAPbouiCOM.Application
        Dim oSboGuiApi As New SAPbouiCOM.SboGuiApi

        oSboGuiApi.Connect(Environment.GetCommandLineArgs.GetValue(1))
        getCurrentApplication = oSboGuiApi.GetApplication()
    End Function

    Public Sub terminate()
        End
    End Sub

End Module
