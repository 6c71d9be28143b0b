Imports System.IO

Namespace BRAREREL.Stock
''' <summary>
''' An object that writes itself to a stream and reads itself back in the same order.
''' </summary>
Public Interface IStorable
    Sub Load(ByVal s As Stream)
    Sub Store(ByVal s As Stream)
End Interface
End Namespace
