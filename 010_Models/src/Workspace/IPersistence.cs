using System;

namespace Models.Workspace
{
    /// <summary>
    /// A window part whose layout the workspace saves; Changed tells it to save again.
    /// </summary>
    public interface IPersistence
    {
        event EventHandler Changed;
    }
}
