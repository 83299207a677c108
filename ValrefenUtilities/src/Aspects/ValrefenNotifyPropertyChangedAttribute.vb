' Makes an instance raise PropertyChanged when its properties are set, and lets a property declare
' through NotifyWith which other properties' changes should also notify it. Strict multicast
' inheritance carries the aspect to derived classes. At build time CompileTimeInitialize turns
' those declarations into a lookup from a changed property to its dependents. At run time each
' instance setter goes through OnPropertySet, which skips writes that change nothing, stores the
' value, then notifies the property and its dependents through the imported OnPropertyChanged.
Imports System.Reflection

Namespace Aspects
''' <summary>
''' Simple implementation of Notify Property Changed using PostSharp
''' Integrated NotifyWith
''' Was not able to make it part of the PostSharp Toolkit since it is in the early state of development:
''' http://postsharptoolkit.codeplex.com/
''' </summary>
<Serializable(), PostSharp.Aspects.Advices.IntroduceInterface(GetType(System.ComponentModel.INotifyPropertyChanged), OverrideAction:=PostSharp.Aspects.Advices.InterfaceOverrideAction.Fail), PostSharp.Extensibility.MulticastAttributeUsage(PostSharp.Extensibility.MulticastTargets.Class, Inheritance:=PostSharp.Extensibility.MulticastInheritance.Strict)> _
 Public NotInheritable Class ValrefenNotifyPropertyChangedAttribute
    Inherits PostSharp.Aspects.InstanceLevelAspect
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' The import is bound after the aspect's own introductions, so it resolves to the introduced
    ''' OnPropertyChanged. Calling through this delegate lets a derived class's override of that
    ''' virtual method run.
    ''' </summary>
    <PostSharp.Aspects.Advices.ImportMember("OnPropertyChanged", IsRequired:=False, Order:=PostSharp.Aspects.Advices.ImportMemberOrder.AfterIntroductions)> _
    Public OnPropertyChangedMethod As Action(Of String)

    'Fired for every property of the object
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' This is added to the target as a protected virtual method, and the build fails if the class
    ''' already declares one.
    ''' </summary>
    <PostSharp.Aspects.Advices.IntroduceMember(Visibility:=PostSharp.Reflection.Visibility.Family, IsVirtual:=True, OverrideAction:=PostSharp.Aspects.Advices.MemberOverrideAction.Fail)> _
    Public Sub OnPropertyChanged(ByVal propertyName As String)
        ' The sender is the target object, not the aspect instance.
        RaiseEvent PropertyChanged(Me.Instance, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Keyed by a property named in some NotifyWith. Each value lists the properties that carry
    ''' that NotifyWith.
    ''' </summary>
    Private Dependencies As Dictionary(Of String, List(Of String))

    Public Overrides Sub CompileTimeInitialize(ByVal type As Type, ByVal aspectInfo As PostSharp.Aspects.AspectInfo)
        Dependencies = New Dictionary(Of String, List(Of String))()
        For Each prop As PropertyInfo In type.GetProperties()
            ' Example: FullName with NotifyWith("First", "Last") gives Dependencies("First") =
            ' [FullName] and Dependencies("Last") = [FullName].
            For Each item As String In prop.GetCustomAttributes(GetType(NotifyWith), True) _
                .Cast(Of NotifyWith)() _
                .SelectMany(Function(attribute) attribute.NotifyWithProperties)

                If Not Dependencies.ContainsKey(item) Then
                    Dependencies(item) = New List(Of String)()
                End If
                Dependencies(item).Add(prop.Name)
            Next
        Next

        MyBase.CompileTimeInitialize(type, aspectInfo)
    End Sub

    'OnLocationSetValueAdvice applies on the setproperty method for the property but ignores properties which have been set to the same value
    <PostSharp.Aspects.Advices.OnLocationSetValueAdvice(), _
        PostSharp.Aspects.Advices.MulticastPointcut(Targets:=PostSharp.Extensibility.MulticastTargets.Property, Attributes:=PostSharp.Extensibility.MulticastAttributes.Instance Or PostSharp.Extensibility.MulticastAttributes.NonAbstract)> _
    Public Sub OnPropertySet(ByVal args As PostSharp.Aspects.LocationInterceptionArgs)
        Dim actualValue As Object = args.Value
        ' When both values are Nothing the write is treated as unchanged, so nothing is stored and
        ' no event is raised.
        If actualValue Is Nothing AndAlso args.GetCurrentValue() Is Nothing Then
            Return
        End If

        ' Only value types are compared. A reference-type value is always written and notified
        ' unless it and the current value are both Nothing.
        If actualValue IsNot Nothing AndAlso _
            actualValue.GetType().IsValueType AndAlso _
            actualValue = args.GetCurrentValue() Then Return

        args.ProceedSetValue()

        ' The property's own event comes first, then one event per dependent, in the order the
        ' properties were scanned.
        OnPropertyChangedMethod.Invoke(args.Location.Name)
        Dim dependentProperties As List(Of String) = Nothing
        Dependencies.TryGetValue(args.Location.Name, dependentProperties)
        ' A property that no NotifyWith names has no entry and raises only its own event.
        If dependentProperties Is Nothing Then
            Return
        End If

        For Each prop As String In dependentProperties
            OnPropertyChangedMethod.Invoke(prop)
        Next
    End Sub
End Class

<AttributeUsage(AttributeTargets.Property)> _
    Public Class NotifyWith : Inherits System.Attribute
    Private _NotifyWithProperties As String()

    ''' <summary>
    ''' ParamArray lets one attribute list several property names.
    ''' </summary>
    Public Sub New(ByVal ParamArray notifyWithProperties As String())
        _NotifyWithProperties = notifyWithProperties
    End Sub

    Public ReadOnly Property NotifyWithProperties() As IEnumerable(Of String)
        Get
            Return _NotifyWithProperties
        End Get
    End Property
End Class
End Namespace
