Imports System.Linq.Expressions
Imports System.Windows.Forms
Imports System.Reflection

Public Module ControlBindingsCollectionExtensions

    ''' <summary>
    ''' Both lambdas must be plain member access, such as Function(t As TextBox) t.Text.
    ''' Anything else makes GetMemberInfo return Nothing, and reading .Name then throws
    ''' NullReferenceException.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension> _
    Public Sub Add(Of TObjectA, TPropertyA, TObjectB, TPropertyB)(
              bindings As ControlBindingsCollection, propertyNameExpression As Expression(Of Func(Of TObjectA, TPropertyA)),
              dataSource As [Object], dataMemberExpression As Expression(Of Func(Of TObjectB, TPropertyB)),
              Optional dataSourceUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnValidation,
              Optional FormatString As String = Nothing)
        Dim propertyName As String = GetMemberInfo(Of TObjectA, TPropertyA)(propertyNameExpression).Name
        ' Only the last member name is kept, so x.A.B binds to "B", not "A.B".
        Dim dataMember As String = GetMemberInfo(Of TObjectB, TPropertyB)(dataMemberExpression).Name

        Dim b As New Binding(propertyName, dataSource, dataMember)
        ' FormattingEnabled is turned on only when a format string is given.
        If Not String.IsNullOrEmpty(FormatString) Then
            b.FormattingEnabled = True
            b.FormatString = FormatString
        End If
        b.DataSourceUpdateMode = dataSourceUpdateMode
        bindings.Add(b)
        ' Mono's binding follows a data source's XChanged events only: as on .NET, the control also
        ' re-reads the member when the source announces it (an empty name announces every member),
        ' while the binding is in the collection, until the control is disposed.
        Dim source = TryCast(dataSource, System.ComponentModel.INotifyPropertyChanged)
        Dim reread As System.ComponentModel.PropertyChangedEventHandler =
            Sub(sender, e)
                If (String.IsNullOrEmpty(e.PropertyName) OrElse String.Equals(e.PropertyName, dataMember, StringComparison.OrdinalIgnoreCase)) AndAlso b.IsBinding AndAlso bindings.Cast(Of Binding).Contains(b) Then b.ReadValue()
            End Sub
        If source IsNot Nothing Then
            AddHandler source.PropertyChanged, reread
            AddHandler b.BindableComponent.Disposed, Sub() RemoveHandler source.PropertyChanged, reread
        End If
        ' Mono's Clear and Remove leave a removed binding hooked to the control, so it would go on
        ' writing the control's changes to its member: once it has left, it writes and reads nothing,
        ' and its source no longer calls its re-read.
        Dim detach As System.ComponentModel.CollectionChangeEventHandler = Nothing
        detach = Sub(sender, e)
                     If bindings.Cast(Of Binding).Contains(b) Then Return
                     b.DataSourceUpdateMode = DataSourceUpdateMode.Never
                     b.ControlUpdateMode = ControlUpdateMode.Never
                     If source IsNot Nothing Then RemoveHandler source.PropertyChanged, reread
                     RemoveHandler bindings.CollectionChanged, detach
                 End Sub
        AddHandler bindings.CollectionChanged, detach
    End Sub

    ''' <summary>
    ''' This returns Nothing instead of throwing when the body is not a member access.
    ''' </summary>
    Public Function GetMemberInfo(Of TObject, TProperty)(expression As Expression(Of Func(Of TObject, TProperty))) As MemberInfo
        Dim memberExpression As MemberExpression = TryCast(expression.Body, MemberExpression)
        If memberExpression Is Nothing Then
            Return Nothing
        End If

        Return memberExpression.Member
    End Function
End Module
