using System;
using System.Diagnostics;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class finalize : OMPage
	{
		public finalize()
		{
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create handle for the current process
			Process proc = Process.GetCurrentProcess();
			
			// Run garbage collector once to get rid of unused objects
			GC.Collect();
		}
	}
}
