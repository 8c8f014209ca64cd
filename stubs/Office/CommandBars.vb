' Stand-in for Microsoft Office's command bar library (office.dll, namespace Microsoft.Office.Core), which no
' package registry serves. Only the members the add-in calls, backed by Windows Forms: the host window's menu
' bar is a MenuStrip, each toolbar a ToolStrip docked in a ToolStripContainer panel.
Namespace Microsoft.Office.Core

    Public Enum MsoBarPosition
        msoBarLeft = 0
        msoBarTop = 1
        msoBarRight = 2
        msoBarBottom = 3
        msoBarFloating = 4
    End Enum

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlComboBox = 4
        msoControlPopup = 10
    End Enum

    Public Enum MsoComboStyle
        msoComboNormal = 0
    End Enum

    ''' <summary>The host's command bars: Item(1) is the menu bar, Add makes a toolbar.</summary>
    Public Class CommandBars
        Private m_colBars As New List(Of CommandBar)
        Private m_oContainer As ToolStripContainer

        Public Sub New(ByVal oMenuBar As MenuStrip, ByVal oContainer As ToolStripContainer)
            m_oContainer = oContainer
            m_colBars.Add(New CommandBar("MenuBar", oMenuBar, Nothing))
        End Sub

        ''' <summary>A bar by 1-based index or by name (case ignored); Nothing for an unknown name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    Return m_colBars.Find(Function(oBar) String.Equals(oBar.m_sName, CStr(Index), StringComparison.OrdinalIgnoreCase))
                End If
                Return m_colBars(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>A new toolbar, hidden as in Office until Visible is set, in the top panel.</summary>
        Public Function Add(ByVal Name As String) As CommandBar
            Dim oBar As New CommandBar(Name, New ToolStrip With {.Name = Name, .Text = Name, .Dock = DockStyle.None}, m_oContainer)
            oBar.Visible = False
            m_colBars.Add(oBar)
            Return oBar
        End Function
    End Class

    Public Class CommandBar
        Friend m_sName As String
        Private m_oStrip As ToolStrip
        Private m_oContainer As ToolStripContainer
        Private m_oControls As CommandBarControls
        Private m_Position As MsoBarPosition = MsoBarPosition.msoBarTop
        Private m_RowIndex As Integer
        Private m_Left As Integer
        Private m_Top As Integer
        Private m_bVisible As Boolean = True

        Friend Sub New(ByVal sName As String, ByVal oStrip As ToolStrip, ByVal oContainer As ToolStripContainer)
            m_sName = sName
            m_oStrip = oStrip
            m_oContainer = oContainer
            m_oControls = New CommandBarControls(oStrip.Items, TypeOf oStrip Is MenuStrip)
            Place()
        End Sub

        Public ReadOnly Property Controls() As CommandBarControls
            Get
                Return m_oControls
            End Get
        End Property

        ''' <summary>The docking side the bar is in now (the user may have dragged it).</summary>
        Public Property Position() As MsoBarPosition
            Get
                If Not m_oContainer Is Nothing AndAlso m_Position <> MsoBarPosition.msoBarFloating Then
                    For Each lngPosition As MsoBarPosition In New MsoBarPosition() {MsoBarPosition.msoBarLeft, MsoBarPosition.msoBarTop, MsoBarPosition.msoBarRight, MsoBarPosition.msoBarBottom}
                        If m_oStrip.Parent Is Panel(lngPosition) Then Return lngPosition
                    Next
                End If
                Return m_Position
            End Get
            Set(ByVal Value As MsoBarPosition)
                m_Position = Value
                Place()
            End Set
        End Property

        ''' <summary>The 0-based row of the bar in its docking panel.</summary>
        Public Property RowIndex() As Integer
            Get
                Dim oPanel As ToolStripPanel = TryCast(m_oStrip.Parent, ToolStripPanel)
                If Not oPanel Is Nothing Then
                    For i As Integer = 0 To oPanel.Rows.Length - 1
                        If Array.IndexOf(oPanel.Rows(i).Controls, m_oStrip) >= 0 Then Return i
                    Next
                End If
                Return m_RowIndex
            End Get
            Set(ByVal Value As Integer)
                m_RowIndex = Value
                Place()
            End Set
        End Property

        Public Property Left() As Integer
            Get
                Return m_oStrip.Left
            End Get
            Set(ByVal Value As Integer)
                m_Left = Value
                Place()
            End Set
        End Property

        Public Property Top() As Integer
            Get
                Return m_oStrip.Top
            End Get
            Set(ByVal Value As Integer)
                m_Top = Value
                Place()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_bVisible
            End Get
            Set(ByVal Value As Boolean)
                m_bVisible = Value
                ' Mono keeps a docked bar at the width it had when placed, so it is sized to its items here.
                m_oStrip.Size = m_oStrip.PreferredSize
                m_oStrip.Visible = Value
            End Set
        End Property

        Private Function Panel(ByVal lngPosition As MsoBarPosition) As ToolStripPanel
            Select Case lngPosition
                Case MsoBarPosition.msoBarLeft
                    Return m_oContainer.LeftToolStripPanel
                Case MsoBarPosition.msoBarRight
                    Return m_oContainer.RightToolStripPanel
                Case MsoBarPosition.msoBarBottom
                    Return m_oContainer.BottomToolStripPanel
                Case Else
                    Return m_oContainer.TopToolStripPanel
            End Select
        End Function

        ''' <summary>Docks a toolbar per Position, in row RowIndex, moved along the row by Left (or Top
        ''' for a side bar); a floating bar goes into the top panel at Left, Top. Mono's panel
        ''' ignores the row and keeps the bar where Location puts it.</summary>
        Private Sub Place()
            Dim oPanel As ToolStripPanel

            If m_oContainer Is Nothing Then Exit Sub
            oPanel = Panel(m_Position)
            If m_Position = MsoBarPosition.msoBarFloating Then
                oPanel.Join(m_oStrip, m_Left, m_Top)
            Else
                oPanel.Join(m_oStrip, Math.Min(Math.Max(m_RowIndex, 0), oPanel.Rows.Length))
                If m_Position = MsoBarPosition.msoBarLeft OrElse m_Position = MsoBarPosition.msoBarRight Then
                    m_oStrip.Location = New Drawing.Point(0, m_Top)
                Else
                    m_oStrip.Location = New Drawing.Point(m_Left, 0)
                End If
            End If
        End Sub
    End Class

    ''' <summary>The controls of a bar or of a popup, in the order added.</summary>
    Public Class CommandBarControls
        Private m_colItems As ToolStripItemCollection
        Private m_bMenu As Boolean
        Private m_colControls As New List(Of CommandBarControl)

        Friend Sub New(ByVal colItems As ToolStripItemCollection, ByVal bMenu As Boolean)
            m_colItems = colItems
            m_bMenu = bMenu
        End Sub

        ''' <summary>Appends a button, combo box or popup; in a menu a button or popup is a menu item.</summary>
        Public Function Add(ByVal Type As MsoControlType) As CommandBarControl
            Dim oControl As CommandBarControl

            Select Case Type
                Case MsoControlType.msoControlComboBox
                    oControl = New CommandBarComboBox(New ToolStripComboBox, Me)
                Case MsoControlType.msoControlPopup
                    oControl = New CommandBarPopup(If(m_bMenu, CType(New ToolStripMenuItem, ToolStripDropDownItem), New ToolStripDropDownButton), Me)
                Case Else
                    oControl = New CommandBarButton(If(m_bMenu, CType(New ToolStripMenuItem, ToolStripItem), New ToolStripButton), Me)
            End Select
            m_colItems.Add(oControl.m_oItem)
            m_colControls.Add(oControl)
            Return oControl
        End Function

        ''' <summary>A control by 1-based index or by caption (& and case ignored); Nothing for an unknown caption.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then
                    Return m_colControls.Find(Function(oControl) String.Equals(Replace(oControl.Caption, "&", ""), Replace(CStr(Index), "&", ""), StringComparison.OrdinalIgnoreCase))
                End If
                Return m_colControls(CInt(Index) - 1)
            End Get
        End Property

        Friend Sub Remove(ByVal oControl As CommandBarControl)
            m_colControls.Remove(oControl)
            m_colItems.Remove(oControl.m_oItem)
            oControl.m_oItem.Dispose()
        End Sub
    End Class

    ''' <summary>Base of every control. Execute is raised when the user clicks it (or picks in a combo);
    ''' the host's command bar events listen to it.</summary>
    Public Class CommandBarControl
        Friend m_oItem As ToolStripItem
        Private m_oOwner As CommandBarControls
        Private m_sCaption As String = ""
        Private m_sTooltipText As String = ""
        Private m_sParameter As String = ""
        Private m_sDescriptionText As String = ""
        Private m_lngFaceId As Integer

        Public Event Execute(ByVal Ctrl As CommandBarControl)

        Friend Sub New(ByVal oItem As ToolStripItem, ByVal oOwner As CommandBarControls)
            m_oItem = oItem
            m_oOwner = oOwner
            If Not TypeOf oItem Is ToolStripComboBox Then AddHandler oItem.Click, AddressOf Item_Click
        End Sub

        Protected Overridable Sub Item_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Execute(Me)
        End Sub

        Public Property Caption() As String
            Get
                Return m_sCaption
            End Get
            Set(ByVal Value As String)
                m_sCaption = Value
                ShowText()
            End Set
        End Property

        Public Property TooltipText() As String
            Get
                Return m_sTooltipText
            End Get
            Set(ByVal Value As String)
                m_sTooltipText = Value
                ShowText()
            End Set
        End Property

        Public Property Parameter() As String
            Get
                Return m_sParameter
            End Get
            Set(ByVal Value As String)
                m_sParameter = Value
            End Set
        End Property

        Public Property DescriptionText() As String
            Get
                Return m_sDescriptionText
            End Get
            Set(ByVal Value As String)
                m_sDescriptionText = Value
            End Set
        End Property

        ''' <summary>Kept only; there is no button art, so a button shows its caption or tooltip text.</summary>
        Public Property FaceId() As Integer
            Get
                Return m_lngFaceId
            End Get
            Set(ByVal Value As Integer)
                m_lngFaceId = Value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return m_oItem.Enabled
            End Get
            Set(ByVal Value As Boolean)
                m_oItem.Enabled = Value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_oItem.Available
            End Get
            Set(ByVal Value As Boolean)
                m_oItem.Available = Value
            End Set
        End Property

        Public Sub Delete()
            m_oOwner.Remove(Me)
        End Sub

        Private Sub ShowText()
            If Not TypeOf m_oItem Is ToolStripComboBox Then m_oItem.Text = If(m_sCaption <> "", m_sCaption, m_sTooltipText)
            m_oItem.ToolTipText = If(m_sTooltipText <> "", m_sTooltipText, Replace(m_sCaption, "&", ""))
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal oItem As ToolStripItem, ByVal oOwner As CommandBarControls)
            MyBase.New(oItem, oOwner)
        End Sub

        Protected Overrides Sub Item_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim bCancelDefault As Boolean
            RaiseEvent Click(Me, bCancelDefault)
            MyBase.Item_Click(sender, e)
        End Sub
    End Class

    Public Class CommandBarComboBox
        Inherits CommandBarControl
        Private m_oCombo As ToolStripComboBox
        Private m_bSetting As Boolean
        Private m_Style As MsoComboStyle

        Public Event Change(ByVal Ctrl As CommandBarComboBox)

        Friend Sub New(ByVal oCombo As ToolStripComboBox, ByVal oOwner As CommandBarControls)
            MyBase.New(oCombo, oOwner)
            m_oCombo = oCombo
            m_oCombo.DropDownStyle = ComboBoxStyle.DropDownList
            AddHandler oCombo.SelectedIndexChanged, AddressOf Combo_SelectedIndexChanged
        End Sub

        ''' <summary>A choice made by the user, not one set through ListIndex, raises Change and Execute.</summary>
        Private Sub Combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            If m_bSetting Then Exit Sub
            RaiseEvent Change(Me)
            Item_Click(sender, e)
        End Sub

        ''' <summary>Adds an entry, at the 1-based Index when one is given.</summary>
        Public Sub AddItem(ByVal Text As String, Optional ByVal Index As Object = Nothing)
            If Index Is Nothing OrElse TypeOf Index Is System.Reflection.Missing Then
                m_oCombo.Items.Add(Text)
            Else
                m_oCombo.Items.Insert(CInt(Index) - 1, Text)
            End If
        End Sub

        ''' <summary>The 1-based index of the chosen entry, 0 for none.</summary>
        Public Property ListIndex() As Integer
            Get
                Return m_oCombo.SelectedIndex + 1
            End Get
            Set(ByVal Value As Integer)
                m_bSetting = True
                Try
                    m_oCombo.SelectedIndex = Value - 1
                Finally
                    m_bSetting = False
                End Try
            End Set
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return m_oCombo.Text
            End Get
        End Property

        Public Property Width() As Integer
            Get
                Return m_oCombo.Width
            End Get
            Set(ByVal Value As Integer)
                m_oCombo.Width = Value
            End Set
        End Property

        Public Property DropDownWidth() As Integer
            Get
                Return m_oCombo.DropDownWidth
            End Get
            Set(ByVal Value As Integer)
                m_oCombo.DropDownWidth = Value
            End Set
        End Property

        ''' <summary>Kept only; the list is always a drop-down list.</summary>
        Public Property Style() As MsoComboStyle
            Get
                Return m_Style
            End Get
            Set(ByVal Value As MsoComboStyle)
                m_Style = Value
            End Set
        End Property
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl
        Private m_oControls As CommandBarControls

        Friend Sub New(ByVal oItem As ToolStripDropDownItem, ByVal oOwner As CommandBarControls)
            MyBase.New(oItem, oOwner)
            m_oControls = New CommandBarControls(oItem.DropDownItems, True)
        End Sub

        Public ReadOnly Property Controls() As CommandBarControls
            Get
                Return m_oControls
            End Get
        End Property
    End Class

End Namespace
