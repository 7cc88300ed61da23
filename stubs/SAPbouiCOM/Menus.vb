' Stand-in of the SAP Business One client's UI API (SAPbouiCOM), not the real one: the client's
' menu tree.

Namespace SAPbouiCOM

    Public Class Menus
        Private ReadOnly m_oRoot As Menus
        Private ReadOnly m_oList As New List(Of MenuItem)

        Friend Sub New(ByVal oRoot As Menus)
            m_oRoot = If(oRoot, Me)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_oList.Count
            End Get
        End Property

        ' Finds an entry anywhere below this one.
        Public Function Item(ByVal Index As Object) As MenuItem
            Item = Find(CStr(Index))
            If Item Is Nothing Then Throw New ArgumentException("Menu " & Index & " is not there.")
        End Function

        Private Function Find(ByVal sUID As String) As MenuItem
            For Each oEntry As MenuItem In m_oList
                If oEntry.UID = sUID Then Return oEntry
                Find = oEntry.SubMenus.Find(sUID)
                If Find IsNot Nothing Then Exit Function
            Next
            Return Nothing
        End Function

        ' Refuses a uid that any entry of the client has.
        Public Function Add(ByVal UniqueID As String, ByVal Title As String, ByVal Type As BoMenuType, ByVal Position As Integer) As MenuItem
            If m_oRoot.Find(UniqueID) IsNot Nothing Then Throw New ArgumentException("Menu " & UniqueID & " already exists.")
            Add = New MenuItem(m_oRoot, UniqueID, Title)
            m_oList.Insert(Math.Min(Position, m_oList.Count), Add)
        End Function

        ' The "menus" command.
        Friend Sub Print(ByVal sIndent As String)
            For Each oEntry As MenuItem In m_oList
                Console.WriteLine(sIndent & oEntry.UID & " """ & oEntry.m_sTitle & """" & If(oEntry.Checked, " checked", ""))
                oEntry.SubMenus.Print(sIndent & "  ")
            Next
        End Sub
    End Class

    Public Class MenuItem
        Public ReadOnly Property UID As String
        ''' <summary>
        ''' The title is Friend, not public; the client's MenuItem exposes it as its String
        ''' property.
        ''' </summary>
        Friend ReadOnly m_sTitle As String
        Public Property Checked As Boolean
        Public ReadOnly Property SubMenus As Menus

        Friend Sub New(ByVal oRoot As Menus, ByVal sUID As String, ByVal sTitle As String)
            UID = sUID
            m_sTitle = sTitle
            SubMenus = New Menus(oRoot)
        End Sub
    End Class

End Namespace
