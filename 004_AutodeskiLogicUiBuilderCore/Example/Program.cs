// Example of the form model: builds a form with a group, two parameter controls and a rule button,
// renames a parameter, stores the form in the folder named on the command line, reads it back,
// prints its tree, then renames the stored form through a name change collection.
using System;
using System.IO;
using Autodesk.iLogic.UiBuilderCore.Data;
using Autodesk.iLogic.UiBuilderCore.Storage;
using Autodesk.iLogic.UiBuilderCore.Utilities;

namespace Autodesk.iLogic.UiBuilderCore.Example
{
	internal static class Program
	{
		private static int Main(string[] args)
		{
			if (args.Length < 1)
			{
				Console.WriteLine("usage: UiBuilderCoreExample.exe <folder>");
				return 2;
			}
			var form = new FormSpecification("Bracket");
			var group = new ControlGroupSpec { Name = "Size" };
			group.Add(new NumericParameterControlSpec { Name = "Width label", ParameterName = "Width" });
			group.Add(new NumericParameterControlSpec { Name = "Height label", ParameterName = "Height" });
			form.Add(group);
			form.Add(new iLogicRuleControlSpec { Name = "Run Update", RuleName = "Update", RuleButtonBehavior = RuleButtonBehavior.ApplyValuesAndRunRule });
			Console.WriteLine("Renamed Width to Length: " + form.RenameParameter("Width", "Length"));

			var storage = new UiStorage(args[0]);
			storage.Save(form);
			FormSpecification read = storage.Load("Bracket");
			Console.WriteLine("Read back:");
			PrintTree(read, "  ");

			var names = new NameChangeCollection();
			names.AddNameChange(new NameChange("Bracket", "Bracket Sizes"));
			names.ChangeFormNames(storage);
			foreach (string file in Directory.GetFiles(storage.Folder, "*.xml"))
				Console.WriteLine("Stored form: " + storage.Load(Path.GetFileNameWithoutExtension(file)).Name);
			return 0;
		}

		private static void PrintTree(UiElementSpec spec, string indent)
		{
			Console.WriteLine(indent + spec.GetType().Name + " \"" + spec.Name + "\" -> " + spec.InventorObjectDisplayName);
			var container = spec as UiElementContainerSpec;
			if (container != null)
				foreach (UiElementSpec item in container.Items)
					PrintTree(item, indent + "  ");
		}
	}
}
