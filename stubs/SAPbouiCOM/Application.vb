' Stand-in of the SAP Business One client and its UI API (SAPbouiCOM), not a rebuild of either:
' a plain client that holds forms and menus, raises the client's events to the add-on, and takes
' the user's part as typed commands, one a line, on standard input.
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Xml.Linq

Namespace SAPbouiCOM

    Public Class SboGuiApi
        Private m_oApplication As Application

        ' Connecting starts a new client.
        Public Sub Connect(ByVal sConnectionString As String)
            If String.IsNullOrEmpty(sConnectionString) Then Throw New ArgumentException("The connection string is empty.")
            m_oApplication = New Application
        End Sub

        Public Function GetApplication() As Application
            Return m_oApplication
        End Function
    End Class

    Public Class Desktop
        Public ReadOnly Property Width As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
    End Class

    Public Class Application
        Public Event ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        Public Event MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Public Event AppEvent(ByVal EventType As BoAppEventTypes)

        Public ReadOnly Property Forms As New Forms
        Public ReadOnly Property Menus As New Menus(Nothing)
        Public ReadOnly Property Desktop As New Desktop
        Public Property Language As Integer = 3
        Private m_sLastBatchResults As String = "<result />"
        Friend m_oSelectedForm As Form

        ' A new client holds the main menu form and menu 4864. The user's commands are read once
        ' the program's message loop has started, so the add-on is ready for them.
        Public Sub New()
            LoadBatchActions("<Application><forms><action type=""add""><form uid=""169"" FormType=""169"" title=""Main Menu"" visible=""1""/></action></forms></Application>")
            Menus.Add("4864", "", BoMenuType.mt_STRING, 0)
            AddHandler System.Windows.Forms.Application.Idle, AddressOf StartReading
        End Sub

        Private Sub StartReading(ByVal sender As Object, ByVal e As EventArgs)
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf StartReading
            Dim oReader As New Thread(AddressOf ReadCommands)
            oReader.IsBackground = True
            oReader.Start()
        End Sub

        ' Reading stops when the input ends; the program goes on.
        Private Sub ReadCommands()
            Dim sLine As String = Console.ReadLine()
            Do While sLine IsNot Nothing
                If sLine.Trim() <> "" And Not sLine.StartsWith("#") Then
                    Console.WriteLine("> " & sLine)
                    Try
                        Execute(sLine)
                    Catch ex As Exception
                        Console.WriteLine("error: " & ex.Message)
                    End Try
                End If
                sLine = Console.ReadLine()
            Loop
        End Sub

        ' The user's part: one typed command.
        Public Sub Execute(ByVal sCommand As String)
            Dim asWord() As String = sCommand.Trim().Split(New Char() {" "c}, 2)
            Dim sArgument As String = If(asWord.Length > 1, asWord(1).Trim(), "")
            Select Case asWord(0)
                Case "menu"
                    ActivateMenuItem(sArgument)
                Case "click"
                    Dim asUid() As String = sArgument.Split(" "c)
                    If RaiseItemEvent(asUid(0), asUid(1), BoEventTypes.et_CLICK, True) Then
                        RaiseItemEvent(asUid(0), asUid(1), BoEventTypes.et_CLICK, False)
                    End If
                Case "close"
                    Forms.Item(sArgument).Close()
                Case "select"
                    m_oSelectedForm = Forms.Item(sArgument)
                Case "load"
                    LoadBatchActions(File.ReadAllText(sArgument))
                    Console.WriteLine(m_sLastBatchResults)
                Case "language"
                    Language = CInt(sArgument)
                    RaiseEvent AppEvent(BoAppEventTypes.aet_LanguageChanged)
                Case "forms"
                    For Each oForm As Form In Forms.m_oList
                        Console.WriteLine(oForm.Describe())
                    Next
                Case "form"
                    Console.WriteLine(Forms.Item(sArgument).GetAsXML())
                Case "menus"
                    Menus.Print("")
                Case "shutdown"
                    RaiseEvent AppEvent(BoAppEventTypes.aet_ShutDown)
                Case "terminate"
                    RaiseEvent AppEvent(BoAppEventTypes.aet_ServerTerminition)
                Case Else
                    Console.WriteLine("unknown command: " & asWord(0))
            End Select
        End Sub

        ' Adds each form of an "add" action; element names may be in either case. The newest form
        ' is the selected one.
        Public Sub LoadBatchActions(ByRef sXml As String)
            Dim oDocument As New XmlDocument
            Dim oErrors As New XElement("errors")
            Try
                oDocument.LoadXml(sXml)
                For Each oNode As XmlElement In oDocument.SelectNodes("//*[translate(name(),'FORM','form')='form' and ../@type='add']")
                    If Forms.Find(oNode.GetAttribute("uid")) Is Nothing Then
                        m_oSelectedForm = New Form(Me, oNode)
                        Forms.m_oList.Add(m_oSelectedForm)
                    Else
                        oErrors.Add(New XElement("error", New XAttribute("code", "-2"), New XAttribute("descr", "Form uid " & oNode.GetAttribute("uid") & " is already in use")))
                    End If
                Next
            Catch ex As XmlException
                oErrors.Add(New XElement("error", New XAttribute("code", "-1"), New XAttribute("descr", ex.Message)))
            End Try
            m_sLastBatchResults = If(oErrors.HasElements, New XElement("result", oErrors), New XElement("result")).ToString()
        End Sub

        Public Function GetLastBatchResults() As String
            Return m_sLastBatchResults
        End Function

        ''' <summary>
        ''' The uid is not looked up in Menus, so any string raises the menu events; the client's
        ''' ActivateMenuItem throws for a menu it does not have.
        ''' </summary>
        Public Sub ActivateMenuItem(ByVal MenuUID As String)
            Console.WriteLine("menu activated: " & MenuUID)
            Dim bBubbleEvent As Boolean = True
            RaiseEvent MenuEvent(New SAPbouiCOM.MenuEvent(MenuUID, True), bBubbleEvent)
            If bBubbleEvent Then RaiseEvent MenuEvent(New SAPbouiCOM.MenuEvent(MenuUID, False), bBubbleEvent)
        End Sub

        ''' <summary>
        ''' This only writes the text to standard output and returns nothing, whereas the client's
        ''' MessageBox shows a dialog, waits for a button and returns its number.
        ''' </summary>
        Public Sub MessageBox(ByVal Text As String)
            Console.WriteLine("MessageBox: " & Text)
        End Sub

        ' Returns the handlers' answer: False stops what follows the event.
        Friend Function RaiseItemEvent(ByVal sFormUID As String, ByVal sItemUID As String, ByVal nEventType As BoEventTypes, ByVal bBeforeAction As Boolean) As Boolean
            Dim bBubbleEvent As Boolean = True
            RaiseEvent ItemEvent(sFormUID, New SAPbouiCOM.ItemEvent(sFormUID, sItemUID, nEventType, bBeforeAction), bBubbleEvent)
            Return bBubbleEvent
        End Function
    End Class

End Namespace
