' Looks up the name of the map feature (MSA, census tract or census block, picked by MSA_flg)
' under a location. Unless BlockMapStyle is set, it saves the map's style and altitude, forces
' style 2 and altitude "15", and restores them afterward. An empty result becomes "Location Not
' Found".
Partial Public Class Common

    '*************************************************************************************
    '* FindCensusTract
    '* Input:  objMap   - Object (map)
    '*         Location - Object
    '*         MSA_flg  - Integer (optional, default = 1)
    '*                    2 = MSA code, 1 = Census Tract, 0 = Census Block
    '* Output: Returns the code found at the location or "Location Not Found".
    '* Updates: 11/01/05 - Default MSA_flg to 1.
    '*************************************************************************************
    Public Shared Function FindCensusTract(ByRef objMap As Object, Location As Object, _
    Optional ByVal MSA_flg As Integer = 1) As Object
        Dim strCode As String

        ' Find the associated census tract code
        Dim objTempMap As Object
        objTempMap = objMap

        Dim lngMapStyleSetting As Object
        Dim altitude As Object
        ' Saves the style and altitude so the restore block at fcterror1 can put them back; both
        ' blocks test the same BlockMapStyle condition.
        If Not BlockMapStyle Then
            lngMapStyleSetting = objTempMap.MapStyle
            altitude = objTempMap.Altitude

            ' From here a runtime error jumps straight to the restore code, leaving strCode empty,
            ' so the result is "Location Not Found".
            On Error GoTo fcterror1
            If lngMapStyleSetting <> 2 Then
                objTempMap.MapStyle = 2
            End If
            If altitude <> "15" Then
                objTempMap.Altitude = "15"
            End If
        End If

        'Go to the point
        Location.[GoTo]()

        Dim objGeoFeats As Object
        ' Location is turned into screen X/Y only after GoTo, so the hit test uses the point as it
        ' is now displayed.
        objGeoFeats = objTempMap.ObjectsFromPoint(objTempMap.LocationToX(Location), _
            objTempMap.LocationToY(Location))

        If objGeoFeats.Count > 0 Then
            Dim objGFeatures As Object
            ' The first named feature of the requested type wins; an MSA_flg outside 0 to 2
            ' matches nothing, so the default applies.
            For Each objGFeatures In objGeoFeats
                If Len(Trim(objGFeatures.Name)) > 0 Then
                    If MSA_flg = 2 And objGFeatures.Type = FeatureType.MSACode Then
                        strCode = objGFeatures.Name
                        Exit For
                    ElseIf MSA_flg = 1 And objGFeatures.Type = FeatureType.CensusTract Then
                        strCode = objGFeatures.Name
                        Exit For
                    ElseIf MSA_flg = 0 And objGFeatures.Type = FeatureType.CensusBlock Then
                        strCode = objGFeatures.Name
                        Exit For
                    End If
                End If
            Next
        Else
            strCode = "Location Not Found"
        End If

fcterror1:
        If Not BlockMapStyle Then
            ' Writes back only what was changed, so an altitude already at "15" is left alone.
            If lngMapStyleSetting <> 2 Then
                objTempMap.MapStyle = lngMapStyleSetting
            End If
            If altitude <> "15" Then
                objTempMap.Altitude = altitude
            End If
        End If

        objTempMap = Nothing

        ' Set default values
        If strCode = "" Then strCode = "Location Not Found"

        FindCensusTract = strCode
    End Function

End Class
