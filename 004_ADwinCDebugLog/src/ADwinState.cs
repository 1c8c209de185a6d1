namespace ADwinC_DebugLog
{
    /// <summary>
    /// the avaiable ADwin system states
    /// </summary>
    public enum ADwinState : int
    {
        /// <summary>
        /// the ADwin System is not booted
        /// </summary>
        NotBooted = 0,

        /// <summary>
        /// the ADwin System is booted but no process Is Running
        /// </summary>
        Booted = 1,

        /// <summary>
        /// the ADwin System is loaded and a process is running on the boot
        /// </summary>
        Running = 3,
    }
}
