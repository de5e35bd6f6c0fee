' Stand-in for Office's object library (Microsoft.Office.Core) where no Office is installed:
' only the command bar members that the add-in's Connect.vb calls, plus the enumeration the
' host stand-in (stubs/OfficeHost) uses to show the bars.
Namespace Microsoft.Office.Core

    Public Enum MsoBarPosition
        msoBarTop = 1
    End Enum

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonIconAndCaption = 3
    End Enum

    ''' <summary>The host's collection of command bars.</summary>
    Public Class CommandBars
        Implements IEnumerable(Of CommandBar)

        Private ReadOnly m_bars As New List(Of CommandBar)

        ''' <summary>
        ''' Position is ignored in this stub, whereas Office uses it to place the new bar.
        ''' </summary>
        Public Function Add(ByVal Name As String, ByVal Position As MsoBarPosition) As CommandBar
            Dim bar As New CommandBar(Me, Name)
            m_bars.Add(bar)
            Return bar
        End Function

        Friend Sub Remove(ByVal bar As CommandBar)
            m_bars.Remove(bar)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of CommandBar) Implements IEnumerable(Of CommandBar).GetEnumerator
            Return m_bars.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Private ReadOnly m_parent As CommandBars

        Public ReadOnly Property Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls

        Friend Sub New(ByVal parent As CommandBars, ByVal name As String)
            m_parent = parent
            Me.Name = name
        End Sub

        Public Sub Delete()
            m_parent.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable(Of CommandBarButton)

        Private ReadOnly m_controls As New List(Of CommandBarButton)

        ''' <summary>
        ''' Type is ignored here and a CommandBarButton always results, whereas Office creates a
        ''' control of the requested type.
        ''' </summary>
        Public Function Add(ByVal Type As MsoControlType) As CommandBarButton
            Dim button As New CommandBarButton
            m_controls.Add(button)
            Return button
        End Function

        Public Function GetEnumerator() As IEnumerator(Of CommandBarButton) Implements IEnumerable(Of CommandBarButton).GetEnumerator
            Return m_controls.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class CommandBarButton
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Public Property Caption As String
        Public Property Style As MsoButtonStyle
        Public Property Tag As String
        Public Property Visible As Boolean
        ''' <summary>The button's face, set by PasteFace from the clipboard's image.</summary>
        Public Property Picture As System.Drawing.Image

        Public Sub PasteFace()
            Picture = System.Windows.Forms.Clipboard.GetImage()
        End Sub

        ''' <summary>Does what a click on the button does: raises Click.</summary>
        Public Sub Execute()
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class

End Namespace
