 namespace Ixnetra.News.Editor.Commands
{
    /// <remarks>
    /// Group of commands for Format Menu
    /// </remarks>
    public class cmdFormat : MenuCommandGroup
    {
        /// <summary>
        /// Holds no commands of its own; everything comes from MenuCommandGroup bound to the given
        /// editor.
        /// </summary>
        public cmdFormat(ApplicationEditor app) : base(app) { }
    }
} 
