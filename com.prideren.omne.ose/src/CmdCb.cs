using System;

namespace com.prideren.omne.ose 
{
	public interface CmdCb
	{
		
		/**
          *i notify the CmdCb that a command has finished
          *i @reqParam void
          *i @return void
          *i @exception OMException if anything bad happens in this routine 
          *i 
          */
		
		void notify(int iCmd, Object oContext);
		
	}
}
