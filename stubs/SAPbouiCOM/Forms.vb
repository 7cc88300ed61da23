' Stand-in of the SAP Business One client's UI API (SAPbouiCOM), not the real one: the client's
' forms as the add-on sees them, kept as the batch XML they were loaded from.
Imports System.Xml

Namespace SAPbouiCOM

    ' Forms and items alike are found by index, or by uid when given a string.
    Public MustInherit Class UidCollection(Of T)
        Friend ReadOnly m_oList As New List(Of T)
        Private ReadOnly m_oUID As Func(Of T, String)

        Protected Sub New(ByVal oUID As Func(Of T, String))
            m_oUID = oUID
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_oList.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Object) As T
            If Not TypeOf Index Is String Then Return m_oList(CInt(Index))
            Item = Find(Index)
            If Item Is Nothing Then Throw New ArgumentException(String.Format("No {0} has uid '{1}'.", GetType(T).Name.ToLower(), Index))
        End Function

        Friend Function Find(ByVal sUID As String) As T
            Return m_oList.Find(Function(oEntry) m_oUID(oEntry) = sUID)
        End Function
    End Class

    Public Class Forms
        Inherits UidCollection(Of Form)

        Friend Sub New()
            MyBase.New(Function(oForm) oForm.UniqueID)
        End Sub

        Public Function GetFormByTypeAndCount(ByVal FormType As String, ByVal FormTypeCount As Integer) As Form
            Return m_oList.FindAll(Function(oForm) oForm.TypeEx = FormType)(FormTypeCount - 1)
        End Function
    End Class

    Public Class Form
        Private ReadOnly m_oApplication As Application
        Private ReadOnly m_oXml As XmlElement

        Public ReadOnly Property UniqueID As String
        Public ReadOnly Property TypeEx As String
        ''' <summary>
        ''' The title is read-only here, while the client's Form.Title can also be set.
        ''' </summary>
        Public ReadOnly Property Title As String
        Public Property Visible As Boolean
        Public ReadOnly Property BorderStyle As BoFormBorderStyle
        Public Property PaneLevel As Integer
        Public ReadOnly Property Items As Items

        Friend Sub New(ByVal oApplication As Application, ByVal oXml As XmlElement)
            m_oApplication = oApplication
            m_oXml = oXml
            UniqueID = oXml.GetAttribute("uid")
            TypeEx = oXml.GetAttribute("FormType")
            Title = oXml.GetAttribute("title")
            Visible = oXml.GetAttribute("visible") = "1"
            BorderStyle = Val(oXml.GetAttribute("BorderStyle"))
            PaneLevel = Val(oXml.GetAttribute("pane"))
            Items = New Items(oXml.SelectNodes(".//*[translate(name(),'ITEM','item')='item']"))
        End Sub

        Public ReadOnly Property Selected As Boolean
            Get
                Return m_oApplication.m_oSelectedForm Is Me
            End Get
        End Property

        ' A before-action answered with BubbleEvent = False keeps the form open. Closing the
        ' selected form selects the newest one left.
        Public Sub Close()
            If Not m_oApplication.RaiseItemEvent(UniqueID, "", BoEventTypes.et_FORM_CLOSE, True) Then Exit Sub
            m_oApplication.Forms.m_oList.Remove(Me)
            If Selected Then m_oApplication.m_oSelectedForm = m_oApplication.Forms.m_oList.LastOrDefault()
            m_oApplication.RaiseItemEvent(UniqueID, "", BoEventTypes.et_FORM_CLOSE, False)
        End Sub

        ' The form as batch XML, element names in lowercase, with its current pane and visibility.
        Public Function GetAsXML() As String
            Dim oDocument As New XmlDocument
            Dim oForm As XmlElement
            oDocument.LoadXml("<Application><forms><action type=""add""/></forms></Application>")
            oForm = Lowered(oDocument, m_oXml)
            oForm.SetAttribute("pane", CStr(PaneLevel))
            oForm.SetAttribute("visible", If(Visible, "1", "0"))
            oDocument.SelectSingleNode("Application/forms/action").AppendChild(oForm)
            Return oDocument.OuterXml
        End Function

        Private Shared Function Lowered(ByVal oDocument As XmlDocument, ByVal oSource As XmlElement) As XmlElement
            Dim oCopy As XmlElement = oDocument.CreateElement(oSource.Name.ToLowerInvariant())
            For Each oAttribute As XmlAttribute In oSource.Attributes
                oCopy.SetAttribute(oAttribute.Name, oAttribute.Value)
            Next
            For Each oChild As XmlNode In oSource.ChildNodes
                If TypeOf oChild Is XmlElement Then oCopy.AppendChild(Lowered(oDocument, oChild))
            Next
            Return oCopy
        End Function

        ' One line of the "forms" command.
        Friend Function Describe() As String
            Describe = String.Format("{0} type={1} title=""{2}"" visible={3} selected={4} border={5} pane={6}", UniqueID, TypeEx, Title, Visible, Selected, BorderStyle, PaneLevel)
            For Each oItem As Item In Items.m_oList
                If TypeOf oItem.Specific Is Matrix Then Describe &= " " & oItem.UniqueID & ".rows=" & oItem.Specific.RowCount
                If TypeOf oItem.Specific Is Grid Then Describe &= " " & oItem.UniqueID & ".rows=" & oItem.Specific.DataTable.Rows.Count
            Next
        End Function
    End Class

    Public Class Items
        Inherits UidCollection(Of Item)

        Friend Sub New(ByVal oNodes As XmlNodeList)
            MyBase.New(Function(oItem) oItem.UniqueID)
            For Each oNode As XmlElement In oNodes
                m_oList.Add(New Item(oNode))
            Next
        End Sub
    End Class

    Public Class Item
        Public ReadOnly Property UniqueID As String
        Public ReadOnly Property Type As BoFormItemTypes
        ' A matrix or a grid, with as many columns as it has column elements; Nothing otherwise.
        Public ReadOnly Property Specific As Object

        Friend Sub New(ByVal oXml As XmlElement)
            Dim oColumns As New Columns(oXml.SelectNodes(".//*[translate(name(),'COLUMN','column')='column']").Count)
            UniqueID = oXml.GetAttribute("uid")
            Type = Val(oXml.GetAttribute("type"))
            ' Only matrices and grids get a Specific here; in the client, every item type has a
            ' specific object, such as an edit text or a button.
            If Type = BoFormItemTypes.it_MATRIX Then Specific = New Matrix(oColumns)
            If Type = BoFormItemTypes.it_GRID Then Specific = New Grid(oColumns)
        End Sub
    End Class

    Public Class Columns
        Public ReadOnly Property Count As Integer

        Friend Sub New(ByVal nCount As Integer)
            Count = nCount
        End Sub
    End Class

    Public Class Matrix
        Public ReadOnly Property Columns As Columns
        ''' <summary>
        ''' Only a count is kept, with no cells, and it can be set directly, unlike the client's
        ''' Matrix.RowCount, which is read-only.
        ''' </summary>
        Public Property RowCount As Integer

        Friend Sub New(ByVal oColumns As Columns)
            Columns = oColumns
        End Sub

        Public Sub AddRow(Optional ByVal RowCount As Integer = 1)
            Me.RowCount += RowCount
        End Sub
    End Class

    Public Class Grid
        Public ReadOnly Property Columns As Columns
        Public ReadOnly Property DataTable As New DataTable

        Friend Sub New(ByVal oColumns As Columns)
            Columns = oColumns
        End Sub
    End Class

    Public Class DataTable
        Public ReadOnly Property Rows As New DataRows
    End Class

    Public Class DataRows
        ''' <summary>
        ''' This is a bare counter that can be set directly; the client's DataTable.Rows.Count is
        ''' read-only, and its rows hold data.
        ''' </summary>
        Public Property Count As Integer

        Public Sub Add(Optional ByVal Count As Integer = 1)
            Me.Count += Count
        End Sub
    End Class

End Namespace
