' Example of the library: measures two lines in PowerSHAPE, writes and reads back a DMT file of two
' triangles and an INI value (the files named on the command line), and lists PowerMILL toolpaths.
Module Module1

    Function Main(ByVal Args() As String) As Integer
        If Args.Length < 2 Then
            Console.WriteLine("usage: PowerSolutionDOTNetOLEExample.exe <new DMT file> <INI file>")
            Return 2
        End If

        If Not clsPowerSHAPEOLE.Connect() Then Return 1
        clsPowerSHAPEOLE.OpenModelIfNone()
        clsPowerSHAPEOLE.Execute("CREATE LINE 'L1'", "0 0 0", "10 0 0", "ACCEPT", "CREATE LINE 'L2'", "0 4 3", "10 8 3", "ACCEPT")
        Dim Distance As Double = clsPowerSHAPEOLE.DistanceBetweenObjects(New clsEntityType("L1", enum_EntityType.Line), New clsEntityType("L2", enum_EntityType.Line))
        Console.WriteLine("Distance between L1 and L2: " & Distance)

        Dim Nodes() As clsDMT.clsTriangleNode = {New clsDMT.clsTriangleNode(0, 0, 0), New clsDMT.clsTriangleNode(10, 0, 0),
                                                 New clsDMT.clsTriangleNode(10, 5, 0), New clsDMT.clsTriangleNode(0, 5, 2.5)}
        Dim DMT As New clsDMT()
        DMT.AddTriangleBlock(New clsDMT.clsTriangleBlock(Nodes, New Integer(,) {{0, 1, 2}, {0, 2, 3}}))
        IO.File.Delete(Args(0)) ' The writer refuses a file that is already there.
        DMT.WriteDMTFile(Args(0))
        Dim ReadBack As New clsDMT(Args(0))
        Console.WriteLine("DMT file " & Args(0) & ": " & ReadBack.NumberOfBlocks & " block(s), " &
                          ReadBack.TotalNumberOfNodes & " nodes, " & ReadBack.TotalNumberOfTriangles & " triangles")

        clsIniFile.WriteIniValue(Args(1), "Example", "Distance", Distance)
        Console.WriteLine("INI value Example/Distance: " & clsIniFile.GetIniValue(Args(1), "Example", "Distance", 0.0))

        If Not clsPowerMILLOLE.Connect() Then Return 1
        clsPowerMILLOLE.Execute("CREATE TOOLPATH 'Rough'", "CREATE TOOLPATH 'Finish'")
        Dim Number, Active As Integer
        Dim Names() As String
        clsPowerMILLOLE.GetEntityList(clsPowerMILLOLE.enumPowerMILLEntityType.pmToolpath, Number, Names, Active)
        Console.WriteLine("PowerMILL toolpaths: " & String.Join(", ", Names) & " (active: " & Names(Active) & ")")
        Return 0
    End Function

End Module
