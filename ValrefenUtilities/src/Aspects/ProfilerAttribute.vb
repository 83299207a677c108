Imports System.Threading

Namespace Aspects
<Serializable(), PostSharp.Extensibility.MulticastAttributeUsage(PostSharp.Extensibility.MulticastTargets.Method, TargetMemberAttributes:=PostSharp.Extensibility.MulticastAttributes.Instance)> _
Public Class ProfilerAttribute : Inherits PostSharp.Aspects.MethodInterceptionAspect
    Public Overrides Sub OnInvoke(ByVal args As PostSharp.Aspects.MethodInterceptionArgs)
        If ValrefenProfiler.Profiler.Enabled Then
            ' 22-Apr-10: measured performance 2.5 sec vs ~2.3 as a cost of provess that timer and data collector differ from those of system profiler
            Dim km As String = args.Method.MethodHandle.Value.ToString()
            Dim cs As String = args.Method.DeclaringType.FullName + "." + args.Method.Name
            ' 16-May-11 24:45 vs. 19:21 hr:min 0.21 sec per call
            If Not ValrefenProfiler.Profiler Is Nothing Then
                ' Start and Increment run before Proceed, so the timing covers the method body and
                ' every call is counted.
                ValrefenProfiler.Profiler.Start(km, cs)
                ValrefenProfiler.Profiler.Increment(km, cs)
            End If

            Try
                args.Proceed()
            Finally
                If Not ValrefenProfiler.Profiler Is Nothing Then
                    ValrefenProfiler.Profiler.Stop(km)
                End If
            End Try
        Else
            ' With profiling disabled the call passes straight through, untimed and uncounted.
            args.Proceed()
        End If
    End Sub
End Class
End Namespace
