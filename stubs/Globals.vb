' Stand-in for the host program's global members (module Foxtable.OO_00oOO).
Namespace Foxtable
    Public Module OO_00oOO
    End Module
End Namespace
