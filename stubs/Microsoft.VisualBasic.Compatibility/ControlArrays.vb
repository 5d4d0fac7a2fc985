' Stand-in for the control arrays of Microsoft.VisualBasic.Compatibility.VB6 (RadioButtonArray,
' TextBoxArray, ToolStripMenuItemArray, GroupBoxArray, PanelArray, ButtonArray): controls numbered
' by SetIndex, reached by index, whose events the array raises with the control as sender.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    ''' <summary>The numbered elements of one array, kept in index order.</summary>
    Public MustInherit Class BaseControlArray(Of T As Class)
        Inherits Component
        Implements ISupportInitialize

        Protected ReadOnly pItems As New SortedDictionary(Of Short, T)

        ''' <summary>Joins the container, as the designers construct it.</summary>
        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        ''' <summary>Makes o element Index and routes its events through the array.</summary>
        Public Sub SetIndex(ByVal o As T, ByVal Index As Short)
            If pItems.ContainsKey(Index) Then Unhook(pItems(Index))
            pItems(Index) = o
            Hook(o)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Short) As T
            Get
                Return pItems(Index)
            End Get
        End Property

        ''' <summary>The index of element o; raises when o is no element.</summary>
        Public Function GetIndex(ByVal o As T) As Short
            For Each lEntry As KeyValuePair(Of Short, T) In pItems
                If lEntry.Value Is o Then Return lEntry.Key
            Next
            Throw New ArgumentException("Object is not an element of this control array.")
        End Function

        Public Function Count() As Short
            Return CShort(pItems.Count)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Routes the events of o to the array's events.</summary>
        Protected Overridable Sub Hook(ByVal o As T)
        End Sub

        Protected Overridable Sub Unhook(ByVal o As T)
        End Sub
    End Class

    Public Class RadioButtonArray
        Inherits BaseControlArray(Of RadioButton)

        Public Event CheckedChanged As EventHandler

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub Hook(ByVal o As RadioButton)
            AddHandler o.CheckedChanged, AddressOf OnCheckedChanged
        End Sub

        Protected Overrides Sub Unhook(ByVal o As RadioButton)
            RemoveHandler o.CheckedChanged, AddressOf OnCheckedChanged
        End Sub

        Private Sub OnCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CheckedChanged(sender, e)
        End Sub
    End Class

    Public Class ButtonArray
        Inherits BaseControlArray(Of Button)

        Public Event Click As EventHandler

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Protected Overrides Sub Hook(ByVal o As Button)
            AddHandler o.Click, AddressOf OnClick
        End Sub

        Protected Overrides Sub Unhook(ByVal o As Button)
            RemoveHandler o.Click, AddressOf OnClick
        End Sub

        Private Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub
    End Class

    ''' <summary>Menu items; element 0 may be a separator, as a list of recent files has.</summary>
    Public Class ToolStripMenuItemArray
        Inherits BaseControlArray(Of ToolStripItem)

        Public Event Click As EventHandler

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        ''' <summary>Makes element Index, a menu item like element 0 (text, visibility as set, enabled,
        ''' checked), and puts it in the menu after the element with the highest index.</summary>
        Public Sub Load(ByVal Index As Short)
            If pItems.ContainsKey(Index) Then Throw New ArgumentException("Control array element " & Index & " already exists.")
            Dim lFirst As ToolStripItem = Me(0)
            Dim lNew As New ToolStripMenuItem(lFirst.Text)
            lNew.Available = lFirst.Available
            lNew.Enabled = lFirst.Enabled
            If TypeOf lFirst Is ToolStripMenuItem Then lNew.Checked = CType(lFirst, ToolStripMenuItem).Checked
            Dim lLast As ToolStripItem = pItems.Values.Last
            lLast.Owner.Items.Insert(lLast.Owner.Items.IndexOf(lLast) + 1, lNew)
            SetIndex(lNew, Index)
        End Sub

        ''' <summary>Takes element Index out of its menu and out of the array.</summary>
        Public Sub Unload(ByVal Index As Short)
            Dim lItem As ToolStripItem = Me(Index)
            Unhook(lItem)
            pItems.Remove(Index)
            If lItem.Owner IsNot Nothing Then lItem.Owner.Items.Remove(lItem)
            lItem.Dispose()
        End Sub

        Protected Overrides Sub Hook(ByVal o As ToolStripItem)
            AddHandler o.Click, AddressOf OnClick
        End Sub

        Protected Overrides Sub Unhook(ByVal o As ToolStripItem)
            RemoveHandler o.Click, AddressOf OnClick
        End Sub

        Private Sub OnClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub
    End Class

    Public Class TextBoxArray
        Inherits BaseControlArray(Of TextBox)

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class

    Public Class GroupBoxArray
        Inherits BaseControlArray(Of GroupBox)

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class

    Public Class PanelArray
        Inherits BaseControlArray(Of Panel)

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub
    End Class
End Namespace
