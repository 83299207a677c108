Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices

''' <summary>
''' The typed data binding of Valrefen.Utilities, for the parts that import Valrefen.UI.
''' </summary>
Public Module ControlBindingsCollectionExtensions

    ''' <summary>
    ''' The property-name lambda is typed over TObjectA and the data-member lambda over TObjectB,
    ''' and all six arguments are passed on unchanged.
    ''' </summary>
    <Extension>
    Public Sub Add(Of TObjectA, TPropertyA, TObjectB, TPropertyB)(bindings As ControlBindingsCollection,
            propertyNameExpression As Expression(Of Func(Of TObjectA, TPropertyA)), dataSource As Object,
            dataMemberExpression As Expression(Of Func(Of TObjectB, TPropertyB)),
            Optional dataSourceUpdateMode As DataSourceUpdateMode = DataSourceUpdateMode.OnValidation,
            Optional formatString As String = Nothing)
        ' Called through its full module name, because an unqualified Add would bind to this same
        ' method and recurse.
        Valrefen.Utilities.ControlBindingsCollectionExtensions.Add(bindings, propertyNameExpression, dataSource, dataMemberExpression, dataSourceUpdateMode, formatString)
    End Sub
End Module
