Namespace Bt
End Namespace
