' Stand-in of the SAP Business One client's UI API (SAPbouiCOM), not the real one: the events the
' client raises and the enumerations the add-on names, with only the members called.

Namespace SAPbouiCOM

    Public Enum BoEventTypes
        et_CLICK
        et_FORM_CLOSE
    End Enum

    Public Enum BoAppEventTypes
        aet_ShutDown
        aet_ServerTerminition
        aet_LanguageChanged
    End Enum

    ' The numbers are those of the type attribute of the items in a form's XML.
    Public Enum BoFormItemTypes
        it_FOLDER = 99
        it_MATRIX = 127
        it_GRID = 128
    End Enum

    Public Enum BoFormBorderStyle
        fbs_Fixed
        fbs_Sizable
        fbs_SizableToolbox
    End Enum

    Public Enum BoMenuType
        mt_STRING
    End Enum

    Public Interface IItemEvent
        ReadOnly Property FormUID As String
        ReadOnly Property ItemUID As String
        ReadOnly Property EventType As BoEventTypes
        ReadOnly Property BeforeAction As Boolean
        ReadOnly Property Before_Action As Boolean
    End Interface

    Public Class ItemEvent
        Implements IItemEvent

        Public ReadOnly Property FormUID As String Implements IItemEvent.FormUID
        Public ReadOnly Property ItemUID As String Implements IItemEvent.ItemUID
        Public ReadOnly Property EventType As BoEventTypes Implements IItemEvent.EventType
        Public ReadOnly Property BeforeAction As Boolean Implements IItemEvent.BeforeAction, IItemEvent.Before_Action

        Friend Sub New(ByVal sFormUID As String, ByVal sItemUID As String, ByVal nEventType As BoEventTypes, ByVal bBeforeAction As Boolean)
            FormUID = sFormUID
            ItemUID = sItemUID
            EventType = nEventType
            BeforeAction = bBeforeAction
        End Sub
    End Class

    Public Interface IMenuEvent
        ReadOnly Property MenuUID As String
        ReadOnly Property BeforeAction As Boolean
    End Interface

    Public Class MenuEvent
        Implements IMenuEvent

        Public ReadOnly Property MenuUID As String Implements IMenuEvent.MenuUID
        Public ReadOnly Property BeforeAction As Boolean Implements IMenuEvent.BeforeAction

        Friend Sub New(ByVal sMenuUID As String, ByVal bBeforeAction As Boolean)
            MenuUID = sMenuUID
            BeforeAction = bBeforeAction
        End Sub
    End Class

End Namespace
