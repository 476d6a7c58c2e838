' Bit flags for a page's optional abilities; CanApply Or HasHelp gives 3.
Option Strict On
Option Explicit On

Namespace CCS
<Flags()> Public Enum CCSPageCaps
    None = 0
    CanApply = 1
    HasHelp = 2
End Enum
End Namespace
