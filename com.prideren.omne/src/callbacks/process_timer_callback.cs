using System;
using com.prideren.omne.om;
using com.prideren.omne.pages;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Callback of the verse's process log timer: on each tick writes to
/// the log the text of the pages that show the process and its memory.<br>
/// </summary>
public class process_timer_callback : log_timer_callback
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public process_timer_callback()
    {
        PRO_aoPages = new OMPage[] { new display_process_info(), new display_memory_info() };
    }
}
}
