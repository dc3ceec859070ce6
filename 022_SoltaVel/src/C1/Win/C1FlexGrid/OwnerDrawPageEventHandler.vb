' Delegate type for handlers given a sender and OwnerDrawPageEventArgs.
Namespace Global.C1.Win.C1FlexGrid
    Public Delegate Sub OwnerDrawPageEventHandler(ByVal sender As Object, ByVal e As OwnerDrawPageEventArgs)
End Namespace
