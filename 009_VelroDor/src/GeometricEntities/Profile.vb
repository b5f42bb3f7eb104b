' Wraps a composite curve in a PowershapeEntity, reached in one of three ways: by the name of an
' existing curve, by asking the document to build one from entity ids, or by selecting the given
' entities and running a convert command.
Namespace GeometricEntities
    Public Class Profile
        Public Entity As PowershapeEntity

#Region "New"
        Public Sub New(ByVal curveName As String)
            Entity = New PowershapeEntity(curveName, PowershapeEntity.EnumEntityType.CompCurve)

        End Sub

        Public Sub New(ByVal ParamArray entityIds() As Integer)
            Dim lModelId As Integer
            Dim lIdList As Object
            Dim mIdList() As Object = New Object() {}

            ReDim mIdList(0 To entityIds.Length)
            For i As Integer = 0 To entityIds.Length - 1
                mIdList(i) = entityIds(i)
            Next i
            lIdList = mIdList

            PowerSHAPEOLE.SetUndoMarker()
            ' The ids go in as an Object array, with their count passed separately.
            lModelId = CInt(PowerSHAPEOLE.DOC.CreateCompositeCurve(entityIds.Length, lIdList, 1, 1))
            PowerSHAPEOLE.SetUndoMarker()

            Me.Entity = New PowershapeEntity(lModelId)
        End Sub

        Public Sub New(ByVal ParamArray entities() As PowershapeEntity)
            ' The selection has to be set before the command runs, since the new curve is then
            ' read back as the first item of the selection.
            PowerSHAPEOLE.SelectEntityList(True, entities)
            PowerSHAPEOLE.Execute("CONVERT COMPCURVE")
            Entity = New PowershapeEntity(PowershapeEntity.EnumObjectList.Selection, 0)
        End Sub
#End Region 'New


    End Class
End Namespace
