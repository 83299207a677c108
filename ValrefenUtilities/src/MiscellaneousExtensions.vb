Imports System.Collections.Generic
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Public Module MiscellaneousExtensions
    ''' <summary>
    ''' Remove any ToolStripSeparators from the collection that would appear at the very beginning, split two other separators, or the very end.
    ''' </summary>
    ''' <param name="items"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub RemoveUnnecessarySeparators(items As ToolStripItemCollection)
        Dim firstItem As Boolean
        Dim lastSeparator As ToolStripItem
        Dim isSeparator As Boolean

        'Start by making all items visible
        ShowAllSeparators(items)

        firstItem = False
        lastSeparator = Nothing
        ' Separators hidden by an earlier run would be unavailable and skipped, which is why every
        ' separator is shown first. In a run of consecutive separators only the last one is
        ' remembered, so at most one shows between items. Trailing separators are never shown
        ' again.
        For Each item As ToolStripItem In items
            ' Available is tested rather than Visible because Visible reads False whenever the
            ' owning strip is not shown, such as a closed menu. Items hidden on purpose are
            ' skipped entirely.
            If item.Available Then
                isSeparator = TypeOf item Is ToolStripSeparator
                If isSeparator Then
                    'Hide every separator; it is shown again only if a non-separator follows it
                    item.Visible = False
                    'Once a non-separator has been found, remember this separator
                    If firstItem Then lastSeparator = item
                Else
                    If lastSeparator IsNot Nothing Then
                        'This is not a separator and we have a last separator, so we show it
                        lastSeparator.Visible = True
                    Else
                        'This is not a separator and no separator is pending, so set the first item flag
                        firstItem = True
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Show all separators in this collection of items.
    ''' </summary>
    ''' <param name="items"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub ShowAllSeparators(items As ToolStripItemCollection)
        Dim isSeparator As Boolean
        For Each comp As ToolStripItem In items
            isSeparator = TypeOf comp Is ToolStripSeparator
            If isSeparator Then comp.Visible = True
        Next
    End Sub
    ''' <summary>
    ''' Split a list into a number of sub-lists, given the number of desired elements in each.
    ''' Has not been heavily tested.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="list"></param>
    ''' <param name="size">The number of elements of the original list in each split list</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function Split(Of T)(ByVal list As IEnumerable(Of T), ByVal size As Integer) As List(Of IEnumerable(Of T))
        Dim returnVal As New List(Of IEnumerable(Of T))

        'Go through the list and split out every "size" elements into a sub-list
        For i As Integer = 0 To list.Count - 1 Step size
            ' Skip and Take are deferred, so each sub-list re-reads the source when it is
            ' enumerated. Example: 7 items with size 3 give sub-lists of 3, 3 and 1 items.
            returnVal.Add(list.Skip(i).Take(size))
        Next
        Return returnVal
    End Function
    ''' <summary>
    ''' Select an item in a list via circular indexing.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="list"></param>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function CircularItem(Of T)(list As IList(Of T), index As Integer) As T
        'Bound the index and list count
        If index >= list.Count OrElse index < 0 Then index = index Mod list.Count
        ' Mod keeps the sign of the index, so a negative remainder is shifted up. Example: index
        ' -1 in a 5-item list gives -1 Mod 5 = -1, then 4. An empty list always throws
        ' DivideByZeroException.
        If index < 0 Then index += list.Count

        Return list(index)
    End Function
    ''' <summary>
    ''' Returns true if the mouse hover position, within the control's Screen coordinates, falls within the bounds of the control, Windows Client coordinates.
    ''' </summary>
    ''' <param name="c"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function IsMouseWithinControlBounds(ByVal c As Control) As Boolean
        'Get the current location of the mouse within Windows Screen coordinates
        Dim mousePos As Point = Control.MousePosition

        'Convert this point to coordinates within the control
        Dim mouseLocal As Point = c.PointToClient(mousePos)

        'Determine if the point of the mouse relative to the control falls within the bounds of the control
        Return (mouseLocal.X >= 0) AndAlso (mouseLocal.Y >= 0) _
            AndAlso (mouseLocal.X < c.Width) AndAlso (mouseLocal.Y < c.Height)
    End Function
End Module
