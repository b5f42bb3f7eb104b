' Stand-in for one member of the Visual Basic run-time library: GetObject with no path, which on
' Mono always raises error 429 (there is no running-object table). Compiled into each part that
' attaches to a running host (it sits in the part's root namespace, so the part's unchanged
' GetObject(, "ProgId") calls bind here). The first call starts the stand-in session of that ProgId
' (CreateObject finds the ProgId class beside the program); every later call, from any part,
' hands back the same session, kept in the application domain's data.
Friend Module RunningObjects

    Friend Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing Then Return Interaction.GetObject(PathName, [Class])
        Dim key As String = [Class]
        Dim session As Object = AppDomain.CurrentDomain.GetData(key)
        If session Is Nothing Then
            session = Interaction.CreateObject([Class])
            AppDomain.CurrentDomain.SetData(key, session)
        End If
        Return session
    End Function

End Module
