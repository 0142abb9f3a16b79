/*
 * Marks a subclass of JF_Stopwatch_cls that only passes its name to the base constructor as
 * obsolete; the false flag makes any use a compiler warning, not an error.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Runtime.CompilerServices;

namespace VALSALOR.Tools
{
    [ObsoleteAttribute("Methode ist veraltet bitte ersetzen durch: JF_Stopwatch_cls", false), OptionText()]
    public class JF_StopwatchForPerformance_cls : JF_Stopwatch_cls
    {
        public JF_StopwatchForPerformance_cls(string NameIn) : base(NameIn)
        {
        }
    }
}
