' Sample drawing rule: reports the active sheet's name and size, changes it to size A2 by name, reports the new size.
Dim sheet As Autodesk.iLogic.Interfaces.ICadDrawingSheet = ThisDrawing.ActiveSheet
Console.WriteLine("Rule: sheet " & sheet.Name & " is " & sheet.Size & " (" & sheet.Width.ToString("0.#") & " x " & sheet.Height.ToString("0.#") & " mm)")
sheet.ChangeSize("A2", True)
Console.WriteLine("Rule: sheet " & sheet.Name & " is now " & sheet.Size & " (" & sheet.Width.ToString("0.#") & " x " & sheet.Height.ToString("0.#") & " mm)")
