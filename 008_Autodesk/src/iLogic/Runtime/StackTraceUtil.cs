namespace Autodesk.iLogic.Runtime
{
	using System;
	using System.Diagnostics;

	internal class StackTraceUtil
	{
		private StackTraceUtil()
		{
		}

		/// <summary>
		/// Returns true when any frame from index firstFrame up to the outermost one has a void method
		/// whose parameter list matches the document parameter-change handler signature.
		/// </summary>
		public static bool RunningUnderParameterChange()
		{
			// Passing false skips file and line info, so building the trace stays cheaper.
			StackTrace trace = new StackTrace(false);
			int count = trace.FrameCount;
			int firstFrame = 6;
			// Skips up to six innermost frames, but never past count - 6 and never below zero;
			// with 10 frames the scan starts at 4, with 3 frames at 0.
			if (firstFrame > count - 6)
			{
				firstFrame = count - 6;
			}
			if (firstFrame < 0)
			{
				firstFrame = 0;
			}
			bool result = false;
			for (int k = firstFrame; k < count; ++k)
			{
				string frameString = trace.GetFrame(k).GetMethod().ToString();
				// typical frameString value: "Void <document_Changed>b__16(Inventor._Document, Inventor.Parameter, Inventor.EventTimingEnum, Inventor.NameValueMap, Inventor.HandlingCodeEnum ByRef)"
				// (it is too slow to use reflection here)
				if (frameString.StartsWith("Void") && frameString.Contains(
						"(Inventor._Document, Inventor.Parameter, Inventor.EventTimingEnum, Inventor.NameValueMap, Inventor.HandlingCodeEnum ByRef)"
					))
				{
					result = true;
				}
			}
			return result;
		}
	}
}
