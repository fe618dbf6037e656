' Wraps Solid Edge COM calls that work with coordinate systems. It can find a part's coordinate
' system by name, either in a part document or through an assembly occurrence, and it can create a
' coordinate system at a circular edge. It can also tie the coordinate systems of two occurrences
' together with assembly relations, either on all three planes or on one axis plus an angle. Each
' method releases the COM references it obtains through ReleaseCOM. The lookups hand back the
' found coordinate system without releasing it, so the caller owns that reference.
' CreateCoordSystemAtCircle leaves the new feature in the document but returns only a Boolean.
Imports System.Reflection

Namespace Model
    Public NotInheritable Class SECoordinateSystems

        ''' <summary>
        ''' Subassembly occurrences return Nothing without opening any document. Otherwise the
        ''' occurrence's document is treated as a part and the search is passed to
        ''' GetPartCoordSystemByName. The document reference is released afterwards, but the
        ''' returned coordinate system stays alive for the caller.
        ''' </summary>
        Public Shared Function GetPartOccCoordSystemByName(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal CoorSystemName As String) As SolidEdgePart_VALRETIA.CoordinateSystem
            If Occ.Subassembly Then Return Nothing

            Dim oPartDoc As SolidEdgePart_VALRETIA.PartDocument = Occ.OccurrenceDocument
            Dim oCoordSystem As SolidEdgePart_VALRETIA.CoordinateSystem = GetPartCoordSystemByName(oPartDoc, CoorSystemName)
            ReleaseCOM(oPartDoc)
            Return oCoordSystem
        End Function

        ''' <summary>
        ''' Walks the one-based collection and returns the first coordinate system whose name
        ''' matches, ignoring case. An empty collection returns Nothing, as does any exception,
        ''' which is caught and discarded. For example, a null CoorSystemName fails on ToLower
        ''' inside the Try, so the result is Nothing.
        ''' </summary>
        Public Shared Function GetPartCoordSystemByName(ByVal Doc As SolidEdgePart_VALRETIA.PartDocument, ByVal CoorSystemName As String) As SolidEdgePart_VALRETIA.CoordinateSystem
            Dim oCoordSystems As SolidEdgePart_VALRETIA.CoordinateSystems = Nothing
            Dim oCoordSystem As SolidEdgePart_VALRETIA.CoordinateSystem = Nothing

            Try
                oCoordSystems = Doc.CoordinateSystems
                For ii As Integer = 1 To oCoordSystems.Count
                    oCoordSystem = oCoordSystems.Item(ii)
                    ' Both sides are lowered before comparing, so a request for "Origin" matches a
                    ' system named "ORIGIN". When there are duplicate names, the lowest index
                    ' wins.
                    If oCoordSystem.Name.ToLower = CoorSystemName.ToLower Then
                        ' Only the collection is released on a match, because the matched item is
                        ' the return value.
                        ReleaseCOM(oCoordSystems)
                        Return oCoordSystem
                    End If
                Next
            Catch ex As Exception
            End Try

            ' With no match, oCoordSystem still holds the last item examined (or Nothing for an
            ' empty collection), so that item is released here.
            ReleaseCOM(oCoordSystem)
            ReleaseCOM(oCoordSystems)
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a coordinate system whose origin is the center of a circular edge, using the
        ''' edge's two adjacent faces to orient the axes. It returns True if the feature was added
        ''' and False if the edge is a spline or any step throws. The new coordinate system is
        ''' released in Finally, so callers must look it up again (for example by name) to use it.
        ''' </summary>
        Public Shared Function CreateCoordSystemAtCircle(ByRef oDoc As SolidEdgePart_VALRETIA.PartDocument, ByRef TargetEdge As SolidEdgeGeometry_VALRETIA.Edge) As Boolean
            'V3
            Dim Center As Array = Array.CreateInstance(GetType(Double), 3)
            Dim Direction As Array = Array.CreateInstance(GetType(Double), 3)
            Dim Radius As Double
            Dim oCircle As SolidEdgeGeometry_VALRETIA.Circle = Nothing

            'PlaneIDs werden zurückgegeben!
            Dim Planes As Array = Array.CreateInstance(GetType(SolidEdgeGeometry_VALRETIA.Face), 2)
            Dim Plane1 As SolidEdgeGeometry_VALRETIA.Face = Nothing
            Dim Plane2 As SolidEdgeGeometry_VALRETIA.Face = Nothing

            Dim PlaneGeometry As Object = Nothing

            Dim PlaneCount As Integer
            Dim oCoordSystems As SolidEdgePart_VALRETIA.CoordinateSystems = Nothing
            Dim oCoordSystem As SolidEdgePart_VALRETIA.CoordinateSystem = Nothing


            ' The edge type is read late-bound through reflection. This check sits outside the
            ' Try, so a failure here propagates instead of returning False.
            If CType(TargetEdge.GetType.InvokeMember("Type", BindingFlags.GetProperty, Nothing, TargetEdge, Nothing), Integer) = SolidEdgeConstants.EdgeGeometryType.igSplineEdge Then Return False

            Try
                'Daten ziehen
                oCircle = TargetEdge.Geometry
                oCircle.GetCircleData(Center, Direction, Radius)
                ' GetFaces fills PlaneCount and the Planes array. The code then reads exactly the
                ' first two entries.
                TargetEdge.GetFaces(PlaneCount, Planes)

                Plane1 = Planes.GetValue(0)
                Plane2 = Planes.GetValue(1)

                PlaneGeometry = Plane1.Geometry

                ' If the first face is not a circular plane face, the two faces are swapped so
                ' that Plane1 becomes the face tested as circular. Plane2 is never tested.
                If CType(PlaneGeometry.GetType.InvokeMember("Type", BindingFlags.GetProperty, Nothing, PlaneGeometry, Nothing), Integer) <> SolidEdgeConstants.FaceGeometryType.igCircularPlaneFace Then
                    Dim oTmpPlane As SolidEdgeGeometry_VALRETIA.Face
                    oTmpPlane = Plane1
                    Plane1 = Plane2
                    Plane2 = oTmpPlane
                End If

                oCoordSystems = oDoc.CoordinateSystems
                ' A synchronous document is switched to ordered mode before the feature is added,
                ' and it is not switched back afterwards.
                If oDoc.ModelingMode = SolidEdgePart_VALRETIA.ModelingModeConstants.seModelingModeSynchronous Then oDoc.ModelingMode = SolidEdgePart_VALRETIA.ModelingModeConstants.seModelingModeOrdered
                ' Sets the X axis perpendicular to Plane1 and takes the Y axis from Plane2. The
                ' origin is placed at the center key point of TargetEdge.
                oCoordSystem = oCoordSystems.AddByGeometry(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igXAxis, Plane1, SolidEdgePart_VALRETIA.FeaturePropertyConstants.igPerpendicular, SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igYAxis, Plane2, SolidEdgePart_VALRETIA.FeaturePropertyConstants.igFeature, TargetEdge, SolidEdgeFramework_VALRETIA.KeyPointType.igKeyPointCenter, 0, 0, 0)

                Return True

            Catch ex As Exception
                Return False
            Finally
                ' Finally also runs after Return True, so the reference to the new coordinate
                ' system is dropped here while the feature remains in oDoc.
                ReleaseCOM(oCoordSystem)
                ReleaseCOM(oCoordSystems)
                ReleaseCOM(Plane1)
                ReleaseCOM(Plane2)
                ReleaseCOM(oCircle)
            End Try

        End Function

        ''' <summary>
        ''' Fully aligns Coord2 of Occurrence2 with Coord1 of Occurrence1 by adding three planar
        ''' relations, one each for the XY, YZ and ZX plane pairs. For each plane, a point at the
        ''' middle of its parameter range is computed and passed along with the plane reference to
        ''' AddPlanar. Here AddPlanar gets False as its third argument, where
        ''' JoinCoordSystemsByAxisAndAngle passes True.
        ''' </summary>
        Public Shared Sub JoinCoordSystems(ByVal oDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument, ByVal Occurrence1 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord1 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Occurrence2 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord2 As SolidEdgePart_VALRETIA.CoordinateSystem)
            Dim PlaneReference1 As Object
            Dim PlaneReference2 As Object
            Dim Plane1 As SolidEdgeGeometry_VALRETIA.Face
            Dim Plane2 As SolidEdgeGeometry_VALRETIA.Face

            Dim uv_Edge1 As Array = Array.CreateInstance(GetType(Double), 2)
            Dim uv_Edge2 As Array = Array.CreateInstance(GetType(Double), 2)
            Dim uv_Vertex1 As Array = Array.CreateInstance(GetType(Double), 4)
            Dim uv_Stretch As Array = Array.CreateInstance(GetType(Double), 6)
            Dim uv_Stretch2 As Array = Array.CreateInstance(GetType(Double), 6)


            ' Both occurrences are activated before their coordinate-system planes are read.
            Occurrence1.Activate = True
            Occurrence2.Activate = True

            Try
                ' If the first Plane call throws, it is tried once more inside the Catch, where a
                ' second failure propagates. Plane2 is fetched in Finally whether or not the retry
                ' happened.
                Plane1 = Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igXYPlaneFeature)
            Catch ex As Exception
                Plane1 = Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igXYPlaneFeature)
            Finally
                Plane2 = Coord2.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igXYPlaneFeature)
            End Try

            ' GetParamRange writes the minimum (u, v) into uv_Edge1 and the maximum into uv_Edge2.
            ' The loop averages them; for example, a range of (0, 0) to (10, 4) gives (5, 2).
            Plane1.GetParamRange(uv_Edge1, uv_Edge2)

            For Param As Integer = 0 To 1 'I<2
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(Param)) + CDbl(uv_Edge2.GetValue(Param))) / 2, Param)
            Next Param

            ' Evaluates one point at that (u, v), and its x, y, z go into uv_Stretch. This becomes
            ' the pick point on the plane for the relation.
            Plane1.GetPointAtParam(1, uv_Vertex1, uv_Stretch)
            PlaneReference1 = oDoc.CreateReference(Occurrence1, Plane1)

            Plane2.GetParamRange(uv_Edge1, uv_Edge2)

            For Param As Integer = 0 To 1 'I<2
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(Param)) + CDbl(uv_Edge2.GetValue(Param))) / 2, Param)
            Next Param

            Plane2.GetPointAtParam(1, uv_Vertex1, uv_Stretch2)
            PlaneReference2 = oDoc.CreateReference(Occurrence2, Plane2)

            ' The midpoint values computed for each plane are passed to AddPlanar along with the
            ' two plane references.
            oDoc.Relations3d.AddPlanar(PlaneReference1, PlaneReference2, False, uv_Stretch, uv_Stretch2)

            ' Releasing here lets the same variables be reused for the next plane pair without
            ' leaking the previous references.
            ReleaseCOM(Plane1)
            ReleaseCOM(Plane2)
            ReleaseCOM(PlaneReference1)
            ReleaseCOM(PlaneReference2)

            ' Same steps as above for the YZ planes.
            Plane1 = Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igYZPlaneFeature)
            Plane2 = Coord2.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igYZPlaneFeature)

            Plane1.GetParamRange(uv_Edge1, uv_Edge2)

            For Param As Integer = 0 To 1 'I<2
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(Param)) + CDbl(uv_Edge2.GetValue(Param))) / 2, Param)
            Next Param

            Plane1.GetPointAtParam(1, uv_Vertex1, uv_Stretch)
            PlaneReference1 = oDoc.CreateReference(Occurrence1, Plane1)

            Plane2.GetParamRange(uv_Edge1, uv_Edge2)

            For Param As Integer = 0 To 1 'I<2
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(Param)) + CDbl(uv_Edge2.GetValue(Param))) / 2, Param)
            Next Param

            Plane2.GetPointAtParam(1, uv_Vertex1, uv_Stretch2)
            PlaneReference2 = oDoc.CreateReference(Occurrence2, Plane2)

            oDoc.Relations3d.AddPlanar(PlaneReference1, PlaneReference2, False, uv_Stretch, uv_Stretch2)

            ReleaseCOM(Plane1)
            ReleaseCOM(Plane2)
            ReleaseCOM(PlaneReference1)
            ReleaseCOM(PlaneReference2)

            ' Same steps for the ZX planes, which completes the three plane relations.
            Plane1 = Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igZXPlaneFeature)
            Plane2 = Coord2.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igZXPlaneFeature)

            Plane1.GetParamRange(uv_Edge1, uv_Edge2)

            For Param As Integer = 0 To 1 'I<2
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(Param)) + CDbl(uv_Edge2.GetValue(Param))) / 2, Param)
            Next Param

            Plane1.GetPointAtParam(1, uv_Vertex1, uv_Stretch)
            PlaneReference1 = oDoc.CreateReference(Occurrence1, Plane1)

            Plane2.GetParamRange(uv_Edge1, uv_Edge2)

            For Param As Integer = 0 To 1 'I<2
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(Param)) + CDbl(uv_Edge2.GetValue(Param))) / 2, Param)
            Next Param

            Plane2.GetPointAtParam(1, uv_Vertex1, uv_Stretch2)
            PlaneReference2 = oDoc.CreateReference(Occurrence2, Plane2)

            oDoc.Relations3d.AddPlanar(PlaneReference1, PlaneReference2, False, uv_Stretch, uv_Stretch2)

            ReleaseCOM(Plane1)
            ReleaseCOM(Plane2)
            ReleaseCOM(PlaneReference1)
            ReleaseCOM(PlaneReference2)

        End Sub

        ''' <summary>
        ''' Axis 1 selects X in JoinCoordSystemsByAxisAndAngle.
        ''' </summary>
        Public Shared Sub JoinCoordSystemsByXAxisAndAngle(ByVal oDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument, ByVal Occurrence1 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord1 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Occurrence2 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord2 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal RotAngle As Double)
            JoinCoordSystemsByAxisAndAngle(oDoc, Occurrence1, Coord1, Occurrence2, Coord2, 1, RotAngle)
        End Sub

        ''' <summary>
        ''' Lets Coord2 turn about one shared axis and fixes the turn angle. First it mates the
        ''' planes normal to the chosen axis, then it adds an axial relation between the two axes.
        ''' Finally it adds an angular relation between a pair of helper planes, with RotAngle given
        ''' in degrees.
        ''' </summary>
        Public Shared Sub JoinCoordSystemsByAxisAndAngle(ByVal oDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument, ByVal Occurrence1 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord1 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Occurrence2 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord2 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Axis As Integer, ByVal RotAngle As Double)
            'Axis: 1=x usw.
            Dim Axe1 As Object
            Dim Axe2 As Object
            Dim Plane1 As SolidEdgeGeometry_VALRETIA.Face
            Dim Plane2 As SolidEdgeGeometry_VALRETIA.Face

            'Helper
            Dim PlaneHelper As SolidEdgeGeometry_VALRETIA.Face
            Dim Plane2Helper As SolidEdgeGeometry_VALRETIA.Face

            Dim PlaneReference1 As Object
            Dim PlaneReference2 As Object
            Dim AxeHelperPlaneReference1 As Object
            Dim AxeHelperPlaneReference2 As Object

            Dim uv_Edge1 As Array = Array.CreateInstance(GetType(Double), 2)
            Dim uv_Edge2 As Array = Array.CreateInstance(GetType(Double), 2)
            Dim uv_Vertex1 As Array = Array.CreateInstance(GetType(Double), 4)
            Dim uv_Stretch As Array = Array.CreateInstance(GetType(Double), 6)
            Dim uv_Stretch2 As Array = Array.CreateInstance(GetType(Double), 6)

            Dim SearchID As Integer
            Dim SearchEnum As SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants
            Dim HelperFeature As Integer

            ' Axis 1 uses the YZ plane with helper feature 4, axis 2 uses ZX with 5, and axis 3
            ' uses XY with 6. Any other value matches no case and leaves both SearchEnum and
            ' HelperFeature at their default of zero.
            Select Case Axis
                Case 1
                    SearchEnum = SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igYZPlaneFeature
                    HelperFeature = 4
                Case 2
                    SearchEnum = SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igZXPlaneFeature
                    HelperFeature = 5
                Case 3
                    SearchEnum = SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.igXYPlaneFeature
                    HelperFeature = 6
            End Select

            'Achse zusammen bringen
            Axe1 = CType(Coord1.Axis(Axis), SolidEdgeGeometry_VALRETIA.Edge)
            Plane1 = Coord1.Plane(SearchEnum)
            Axe2 = CType(Coord2.Axis(Axis), SolidEdgeGeometry_VALRETIA.Edge)
            Plane2 = Coord2.Plane(SearchEnum)

            Plane1 = Coord1.Plane(SearchEnum)
            Plane2 = Coord2.Plane(SearchEnum)

            ' The midpoint pick points are built the same way as in JoinCoordSystems.
            Plane1.GetParamRange(uv_Edge1, uv_Edge2)

            For SearchID = 0 To 1
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(SearchID)) + CDbl(uv_Edge2.GetValue(SearchID))) / 2, SearchID)
            Next SearchID

            Plane1.GetPointAtParam(1, uv_Vertex1, uv_Stretch)
            PlaneReference1 = oDoc.CreateReference(Occurrence1, Plane1)

            Plane2.GetParamRange(uv_Edge1, uv_Edge2)

            For SearchID = 0 To 1
                uv_Vertex1.SetValue((CDbl(uv_Edge1.GetValue(SearchID)) + CDbl(uv_Edge2.GetValue(SearchID))) / 2, SearchID)
            Next SearchID

            Plane2.GetPointAtParam(1, uv_Vertex1, uv_Stretch2)
            PlaneReference2 = oDoc.CreateReference(Occurrence2, Plane2)

            ' This planar relation passes True as its third argument, unlike the three relations
            ' in JoinCoordSystems.
            oDoc.Relations3d.AddPlanar(PlaneReference1, PlaneReference2, True, uv_Stretch, uv_Stretch2)

            ReleaseCOM(Plane1)
            ReleaseCOM(Plane2)
            ReleaseCOM(PlaneReference1)
            ReleaseCOM(PlaneReference2)

            ' The axes are fetched again here because the earlier references were not used to
            ' build relations.
            Axe1 = Coord1.Axis(Axis)
            Axe2 = Coord2.Axis(Axis)
            PlaneReference1 = oDoc.CreateReference(Occurrence1, Axe1)
            PlaneReference2 = oDoc.CreateReference(Occurrence2, Axe2)
            ' The axial relation keeps both chosen axes on one line, so only rotation about that
            ' axis is left free, and the angular relation below fixes it.
            oDoc.Relations3d.AddAxial(PlaneReference1, PlaneReference2, False)
            ReleaseCOM(Axe1)
            ReleaseCOM(Axe2)
            ReleaseCOM(PlaneReference1)
            ReleaseCOM(PlaneReference2)

            'Winkel einstellen
            PlaneHelper = Coord1.Plane(HelperFeature)
            Plane2Helper = Coord2.Plane(HelperFeature)

            Plane1 = Coord1.Plane(SearchEnum)
            Plane2 = Coord2.Plane(SearchEnum)

            ' The helper planes are the two faces being angled. The axis-normal planes are passed
            ' as the extra references of AddAngular.
            PlaneReference1 = oDoc.CreateReference(Occurrence1, PlaneHelper)
            PlaneReference2 = oDoc.CreateReference(Occurrence2, Plane2Helper)
            AxeHelperPlaneReference1 = oDoc.CreateReference(Occurrence1, Plane1)
            AxeHelperPlaneReference2 = oDoc.CreateReference(Occurrence2, Plane2)

            ' The Angle property on the returned relation takes radians, so degrees are converted:
            ' 90 becomes 90 / 180 * π, about 1.5708.
            oDoc.Relations3d.AddAngular(PlaneReference1, PlaneReference2, True, False, AxeHelperPlaneReference1, AxeHelperPlaneReference2, 0, False, False, False).Angle = RotAngle / 180 * System.Math.PI

            ReleaseCOM(PlaneHelper)
            ReleaseCOM(Plane2Helper)
            ReleaseCOM(Plane1)
            ReleaseCOM(Plane2)
            ReleaseCOM(Axe1)
            ReleaseCOM(Axe2)
            ReleaseCOM(PlaneReference1)
            ReleaseCOM(PlaneReference2)
            ReleaseCOM(AxeHelperPlaneReference1)
            ReleaseCOM(AxeHelperPlaneReference2)
        End Sub

        ''' <summary>
        ''' Skips Nothing and non-COM objects, and calls ReleaseComObject only on COM wrappers.
        ''' Callers pass each reference only after its last use and afterwards only reassign the
        ''' variable.
        ''' </summary>
        Private Shared Sub ReleaseCOM(ByVal this As Object)
            If Not IsNothing(this) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            End If
        End Sub


        ''' <summary>
        ''' The private constructor, together with NotInheritable, means the class is used only
        ''' through its Shared members.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class


End Namespace
