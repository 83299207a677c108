Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Public Module PropertyGridExtensions
    ''' <summary>
    ''' Set the width of the name part of the PropertyGrid to width. If you don't use reflection, name will be concatenated to value many times, even though the text is clearly visible in another part of the screen.
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <param name="width"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub SetSplitterWidth(ByVal grid As PropertyGrid, ByVal width As Integer)
        ' gridView and MoveSplitterTo are non-public Windows Forms members. If either name is not
        ' found, GetField or GetMethod returns Nothing and a later line throws
        ' NullReferenceException.
        Dim fi As FieldInfo = GetType(PropertyGrid).GetField("gridView", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim mi As MethodInfo = fi.FieldType.GetMethod("MoveSplitterTo", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim obj As Object = fi.GetValue(grid)
        mi.Invoke(obj, New Object() {width})
    End Sub
End Module
