Imports System.Runtime.InteropServices

Public Class clsAPIFunctions

    Private Declare Function GetRunningObjectTable Lib "ole32.dll" (ByVal reserved As Integer, ByRef prot As UCOMIRunningObjectTable) As Integer
    Private Declare Function CreateBindCtx Lib "ole32.dll" (ByVal reserved As Integer, ByRef ppbc As UCOMIBindCtx) As Integer

    ''' <summary>
    ''' Returns every running object whose display name exactly matches ROT_ID, or an empty array
    ''' when none does.
    ''' </summary>
    Public Shared Function GetMultipleOLEConnections(ByVal ROT_ID As String) As Object()

        'Here You find the importing of the Running Object Table used by the PDS_MC_Daemon application. 
        ' 2 arrays are declared to enable the connection strings to be created.

        Dim pceltFetched As Integer
        Dim ovals() As Object
        Dim ppmk() As UCOMIMoniker
        Dim ppenumMoniker As UCOMIEnumMoniker
        Dim pprotROT As UCOMIRunningObjectTable


        GetRunningObjectTable(0, pprotROT)
        pprotROT.EnumRunning(ppenumMoniker)
        ppenumMoniker.Reset()
        ' Bound -1 gives an empty array, so the first match lands at index 0.
        ReDim ovals(-1)
        ' Next asks for one moniker per call, so only slot 0 is filled. The loop stops when Next
        ' returns nonzero, meaning no more monikers.
        ReDim ppmk(1)

        'Copies items into another array (ppmk made up of 2 parts)
        Do While ppenumMoniker.Next(1, ppmk, pceltFetched) = 0
            Dim ppbc As UCOMIBindCtx
            CreateBindCtx(0, ppbc)
            Dim sName As String
            Call ppmk(0).GetDisplayName(ppbc, Nothing, sName)
            ' Now you have all the Moniker names and you can compare them with the ones of the PDS_MC_Daemon application.
            ' Each item in the moniker is compared to PDS_MC_Daemon connections and if they are identical then move across
            If sName = ROT_ID Then
                ReDim Preserve ovals(UBound(ovals) + 1)
                Call pprotROT.GetObject(ppmk(0), ovals(UBound(ovals)))
            End If
        Loop

        Return ovals

    End Function
End Class
