' Stand-in for the Infragistics tab control (namespace Infragistics.Win.UltraWinTabControl): a row of
' tab headers drawn across the top; the selected tab's page fills the rest. Changing the tab, by a
' click or by setting SelectedTab, raises SelectedTabChanging (cancellable) and SelectedTabChanged;
' the first tab's SelectedTabChanged is raised when the control is first shown.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinTabControl
    ''' <summary>
    ''' Only the Default member exists in this stub. The library's ViewStyle enumeration also has
    ''' named styles, so code that sets any of them will not compile against this stub.
    ''' </summary>
    Public Enum ViewStyle
        [Default]
    End Enum

    Public Enum NavigationStyle
        [Default]
    End Enum

    ''' <summary>The panel holding one tab's controls.</summary>
    Public Class UltraTabPageControl
        Inherits Panel
    End Class

    ''' <summary>The panel for controls shared by all tabs (none are placed on it here; it stays hidden).</summary>
    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class UltraTab
        Friend Owner As UltraTabControl
        Private enabledValue As Boolean = True
        Public Property Text As String = ""
        Public Property TabPage As UltraTabPageControl
        Public Property FixedWidth As Integer

        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.Tabs.IndexOf(Me))
            End Get
        End Property

        ''' <summary>A disabled tab cannot be chosen with the mouse.</summary>
        Public Property Enabled As Boolean
            Get
                Return enabledValue
            End Get
            Set(value As Boolean)
                enabledValue = value
                Owner?.Invalidate()
            End Set
        End Property
    End Class

    Public Class UltraTabsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraTab)
        Private ReadOnly owner As UltraTabControl

        Friend Sub New(owner As UltraTabControl)
            Me.owner = owner
        End Sub

        Public Sub AddRange(tabs As UltraTab())
            For Each tab As UltraTab In tabs
                Add(tab)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As UltraTab)
            item.Owner = owner
            MyBase.InsertItem(index, item)
            owner.TabsChanged()
        End Sub
    End Class

    Public Class SelectedTabChangingEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property Tab As UltraTab

        Public Sub New(tab As UltraTab)
            Me.Tab = tab
        End Sub
    End Class

    Public Class SelectedTabChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Tab As UltraTab
        Public ReadOnly Property PreviousSelectedTab As UltraTab

        Public Sub New(tab As UltraTab, previous As UltraTab)
            Me.Tab = tab
            PreviousSelectedTab = previous
        End Sub
    End Class

    Public Class UltraTabControl
        Inherits Control
        Implements ISupportInitialize

        Private selected As UltraTab
        Private announced As Boolean
        Private requests As Integer
        Public Event SelectedTabChanging As EventHandler(Of SelectedTabChangingEventArgs)
        Public Event SelectedTabChanged As EventHandler(Of SelectedTabChangedEventArgs)
        Public ReadOnly Property Tabs As UltraTabsCollection
        Public Property SharedControlsPage As UltraTabSharedControlsPage
        Public Property Appearance As New Appearance
        Public Property TabHeaderAreaAppearance As New Appearance
        Public Property SelectedTabAppearance As New Appearance
        Public Property ViewStyle As ViewStyle
        Public Property NavigationStyle As NavigationStyle
        Public Property TabOrientation As UltraWinTabs.TabOrientation
        Public Property TabLayoutStyle As UltraWinTabs.TabLayoutStyle
        ''' <summary>Height of the header row when TabSize.Height is set; widths come from the tabs.</summary>
        Public Property TabSize As Size

        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        ''' <summary>Setting a tab raises SelectedTabChanging; the change is dropped when a handler cancels
        ''' it or sets SelectedTab itself. Then the page is shown and SelectedTabChanged is raised.</summary>
        Public Property SelectedTab As UltraTab
            Get
                Return selected
            End Get
            Set(value As UltraTab)
                requests += 1
                If value Is Nothing OrElse value Is selected Then Return
                Dim before = selected, request = requests
                Dim changing As New SelectedTabChangingEventArgs(value)
                RaiseEvent SelectedTabChanging(Me, changing)
                If changing.Cancel OrElse requests <> request Then Return
                selected = value
                ArrangePages()
                announced = True
                RaiseEvent SelectedTabChanged(Me, New SelectedTabChangedEventArgs(value, before))
            End Set
        End Property

        Friend Sub TabsChanged()
            If selected Is Nothing Then selected = Tabs(0)
            ArrangePages()
        End Sub

        Private ReadOnly Property HeaderHeight As Integer
            Get
                Return If(TabSize.Height > 0, TabSize.Height, Font.Height + 10)
            End Get
        End Property

        Private Function HeaderRect(tab As UltraTab) As Rectangle
            Dim x = 2
            For Each t In Tabs
                Dim w = If(t.FixedWidth > 0, t.FixedWidth, TextRenderer.MeasureText(t.Text, Font).Width + 24)
                If t Is tab Then Return New Rectangle(x, 2, w, HeaderHeight - 2)
                x += w + 2
            Next
            Return Rectangle.Empty
        End Function

        ''' <summary>Shows the selected tab's page below the headers and hides the others.</summary>
        Private Sub ArrangePages()
            For Each tab As UltraTab In Tabs
                If tab.TabPage Is Nothing Then Continue For
                If tab Is selected Then
                    tab.TabPage.Bounds = New Rectangle(1, HeaderHeight + 1, Math.Max(0, Width - 2), Math.Max(0, Height - HeaderHeight - 2))
                    tab.TabPage.Visible = True
                    tab.TabPage.BringToFront()
                Else
                    tab.TabPage.Visible = False
                End If
            Next
            If SharedControlsPage IsNot Nothing Then SharedControlsPage.Visible = False
            Invalidate()
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ArrangePages()
            If Not announced AndAlso selected IsNot Nothing Then
                announced = True
                RaiseEvent SelectedTabChanged(Me, New SelectedTabChangedEventArgs(selected, Nothing))
            End If
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            ArrangePages()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim hit = Tabs.FirstOrDefault(Function(t) HeaderRect(t).Contains(e.Location))
            If hit IsNot Nothing AndAlso hit.Enabled Then SelectedTab = hit
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.FillRectangle(SystemBrushes.Control, 0, 0, Width, HeaderHeight)
            Dim selBack = If(SelectedTabAppearance.BackColor.IsEmpty, SystemColors.Window, SelectedTabAppearance.BackColor)
            Using bold As New Font(Font, FontStyle.Bold)
                For Each tab As UltraTab In Tabs
                    Dim r = HeaderRect(tab)
                    Using back As New SolidBrush(If(tab Is selected, selBack, SystemColors.ControlLight))
                        g.FillRectangle(back, r)
                    End Using
                    g.DrawRectangle(SystemPens.ControlDark, r)
                    TextRenderer.DrawText(g, tab.Text, If(tab Is selected, bold, Font), r,
                        If(tab.Enabled, SystemColors.ControlText, SystemColors.GrayText),
                        TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                Next
            End Using
            g.DrawRectangle(SystemPens.ControlDark, 0, HeaderHeight, Width - 1, Height - HeaderHeight - 1)
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub. Tabs added while initializing are
        ''' arranged at once through TabsChanged, and the first tab is selected then, although
        ''' ISupportInitialize exists so that a control can hold such work back until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
