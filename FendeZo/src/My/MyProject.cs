/*
 * Gives lazy access to one MyComputer object: the Computer getter creates it on first read and
 * returns the stored instance afterwards, kept in a context-scoped value rather than a plain
 * static field.
 */
namespace FendeZo.My
{
    [global::Microsoft.VisualBasic.HideModuleName()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
    [global::Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class MyProject
    {
        private static readonly global::Microsoft.VisualBasic.MyServices.Internal.ContextValue<MyComputer> m_ComputerObjectProvider = new global::Microsoft.VisualBasic.MyServices.Internal.ContextValue<MyComputer>();

        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Computer")]
        internal static MyComputer Computer
        {
            [global::System.Diagnostics.DebuggerHiddenAttribute()]
            get
            {
                // Null means nothing was stored yet in the current context, so the first read
                // creates the object and later reads there reuse it.
                if (m_ComputerObjectProvider.Value == null)
                {
                    m_ComputerObjectProvider.Value = new MyComputer();
                }
                return m_ComputerObjectProvider.Value;
            }
        }
    }
}
