Imports System.IO
Imports System.Xml
Imports Xunit

' The add-on and the client share the console and the add-on's modules: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-on as the program does, plays the user in its client, and runs the program
''' itself for what ends or leaves the process.
''' </summary>
Module mTestClient

    Public Function StartAddOn() As SAPbouiCOM.Application
        Return New CAddOn().m_oApplication
    End Function

    ' Runs the user's commands in the client and returns what the client printed.
    Public Function Run(ByVal oClient As SAPbouiCOM.Application, ByVal ParamArray asCommand() As String) As String
        Dim oOutput As New StringWriter
        Dim oConsole As TextWriter = Console.Out
        Console.SetOut(oOutput)
        Try
            For Each sCommand As String In asCommand
                oClient.Execute(sCommand)
            Next
        Finally
            Console.SetOut(oConsole)
        End Try
        Return oOutput.ToString()
    End Function

    Public Function FormXml(ByVal oClient As SAPbouiCOM.Application, ByVal sFormUID As String) As XmlDocument
        FormXml = New XmlDocument
        FormXml.LoadXml(oClient.Forms.Item(sFormUID).GetAsXML())
    End Function

    ' Loads a design form with folders F1 (pane 1) and F2 (pane 2) and the given items.
    Public Sub LoadDesignForm(ByVal oClient As SAPbouiCOM.Application, ByVal sFormUID As String, ByVal sItems As String, Optional ByVal nBorderStyle As SAPbouiCOM.BoFormBorderStyle = SAPbouiCOM.BoFormBorderStyle.fbs_Sizable)
        oClient.LoadBatchActions(String.Format("<Application><forms><action type=""add""><form uid=""{0}"" FormType=""FormEditorType"" BorderStyle=""{1}"" pane=""2""><items><action type=""add"">" &
            "<item uid=""F1"" type=""99""><specific pane=""1""/></item><item uid=""F2"" type=""99""><specific pane=""2""/></item>{2}</action></items></form></action></forms></Application>", sFormUID, CInt(nBorderStyle), sItems))
    End Sub

    ' Runs the program as the client starts it, with the session on its standard input. Returns
    ' its output once it has ended by itself, or Nothing when it still runs after a minute.
    Public Function RunProgram(ByVal sSession As String) As String
        Dim oStart As New ProcessStartInfo("mono", """" & g_sAppPath & "BKScreenPainter.exe"" test-connection")
        oStart.UseShellExecute = False
        oStart.RedirectStandardInput = True
        oStart.RedirectStandardOutput = True
        Using oProgram As Process = Process.Start(oStart)
            Dim oOutput As Task(Of String) = oProgram.StandardOutput.ReadToEndAsync()
            oProgram.StandardInput.Write(sSession)
            oProgram.StandardInput.Close()
            If Not oProgram.WaitForExit(60000) Then
                oProgram.Kill()
                Return Nothing
            End If
            Return oOutput.Result
        End Using
    End Function

End Module
