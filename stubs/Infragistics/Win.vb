' Stand-in for the Infragistics WinForms shared types (namespaces Infragistics.Win and
' Infragistics.Win.UltraWinTabs): appearances, value lists and the enumerations the program uses.
' Appearance settings are kept so the controls can read the few they apply; the rest are accepted.
Imports System.Collections.ObjectModel
Imports System.Drawing

Namespace Infragistics.Win

    ''' <summary>A three-state Boolean. Other values (-1, which a Boolean True becomes) count as "not False".</summary>
    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum HAlign
        [Default]
        Left
        Center
    End Enum

    Public Enum VAlign
        [Default]
        Middle
    End Enum

    Public Enum GradientStyle
        None
        Vertical
        Horizontal
    End Enum

    Public Enum GradientAlignment
        [Default]
        Element
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
        Solid
        Dotted
    End Enum

    Public Enum TextTrimming
        [Default]
        EllipsisCharacter
    End Enum

    Public Enum HeaderStyle
        [Default]
        WindowsXPCommand
    End Enum

    <Flags> Public Enum SpecialKeys
        None = 0
        Shift = 1
        Ctrl = 2
        Alt = 4
    End Enum

    ''' <summary>Font settings of an appearance; an unset size is 0.</summary>
    Public Class FontData
        Public Property Name As String
        Public Property SizeInPoints As Single
        Public Property BoldAsString As String
        Public Property ItalicAsString As String
        Public Property StrikeoutAsString As String
    End Class

    ''' <summary>Colours, alignment and font of a part of a control. Unset colours are Color.Empty.</summary>
    Public Class Appearance
        Public Property BackColor As Color
        Public Property BackColor2 As Color
        Public Property ForeColor As Color
        Public Property BorderColor As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property TextTrimming As TextTrimming
        Public Property TextHAlign As HAlign
        Public Property TextVAlign As VAlign
        Public Property ImageHAlign As HAlign
        Public ReadOnly Property FontData As New FontData

        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property
    End Class

    ''' <summary>One entry of a value list: the stored DataValue and the DisplayText shown for it.</summary>
    Public Class ValueListItem
        Public Property DataValue As Object
        Public Property DisplayText As String

        Friend ReadOnly Property Shown As String
            Get
                Return If(DisplayText, Convert.ToString(DataValue))
            End Get
        End Property
    End Class

    ''' <summary>A named list of items a grid column shows as a drop-down.</summary>
    Public Class ValueList
        Public ReadOnly Property Key As String
        ''' <summary>A grid showing the list follows changes through CollectionChanged.</summary>
        Public ReadOnly Property ValueListItems As New ObservableCollection(Of ValueListItem)

        Public Sub New(key As String)
            Me.Key = key
        End Sub

        ''' <summary>The item whose DataValue has the same text as the value, or Nothing.</summary>
        Friend Function FindByValue(value As Object) As ValueListItem
            Return ValueListItems.FirstOrDefault(Function(i) Convert.ToString(i.DataValue) = Convert.ToString(value))
        End Function

        Friend Function FindByText(text As String) As ValueListItem
            Return ValueListItems.FirstOrDefault(Function(i) i.Shown = text)
        End Function
    End Class

    Public Class ValueListsCollection
        Inherits KeyedCollection(Of String, ValueList)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Overloads Function Add(key As String) As ValueList
            Dim list As New ValueList(key)
            Add(list)
            Return list
        End Function

        Protected Overrides Function GetKeyForItem(item As ValueList) As String
            Return item.Key
        End Function
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinTabs
    Public Enum TabOrientation
        [Default]
        TopLeft
    End Enum

    Public Enum TabLayoutStyle
        [Default]
    End Enum
End Namespace
