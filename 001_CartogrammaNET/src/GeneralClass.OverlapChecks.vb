' Tests whether two polylines overlap by turning each into a region, intersecting them and
' checking that the shared area exceeds a small tolerance. If building or intersecting the regions
' fails, it falls back to IsPLineInsideBoundary4. It also tests whether a point lies on a polyline
' within a distance tolerance.
Option Explicit On

Imports System.Math
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors


Partial Friend Class GeneralClass
    Friend Shared Function isPlineInsideBoundary3(ByVal _boundary As Polyline, ByVal _cell As Polyline, _
                                               ByVal _btr As Object, ByVal _trans As Object) As Boolean
        Dim areaCurves As New DBObjectCollection
        Dim areaSubtractCurves As New DBObjectCollection
        Dim areaSearchCurves As New DBObjectCollection
        Dim areaSubtractCurves2 As New DBObjectCollection
        Dim areaRegion As Region = Nothing
        Dim areaRegion2 As Region = Nothing

        areaCurves.Add(_boundary)
        areaSubtractCurves.Add(_cell)

        Try
            areaSearchCurves = Region.CreateFromCurves(areaCurves)
            areaSubtractCurves2 = Region.CreateFromCurves(areaSubtractCurves)
            areaRegion = areaSearchCurves(0)
            areaRegion2 = areaSubtractCurves2(0)
            ' BoolIntersect changes areaRegion in place to the area both shapes share, so two unit
            ' squares overlapping by half their width leave an Area of 0.5.
            areaRegion.BooleanOperation(BooleanOperationType.BoolIntersect, areaRegion2)

            ' Overlaps of 0.001 or less count as none.
            If areaRegion.Area > 0.001 Then
                Return True
            End If
        Catch
            Return IsPLineInsideBoundary4(_boundary, _cell, _btr, _trans)
        Finally
            ' This runs even after the Catch returns, disposing the created regions.
            For Each obj As DBObject In areaSearchCurves
                obj.Dispose()
            Next
            For Each obj As DBObject In areaSubtractCurves2
                obj.Dispose()
            Next
        End Try

        Return False
    End Function
    Friend Shared Function IsPointOnPolyline(ByVal Polyline As Polyline, ByVal Point As Point3d, _
                                    Optional ByVal dist As Double = 0.0001) As Boolean
        ' Passing False measures to the polyline itself, not to its extension.
        If Polyline.GetClosestPointTo(Point, False).DistanceTo(Point) <= dist Then Return True

        Return False
    End Function
End Class
