' Computes a box around a set of Object3 shapes, aligned to a given direction. Every object is
' rotated by angles derived from the negated direction, and the axis-aligned extents of the
' rotated objects give the box size and centre. A cuboid of that size is then placed back with the
' inverse transform, and the objects are rotated back.
Imports System.Collections.Generic
Imports System.Xml.Serialization

Public Class OrientedBoundingBox

    Public Property Geometry As Object3

    Public Property Orientation As Vector3

    Public Property Transform As Transform3

    Public Property Size As Vector3

    Public Sub New(objects As IEnumerable(Of Object3), orientation As Vector3)

        Me.Orientation = orientation

        Dim tilt1 As New OrientTiltBackWards(-orientation)

        Dim tilt0 As New OrientTilt(-orientation)
        Dim t As New Transform3
        t.RotateAxis(Vector3.UnitZ, ValrefenUnitConversion.ToRadians(tilt1.Orient))
        t.RotateAxis(Vector3.UnitX, -ValrefenUnitConversion.ToRadians(tilt1.Tilt))

        For Each obj As Object3 In objects
            obj.Transform(t)
        Next
        Dim minimum = Vector3.CalculateMinimum(objects.Select(Function(x) x.Minimum))
        Dim maximum = Vector3.CalculateMaximum(objects.Select(Function(x) x.Maximum))

        Size = maximum - minimum
        Geometry = Object3.CreateCuboid(Size, Vector3.Origin, Nothing)
        Transform = New Transform3(t)
        Transform.TranslateToOrigin(Vector3.MidPoint(maximum, minimum))


        ' objects is enumerated three times, so it must yield the same instances each time for
        ' this loop to undo the rotation.
        For Each obj As Object3 In objects
            obj.Transform(t.Inverse)
        Next
        Geometry.Transform(Transform.Inverse)

    End Sub


End Class
