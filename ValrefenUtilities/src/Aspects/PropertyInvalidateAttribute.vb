' Intercepts writes to a property or field, stores the new value, then calls Invalidate on the
' owning object, which must implement IInvalidatable.
Namespace Aspects
<Serializable()> Public NotInheritable Class PropertyInvalidateAttribute : Inherits PostSharp.Aspects.LocationInterceptionAspect
    Public Overrides Sub OnSetValue(ByVal args As PostSharp.Aspects.LocationInterceptionArgs)
        MyBase.OnSetValue(args)

        Dim target As IInvalidatable = TryCast(args.Instance, IInvalidatable)
        ' The value has already been stored, so the exception comes after the write has taken
        ' effect.
        If (target Is Nothing) Then
            Throw New InvalidCastException("The class must implement IInvalidatable to use the PropertyInvalidateAttribute.")
        End If

        target.Invalidate()
    End Sub
End Class
End Namespace
