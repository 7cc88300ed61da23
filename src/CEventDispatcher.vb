''' <summary>
''' Joins the client's item, menu and application events to the add-on's own events.
''' </summary>
Friend Class CEventDispatcher
    ''' <summary>
    ''' Until setApplication assigns this field, no client event reaches the handlers below.
    ''' Assigning another application moves the Handles clauses onto it and stops the old one's
    ''' events.
    ''' </summary>
    Private WithEvents m_oApplication As SAPbouiCOM.Application

    ''' <summary>
    ''' BubbleEvent is passed on by reference, so a handler that sets it False changes the client's
    ''' own flag. The stub client then skips what follows a before-action, such as closing the form.
    ''' </summary>
    Public Event formClose(ByRef pVal As SAPbouiCOM.IItemEvent, ByRef BubbleEvent As Boolean)
    Public Event itemClicked(ByRef pVal As SAPbouiCOM.IItemEvent, ByRef BubbleEvent As Boolean)
    Public Event menuClick(ByRef pVal As SAPbouiCOM.IMenuEvent, ByRef BubbleEvent As Boolean)
    Public Event languageChanged()
    Public Event shutDown()
    Public Event serverTerminition()

    Public Sub setApplication(ByRef oApplication As SAPbouiCOM.Application)
        m_oApplication = oApplication
    End Sub

    ''' <summary>
    ''' Only form-close and click events go on, and every other item event type is dropped here.
    ''' Both the before-action and the after-action reach the same add-on event.
    ''' </summary>
    Private Sub m_oApplication_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean) Handles m_oApplication.ItemEvent
        Select Case pVal.EventType
            Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                RaiseEvent formClose(pVal, BubbleEvent)
            Case SAPbouiCOM.BoEventTypes.et_CLICK
                RaiseEvent itemClicked(pVal, BubbleEvent)
        End Select
    End Sub

    ''' <summary>
    ''' Menu events are not filtered. In the stub client, menuClick handlers see each activation
    ''' with BeforeAction True and then, unless bubbling was stopped, with False.
    ''' </summary>
    Private Sub m_oApplication_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean) Handles m_oApplication.MenuEvent
        RaiseEvent menuClick(pVal, BubbleEvent)
    End Sub

    Private Sub m_oApplication_AppEvent(ByVal EventType As SAPbouiCOM.BoAppEventTypes) Handles m_oApplication.AppEvent
        Select Case EventType
            Case SAPbouiCOM.BoAppEventTypes.aet_LanguageChanged
                RaiseEvent languageChanged()
            Case SAPbouiCOM.BoAppEventTypes.aet_ShutDown
                RaiseEvent shutDown()
            Case SAPbouiCOM.BoAppEventTypes.aet_ServerTerminition
                RaiseEvent serverTerminition()
        End Select
    End Sub
End Class
