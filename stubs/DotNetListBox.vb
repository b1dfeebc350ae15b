' Stand-in for DotNetRemoting.DotNetListBox, a third-party list control that 001's configuration
' window uses and that no package serves. It holds a ListBox as InternalListBox whose entries keep
' the added object in their public field item and are drawn in their own colour, the selected one
' on HighLightColor. Only the members that the plug-in calls are here.
Namespace DotNetRemoting

  Public Class DotNetListBox
    Inherits UserControl

    Public ReadOnly InternalListBox As New ListBox
    Public HighLightColor As Color = SystemColors.Highlight
    Public IconImageList As ImageList

    ''' <summary>
    ''' One entry of the list: the object added and the colour its text is drawn in.
    ''' </summary>
    Public Class ListItem
      Public item As Object
      Public Color As Color

      Public Overrides Function ToString() As String
        Return item.ToString()
      End Function
    End Class

    Public Sub New()
      InternalListBox.Dock = DockStyle.Fill
      InternalListBox.IntegralHeight = False
      InternalListBox.DrawMode = DrawMode.OwnerDrawFixed
      AddHandler InternalListBox.DrawItem, AddressOf DrawEntry
      Controls.Add(InternalListBox)
    End Sub

    ' The context menu set on the control is the one shown on its list.
    Public Overrides Property ContextMenu() As ContextMenu
      Get
        Return InternalListBox.ContextMenu
      End Get
      Set(ByVal Value As ContextMenu)
        InternalListBox.ContextMenu = Value
      End Set
    End Property

    Public Sub AddItem(ByVal item As Object, ByVal Color As Color)
      Dim Entry As New ListItem
      Entry.item = item
      Entry.Color = Color
      InternalListBox.Items.Add(Entry)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer)
      InternalListBox.Items.RemoveAt(index)
    End Sub

    Public Sub Clear()
      InternalListBox.Items.Clear()
    End Sub

    Private Sub DrawEntry(ByVal sender As Object, ByVal e As DrawItemEventArgs)
      If e.Index < 0 Then Return
      Dim Entry As ListItem = CType(InternalListBox.Items(e.Index), ListItem)
      Dim Background As Color = InternalListBox.BackColor
      If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then Background = HighLightColor
      Using Fill As New SolidBrush(Background)
        e.Graphics.FillRectangle(Fill, e.Bounds)
      End Using
      Using Text As New SolidBrush(Entry.Color)
        e.Graphics.DrawString(Entry.ToString(), e.Font, Text, e.Bounds.X, e.Bounds.Y)
      End Using
    End Sub

  End Class

End Namespace
