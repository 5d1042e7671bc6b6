''' <summary>
''' 等温線図 (KindPost 2): the temperatures of time mesh Ktime (or of the steady result) on all
''' elements, walls included, in the view of FlowTh3DPos3.
''' </summary>
Public Class FlowTh3DPos2T
    Inherits FlowTh3DPos3
End Class
