namespace Ixnetra.News.Editor.Commands 
{
    /// <remarks>
    /// Group of commands for Help Menu
    /// </remarks>
    public class cmdHelp : MenuCommandGroup
    {
        /// <summary>
        /// Holds no commands of its own; everything comes from MenuCommandGroup bound to the given
        /// editor.
        /// </summary>
        public cmdHelp(ApplicationEditor app) : base(app) {}
    }
} 
