' Stand-in for the ADODB type library (ActiveX Data Objects). The PivotCubeX interop (037) names
' Recordset as the type of a dimension's RecordSet property; nothing in the project reads it, so
' the type carries no members.
Namespace ADODB

    Public Interface Recordset
    End Interface

End Namespace
